''' <summary>
''' Copies the settings of one saved host over another and stores the result. The constructor fills
''' two combo boxes with host names in list order, so a combo index is also an index into
''' SettingsHolder.Current.Hosts. When the form closes with OK, the FormClosing handler checks the
''' choice, asks for confirmation, clones the first host into the second's slot and saves; choosing
''' the same host or answering No cancels the close.
''' </summary>
Public NotInheritable Class HostCopyDialog
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        For Each item As DsaFtp.AppHostSettings In SettingsHolder.Current.Hosts
            Me.comboIPAddress1.Items.Add(item.HostName)
            Me.comboIPAddress2.Items.Add(item.HostName)

            ' Selects the first host in both lists; with no hosts the loop never runs and nothing
            ' is selected.
            Me.comboIPAddress1.SelectedIndex = 0
            Me.comboIPAddress2.SelectedIndex = 0
        Next
    End Sub

    Private Sub HostsSwitchSettings(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If (Me.DialogResult = Windows.Forms.DialogResult.OK) Then
            Dim index1 As Integer = Me.comboIPAddress1.SelectedIndex
            Dim index2 As Integer = Me.comboIPAddress2.SelectedIndex

            ' Copying a host onto itself is refused, and cancelling the close keeps the dialog
            ' open for another choice.
            If index1 = index2 Then
                Dim message As String
                message = "同じホストに切り換えることはできません."

                MessageBox.Show(message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

                e.Cancel = True
            Else
                Dim message As String = Me.comboIPAddress2.Text & "に切り換えますか?"
                Dim result As DialogResult = MessageBox.Show(message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Information)

                If result = Windows.Forms.DialogResult.Yes Then
                    Dim name As String = Me.comboIPAddress2.Text
                    ' The target's name is captured before its slot is replaced, so it keeps its
                    ' own name while the rest comes from the source's clone.
                    SettingsHolder.Current.Hosts(index2) = SettingsHolder.Current.Hosts(index1).Clone()
                    SettingsHolder.Current.Hosts(index2).HostName = name
                    SettingsHolder.XmlStore.Save(SettingsHolder.Current)
                Else
                    ' Answering No also keeps the dialog open instead of closing it.
                    e.Cancel = True
                End If
            End If
        End If
    End Sub
End Class
