'Shows frmMain as the program does, answers the modal windows that it opens (message boxes, InputBox and
'file dialogs) with the answers a test queues, and waits for its background workers.
Friend Class MainWindow
    Implements IDisposable

    Public ReadOnly Form As frmMain
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly Answers As New Queue(Of String)
    Private WithEvents Watcher As New Timer With {.Interval = 20}

    Public Sub New()
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Form = New frmMain()
        Form.Show()
        Watcher.Start()
    End Sub

    'What the next InputBox or file dialog is answered with; a file dialog with no answer is cancelled.
    Public Sub Answer(ByVal text As String)
        Answers.Enqueue(text)
    End Sub

    'Selects the profile of the stand-in's profiles folder and extracts its contacts.
    Public Sub Extract(ByVal profilesFolder As String, ByVal profile As String)
        UseProfiles(profilesFolder, profile)
        Form.btnSelect.PerformClick()
        Form.btnExtract.PerformClick()
        WaitWhile(Function() Form.profilethread.IsBusy)
    End Sub

    Public Sub WaitWhile(ByVal busy As Func(Of Boolean))
        Dim deadline As Date = Date.Now.AddSeconds(20)
        While busy()
            If Date.Now > deadline Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Shared Function Field(ByVal owner As Object, ByVal name As String) As Object
        Dim type As Type = owner.GetType()
        Dim found As Reflection.FieldInfo = type.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        While found Is Nothing
            type = type.BaseType
            found = type.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        End While
        Return found.GetValue(owner)
    End Function

    Private Sub Watcher_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watcher.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
            Select Case dialog.GetType().Name
                Case "MessageBoxForm"
                    Messages.Add(CStr(Field(dialog, "msgbox_text")))
                    dialog.Close()
                Case "DialogForm"
                    Dim fileDialog As Object = Field(dialog, "owner")
                    If Answers.Count = 0 Then
                        dialog.Close()
                    Else
                        CType(Field(fileDialog, "fileNameComboBox"), ComboBox).Text = Answers.Dequeue()
                        CType(Field(fileDialog, "openSaveButton"), Button).PerformClick()
                    End If
                Case Else
                    Messages.Add(dialog.Controls.OfType(Of Label)().First().Text)
                    dialog.Controls.OfType(Of TextBox)().First().Text = If(Answers.Count > 0, Answers.Dequeue(), "")
                    dialog.AcceptButton.PerformClick()
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Watcher.Stop()
        Form.Dispose()
    End Sub

End Class
