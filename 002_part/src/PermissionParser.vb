Imports Telsano.Ftp


''' <summary>
'''   PermissionParser class converts file permission between number and text format.
''' </summary>
Public NotInheritable Class PermissionParser

    ' ==========================================================================================================================================
    ' Private Members
    ' ==========================================================================================================================================

#Region "   Private Members"

    ' permission format
    Private m_permType As AwPermissionFormat
    ''' <summary>
    ''' Both strings start empty and stay empty unless the input is recognized; the form that comes
    ''' from the input is stored, and the other form is derived from it.
    ''' </summary>
    Private m_permNumber As String
    Private m_permText As String

#End Region


    ' ==========================================================================================================================================
    ' Constructors
    ' ==========================================================================================================================================

#Region "   Constructors"

    ''' <param name="input">
    '''   String value to process.
    ''' </param>
    Public Sub New(ByVal input As String)
        ' set member
        m_permNumber = String.Empty
        m_permText = String.Empty

        ' check input
        If String.IsNullOrEmpty(input) Then Return
        ' Trimming and lowercasing happen before detection, so " RWXR-XR-X " is accepted as text
        ' and stored as "rwxr-xr-x".
        input = input.Trim.ToLower()

        ' determine input format
        m_permType = Me.CheckFormat(input)
        ' Unknown has no branch, so both forms stay empty; for Nothing or empty input the
        ' constructor returns before m_permType is assigned, leaving the enum at its default
        ' value.
        Select Case m_permType
            ' input is number
            Case AwPermissionFormat.Number
                ' Number input is kept as typed and not padded, so "7" stays "7" while its text
                ' form is "------rwx"; text input always yields three digits through
                ' GetNumberFormat.
                m_permNumber = input
                m_permText = Me.GetTextFormat(m_permNumber)

                ' input is text
            Case AwPermissionFormat.Text
                m_permText = input
                m_permNumber = Me.GetNumberFormat(m_permText)

        End Select
    End Sub

#End Region


    ' ==========================================================================================================================================
    ' Properties
    ' ==========================================================================================================================================

#Region "    Properties"

    ' =======================================================================
    '   Type
    ' =======================================================================

#Region "       Get : Type"

    ''' <summary>
    ''' This returns the format detected at construction, which is Number, Text or Unknown once a
    ''' non-empty input has been given.
    ''' </summary>
    Public Function GetFormat() As AwPermissionFormat
        Return (m_permType)
    End Function

#End Region


    ' =======================================================================
    '   Number
    ' =======================================================================

#Region "       Get : Number"

    ''' <returns> String of number format. </returns>
    Public Function GetNumericForm() As String
        ' For number input the result can be one to three digits; it is empty when the input was
        ' not recognized.
        Return (m_permNumber)
    End Function

#End Region


    ' =======================================================================
    '   Text
    ' =======================================================================

#Region "       Get : Text"

    ''' <returns> String of text format. </returns>
    Public Function GetTextForm() As String
        ' The result is always nine characters when the input was recognized and empty otherwise.
        Return (m_permText)
    End Function

#End Region

#End Region


    ' ==========================================================================================================================================
    ' Method
    ' ==========================================================================================================================================

#Region "   Method"

    ' =======================================================================
    '   CheckFormat
    ' =======================================================================

