''' <summary>
''' Checks the Help, About, Activate and Exit menu items through the messages that MainWindow
''' captures from their boxes and from InputBox.
''' </summary>
Public Class HelpMenuTests

    <Fact>
    Public Sub HelpAndAboutShowHowToUseItAndTheProgramsNameAndVersion()
        Using window As New MainWindow()
            window.Form.ToolStripMenuItem3.PerformClick()
            window.Form.AboutToolStripMenuItem.PerformClick()
            Assert.Contains("Click Select Outlook Profile", window.Messages(0))
            ' The About text is the assembly title and version, joined by a line break.
            Assert.Equal("Outlook Contacts Grabber" & vbCrLf & "Version 1.0.0.0", window.Messages(1))
        End Using
    End Sub

    <Fact>
    Public Sub ActivateSendsTheKeyAndTellsThatItWasRefused()
        Using window As New MainWindow()
            window.Answer("ABCD-1234")
            window.Form.mnuActivate.PerformClick()
            ' The InputBox prompt is captured first, then the result; LicenceServer.Activate
            ' returns False for every key, so the key is refused.
            Assert.Equal({"Enter your activation key:", "The activation key was not accepted."}, window.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ActivateWithAnEmptyKeyAsksForOne()
        Using window As New MainWindow()
            ' The key is trimmed, so spaces alone count as empty and LicenceServer is never asked.
            window.Answer("  ")
            window.Form.mnuActivate.PerformClick()
            Assert.Equal({"Enter your activation key:", "Please enter an activation key."}, window.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        Using window As New MainWindow()
            window.Form.ExitToolStripMenuItem.PerformClick()
            ' Closing a form shown without a dialog disposes it.
            Assert.True(window.Form.IsDisposed)
        End Using
    End Sub

End Class
