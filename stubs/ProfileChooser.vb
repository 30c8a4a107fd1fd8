' Part of the Outlook stand-in (see OutlookApplication.vb): the small window in which Logon lets the user
' choose one of the profiles it found, as Outlook's own profile chooser does.
Friend Class ProfileChooser
    Inherits Form

    Private ReadOnly lstProfiles As New ListBox With {.Dock = DockStyle.Fill}

    Private Sub New(ByVal profiles As String())
        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Text = "Choose Profile"
        ClientSize = New Size(260, 180)
        StartPosition = FormStartPosition.CenterScreen
        lstProfiles.Items.AddRange(profiles)
        If profiles.Length > 0 Then lstProfiles.SelectedIndex = 0
        Controls.Add(lstProfiles)
        Controls.Add(btnOK)
        AcceptButton = btnOK
    End Sub

    'The chosen profile; closing the window without choosing is an error, as it is in Outlook.
    Friend Shared Function Choose(ByVal profiles As String()) As String
        Using chooser As New ProfileChooser(profiles)
            If chooser.ShowDialog() <> DialogResult.OK OrElse chooser.lstProfiles.SelectedItem Is Nothing Then
                Throw New COMException("The user cancelled the profile selection.")
            End If
            Return CStr(chooser.lstProfiles.SelectedItem)
        End Using
    End Function

End Class