#Region "       CheckFormat"

    ''' <summary>
    '''   Check format of the specified string value.
    ''' </summary>
    ''' <param name="input"> String to check. </param>
    ''' <returns> Format type of the specified string. </returns>
    Private Function CheckFormat(ByVal input As String) As AwPermissionFormat
        Dim rt As AwPermissionFormat
        Dim r As Text.RegularExpressions.Regex
        Dim m As Text.RegularExpressions.Match
        Dim regRule As String

        ' The value is trimmed and lowercased again here, so callers other than the constructor
        ' get the same handling.
        Dim value As String = input.Trim.ToLower()

        ' Only lengths 1 to 3 and 9 are considered; anything else, such as the four-digit "0755",
        ' is Unknown.
        Select Case value.Length
            Case 1, 2, 3 '[0-7] (1 to 3 digits)
                ' The upper bound equals the length and the pattern is anchored, so every
                ' character must be an octal digit; "8" or "75a" fails.
                regRule = "^[0-7]{1," & value.Length.ToString() & "}$"
                r = New Text.RegularExpressions.Regex(regRule)
                m = r.Match(value)
                If m.Success = False Then Return (AwPermissionFormat.Unknown)
                rt = AwPermissionFormat.Number
            Case 9 '[r|-][w|-][x|-][r|-][w|-][x|-][r|-][w|-][x|-]
                ' Each position must be a dash or its own fixed letter, so "rw-r--r--" passes
                ' while "rwsr-xr-x" fails.
                regRule = "^[-r][-w][-x][-r][-w][-x][-r][-w][-x]$"
                r = New Text.RegularExpressions.Regex(regRule)
                m = r.Match(value)
                If m.Success = False Then Return (AwPermissionFormat.Unknown)
                rt = AwPermissionFormat.Text
            Case Else
                ' An Unknown result makes both conversion methods return an empty string.
                rt = AwPermissionFormat.Unknown
        End Select

        ' return result
        Return (rt)
    End Function

#End Region


    ' =======================================================================
    '   GetNumberFormat
    ' =======================================================================

#Region "       GetNumberFormat"

    ''' <summary>
    '''   Convert specified text to number.
    ''' </summary>
    ''' <param name="input"> Value to convert. </param>
    ''' <returns> Number format string of the specified value. </returns>
    Private Function GetNumberFormat(ByVal input As String) As String
        ' check input
        input = input.Trim.ToLower()
        ' The format is checked again, so a non-text argument returns an empty string even when
        ' this method is called directly.
        If Me.CheckFormat(input) <> AwPermissionFormat.Text Then Return (String.Empty)

        ' start check
        Dim total As Integer = 0
        ' owner
        If input.Substring(0, 1) = "r" Then
            ' Each letter adds a decimal place value, so owner, group and other fall into the
            ' hundreds, tens and ones; "rwxr-xr-x" gives 400+200+100+40+10+4+1 = 755, and
            ' ToString("000") turns "--------x" into "001".
            total += 400
        End If
        If input.Substring(1, 1) = "w" Then
            total += 200
        End If
        If input.Substring(2, 1) = "x" Then
            total += 100
        End If
        ' group
        If input.Substring(3, 1) = "r" Then
            total += 40
        End If
        If input.Substring(4, 1) = "w" Then
            total += 20
        End If
        If input.Substring(5, 1) = "x" Then
            total += 10
        End If
        ' other
        If input.Substring(6, 1) = "r" Then
            total += 4
        End If
        If input.Substring(7, 1) = "w" Then
            total += 2
        End If
        If input.Substring(8, 1) = "x" Then
            total += 1
        End If

        ' covert to octal number
        Return (total.ToString("000"))
    End Function

#End Region


    ' =======================================================================
    '   GetTextFormat
    ' =======================================================================

#Region "       GetTextFormat"

    ''' <summary>
    '''   Convert to text format.
    ''' </summary>
    ''' <param name="input"> Value to convert. </param>
    ''' <returns> Text format string of the specified value. </returns>
    Private Function GetTextFormat(ByVal input As String) As String
        Dim total As Integer
        Dim rt As String = String.Empty

        ' The input is trimmed but not lowercased, which makes no difference for digits.
        input = input.Trim()

        ' check value
        If Me.CheckFormat(input) <> AwPermissionFormat.Number Then Return (String.Empty)

        ' convert to decimal
        total = Convert.ToInt32(input, 8)

        ' start decode
        ' owner
        If 0 < (total And 256) Then
            ' Convert.ToInt32 with base 8 reads "755" as 493 = 256+128+64+32+8+4+1; here 256, 128
            ' and 64 give the owner letters, so this gives "rwx" for the owner part and
            ' "rwxr-xr-x" overall.
            rt = rt & "r"
        Else
            rt = rt & "-"
        End If
        If 0 < (total And 128) Then
            rt = rt & "w"
        Else
            rt = rt & "-"
        End If
        If 0 < (total And 64) Then
            rt = rt & "x"
        Else
            rt = rt & "-"
        End If
        ' group
        If 0 < (total And 32) Then
            ' The group letters come from the 32, 16 and 8 bits, the second octal digit.
            rt = rt & "r"
        Else
            rt = rt & "-"
        End If
        If 0 < (total And 16) Then
            rt = rt & "w"
        Else
            rt = rt & "-"
        End If
        If 0 < (total And 8) Then
            rt = rt & "x"
        Else
            rt = rt & "-"
        End If
        ' other 
        If 0 < (total And 4) Then
            ' The other letters come from the 4, 2 and 1 bits, so a single digit "5" becomes 5 and
            ' gives "------r-x".
            rt = rt & "r"
        Else
            rt = rt & "-"
        End If
        If 0 < (total And 2) Then
            rt = rt & "w"
        Else
            rt = rt & "-"
        End If
        If 0 < (total And 1) Then
            rt = rt & "x"
        Else
            rt = rt & "-"
        End If

        ' return value
        Return (rt)
    End Function

#End Region

#End Region

End Class
