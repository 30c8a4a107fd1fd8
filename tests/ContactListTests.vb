''' <summary>
''' Drives frmMain through MainWindow, which answers its dialogs and records its message boxes,
''' against a single Work store of three contacts. Each test extracts that profile when it needs
''' rows, then clicks the save, remove and empty commands and checks the rows, lblCounter, Panel4
''' and the written file. xUnit builds a new instance for each test, so every test gets its own
''' profiles folder and SavedFile path.
''' </summary>
Public Class ContactListTests

    Private ReadOnly Profiles As String = NewFolder()
    Private ReadOnly SavedFile As String = Path.Combine(Profiles, "saved.txt")

    Public Sub New()
        ' Maria has no business phone and Wei has no home phone, so the saves below can check that
        ' empty numbers are dropped from the lines.
        WriteStore(Profiles, "Work.tsv",
                   "FirstName|LastName|BusinessTelephoneNumber|BusinessFaxNumber|HomeTelephoneNumber",
                   "John|Carter|020 111|020 112|020 119",
                   "Maria|Lopez||091 222|091 333",
                   "Wei|Chen|030 444||")
    End Sub

    <Fact>
    Public Sub SaveWritesEachNameWithItsBusinessNumber()
        Using window As New MainWindow()
            window.Extract(Profiles, "Work")
            window.Form.tlbSave.PerformClick()
            Assert.True(window.Form.Panel4.Visible)
            ' The folder "missing" is not created, so File.WriteAllLines fails: SaveLines shows
            ' the error and returns False, and Panel4 stays open with the list untouched.
            window.Answer(Path.Combine(Profiles, "missing", "saved.txt"))
            window.Form.btnSve.PerformClick()
            Assert.True(window.Form.Panel4.Visible)
            Assert.Equal(3, window.Form.lstConatactDetails.Items.Count)
            Assert.Contains("missing", window.Messages.Single())
            window.Messages.Clear()
            window.Answer(SavedFile)
            window.Form.btnSve.PerformClick()
            ' The default options pick the business phone alone (column 3); Maria's is empty, so
            ' her line holds only her name.
            Assert.Equal({"John Carter,020 111", "Maria Lopez", "Wei Chen,030 444"}, File.ReadAllLines(SavedFile))
            Assert.False(window.Form.Panel4.Visible)
            Assert.Equal({"The contact list is saved in " & SavedFile}, window.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub SaveOptionsChooseTheNumbers()
        Using window As New MainWindow()
            Dim frm As frmMain = window.Form
            window.Extract(Profiles, "Work")
            frm.mnuSave.PerformClick()
            ' Clearing the only chosen option leaves no number columns, so btnSve_Click stops with
            ' a message before any dialog opens and no file is written.
            frm.chkBusinessNum.Checked = False
            frm.btnSve.PerformClick()
            Assert.Equal("Please choose what to save.", window.Messages.Single())
            Assert.False(File.Exists(SavedFile))
            frm.chkHomeNum.Checked = True
            window.Answer(SavedFile)
            frm.btnSve.PerformClick()
            ' With only chkHomeNum checked, column 5 is saved; Wei has no home phone, so only his
            ' name is written.
            Assert.Equal({"John Carter,020 119", "Maria Lopez,091 333", "Wei Chen"}, File.ReadAllLines(SavedFile))
            ' chkAllNum overrides the other two boxes and saves columns 3 to 6, dropping Maria's
            ' empty business phone and Wei's empty fax and home numbers.
            frm.chkAllNum.Checked = True
            frm.mnuSave.PerformClick()
            window.Answer(Path.Combine(Profiles, "all.txt"))
            frm.btnSve.PerformClick()
            Assert.Equal({"John Carter,020 111,020 112,020 119", "Maria Lopez,091 222,091 333", "Wei Chen,030 444"}, File.ReadAllLines(Path.Combine(Profiles, "all.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub SaveOfAnEmptyListSaysThereIsNothingToSave()
        Using window As New MainWindow()
            window.Form.tlbSave.PerformClick()
            ' An empty list stops tlbSave_Click before Panel4 is shown.
            Assert.Equal({"There are no contacts to save."}, window.Messages)
            Assert.False(window.Form.Panel4.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub RemoveSelectedRemovesTheSelectedRows()
        Using window As New MainWindow()
            window.Extract(Profiles, "Work")
            window.Form.lstConatactDetails.Items(0).Selected = True
            window.Form.lstConatactDetails.Items(2).Selected = True
            ' Rows 0 and 2 are removed together, leaving Maria, and ShowCount updates the counter
            ' to match.
            window.Form.tlbRemoveSelected.PerformClick()
            Assert.Equal("Maria Lopez", window.Form.lstConatactDetails.Items.Cast(Of ListViewItem)().Single().Text)
            Assert.Equal("1", window.Form.lblCounter.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyListClearsTheList()
        Using window As New MainWindow()
            window.Extract(Profiles, "Work")
            window.Form.mnuEmpty.PerformClick()
            Assert.Empty(window.Form.lstConatactDetails.Items)
            Assert.Equal("0", window.Form.lblCounter.Text)
        End Using
    End Sub

End Class
