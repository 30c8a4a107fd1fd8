''' <summary>
''' Drives the PST tab of the main form the way a user would, with the two store files written in
''' the constructor as the input. Each test picks those files by queuing the window's answer and
''' then clicking btnPST. Reading waits until the form's background worker is no longer busy, so the
''' checks on the numbers list, the status label and the Start button run only after it ends. The
''' stores hold four numbers in three folders, one of them nested, which fixes every expected count
''' and order.
''' </summary>
Public Class PstTests

    ''' <summary>
    ''' Each instance gets a fresh GUID-named temp folder, so tests do not share store files.
    ''' </summary>
    Private ReadOnly Folder As String = NewFolder()
    Private ReadOnly PstFiles As String()

    Public Sub New()
        ' Empty cells give no number: Peter has a business telephone and fax, Green only a home
        ' fax, and Sam only a home telephone, which makes four numbers.
        PstFiles = {WriteStore(Folder, "Archive.pst",
                               "Folder|FirstName|BusinessTelephoneNumber|BusinessFaxNumber|HomeTelephoneNumber|HomeFaxNumber",
                               "Contacts|Peter|0161 110|0161 111||",
                               "Contacts\Suppliers|Green||||0161 200"),
                    WriteStore(Folder, "Phone.pst", "Folder|FirstName|HomeTelephoneNumber", "Imported\Family|Sam|0617 150")}
    End Sub

    Private Sub AddPstFiles(ByVal window As MainWindow)
        ' Quoting keeps a path with spaces as one entry once the paths are joined into the answer
        ' the click reads.
        window.Answer(String.Join(" ", PstFiles.Select(Function(pstFile) """" & pstFile & """")))
        window.Form.btnPST.PerformClick()
    End Sub

    Private Sub ReadPstFiles(ByVal window As MainWindow)
        AddPstFiles(window)
        window.Form.btnStartPST.PerformClick()
        ' Results exist only after the worker finishes, so every check must come after this wait.
        window.WaitWhile(Function() window.Form.BackgroundWorker1.IsBusy)
    End Sub

    Private Shared Function Rows(ByVal list As ListView) As String()
        ' Pairs each row's index text with its first sub-item, for example "1 0161 110".
        Return list.Items.Cast(Of ListViewItem)().Select(Function(row) row.Text & " " & row.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub AddPstFileListsEachChosenFile()
        Using window As New MainWindow()
            AddPstFiles(window)
            Assert.Equal(PstFiles, window.Form.TreeView1.Nodes.Cast(Of TreeNode)().Select(Function(node) node.Text))
            Assert.Same(window.Form.TabPage6, window.Form.TabControl5.SelectedTab)
        End Using
    End Sub

    <Fact>
    Public Sub StartListsTheNumbersOfEveryFolderOfEveryFile()
        Using window As New MainWindow()
            ReadPstFiles(window)
            ' The order follows each file and row in turn, then the columns within a row: Peter's
            ' telephone and fax, Green's fax, then Sam from the second file.
            Assert.Equal({"1 0161 110", "2 0161 111", "3 0161 200", "4 0617 150"}, Rows(window.Form.NumberslistView))
            Assert.True(window.Form.btnStartPST.Visible)
            Assert.Equal("Done: 4 numbers.", window.Form.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithNoFileSaysSo()
        Using window As New MainWindow()
            ' No file has been added, so Start only shows a message and starts no worker.
            window.Form.TabControl5.SelectedTab = window.Form.TabPage6
            window.Form.btnStartPST.PerformClick()
            Assert.Equal({"Please add a .PST file first."}, window.Messages)
            Assert.False(window.Form.BackgroundWorker1.IsBusy)
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsTheRun()
        Using window As New MainWindow()
            AddPstFiles(window)
            window.Form.btnStartPST.PerformClick()
            Assert.False(window.Form.btnStartPST.Visible)
            window.Form.btnStop.PerformClick()
            window.WaitWhile(Function() window.Form.BackgroundWorker1.IsBusy)
            Assert.True(window.Form.btnStartPST.Visible)
            Assert.StartsWith("Stopped", window.Form.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SaveRemoveAndEmptyKeepTheNumbersList()
        Using window As New MainWindow()
            Dim frm As frmMain = window.Form
            frm.btnPSTSave.PerformClick()
            Assert.Equal({"There are no numbers to save."}, window.Messages)
            ReadPstFiles(window)
            ' Removing row two drops 0161 111, and the saved file holds just the numbers without
            ' their indexes.
            frm.NumberslistView.Items(1).Selected = True
            frm.btnPSTRemove.PerformClick()
            Dim saved As String = Path.Combine(Folder, "numbers.txt")
            window.Answer(saved)
            frm.btnPSTSave.PerformClick()
            Assert.Equal({"0161 110", "0161 200", "0617 150"}, File.ReadAllLines(saved))
            frm.btnPSTEmpty.PerformClick()
            Assert.Empty(frm.NumberslistView.Items)
        End Using
    End Sub

    <Fact>
    Public Sub FilterShowsOnlyTheNumbersHoldingTheTextUntilItIsRemoved()
        Using window As New MainWindow()
            Dim frm As frmMain = window.Form
            ReadPstFiles(window)
            ' An empty filter keeps all four rows and leaves Remove Filter disabled, yet it still
            ' shows its prompt.
            window.Answer("")
            frm.btnFilter.PerformClick()
            Assert.Equal(4, frm.NumberslistView.Items.Count)
            Assert.False(frm.btnRemoveFilter.Enabled)
            window.Answer("0161 1")
            frm.btnFilter.PerformClick()
            ' "0161 1" matches 0161 110 and 0161 111 but not 0161 200, and the kept rows keep
            ' their indexes.
            Assert.Equal({"1 0161 110", "2 0161 111"}, Rows(frm.NumberslistView))
            Assert.Equal({"Show only the numbers that hold:", "Show only the numbers that hold:"}, window.Messages)
            frm.btnRemoveFilter.PerformClick()
            Assert.Equal(4, frm.NumberslistView.Items.Count)
            Assert.False(frm.btnRemoveFilter.Enabled)
        End Using
    End Sub

End Class
