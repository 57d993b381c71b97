''' <summary>
'''   FilePermissionsDialog and PermissionParser keep the boxes, the text form and the three-digit number in step.
''' </summary>
Public Class PermissionTests

    <Fact>
    Public Sub ParserTurnsTextIntoThreeDigitsAndBack()
        ' Each triple adds 4, 2 and 1 for r, w and x: rw- gives 6 and r-- gives 4, so the number
        ' is 644.
        Assert.Equal("644", New PermissionParser("rw-r--r--").GetNumericForm())
        Assert.Equal("rw-r--r--", New PermissionParser("644").GetTextForm())
        ' A four-digit number yields an empty text form.
        Assert.Equal(String.Empty, New PermissionParser("0644").GetTextForm())
    End Sub

    ''' <summary>
    ''' Builds one digit per box in owner, group, other order, each as r, w, x, so rw-r--r-- gives
    ''' 110100100.
    ''' </summary>
    Private Shared Function Ticked(ByVal dialog As Form) As String
        Dim boxes As String = String.Empty
        For Each name As String In New String() {"FileOwnerR", "FileOwnerW", "FileOwnerX", "FileGroupR", "FileGroupW", "FileGroupX", "FileOtherR", "FileOtherW", "FileOtherX"}
            boxes &= If(TestHost.Find(Of CheckBox)(dialog, name).Checked, "1", "0")
        Next
        Return boxes
    End Function

    <Fact>
    Public Sub BoxesTextAndNumberStayInStep()
        Dim seen As New List(Of String)
        Using dialog As New FilePermissionsDialog("rw-r--r--")
            TestHost.Answer(Sub() dialog.ShowDialog(),
                Function(f As Form) As DialogResult
                    Dim number As TextBox = TestHost.Find(Of TextBox)(f, "textCurrentNumericPermission")
                    Dim text As TextBox = TestHost.Find(Of TextBox)(f, "textCurrentPermission")
                    Dim ok As Button = TestHost.Find(Of Button)(f, "buttonSwitchOK")
                    seen.Add(number.Text & " " & Ticked(f))
                    ' Focusing the number box and then OK moves focus off the number; the test
                    ' expects the text and boxes to agree with it afterwards.
                    number.Select()
                    ok.Select()
                    seen.Add(number.Text & " " & text.Text & " " & Ticked(f))
                    ' Ticking other-execute adds 1, so 644 becomes 645 and the text becomes
                    ' rw-r--r-x.
                    TestHost.Find(Of CheckBox)(f, "FileOtherX").Checked = True
                    seen.Add(number.Text & " " & text.Text)
                    number.Select()
                    ' After leaving the box, 750 maps to 111 101 000, which is rwxr-x---.
                    number.Text = "750"
                    ok.Select()
                    seen.Add(text.Text & " " & Ticked(f))
                    Return DialogResult.OK
                End Function)
            Assert.Equal(New String() {"644 110100100", "644 rw-r--r-- 110100100", "645 rw-r--r-x", "rwxr-x--- 111101000"}, seen)
            ' NumericPermission still holds the last number after OK.
            Assert.Equal("750", dialog.NumericPermission)
        End Using
    End Sub

End Class
