''' <summary>
''' Checks profile selection and extraction against two stores: Work, with name parts and several
''' other fields, and Home, with one contact. The tests cover how rows stack across extractions, how
''' the check boxes empty cells and hide columns, and the refusal to extract before a profile is
''' chosen.
''' </summary>
Public Class ExtractTests

    Private ReadOnly Profiles As String = NewFolder()

    Public Sub New()
        WriteStore(Profiles, "Work.tsv",
                   "Title|FirstName|MiddleName|LastName|CompanyName|JobTitle|BusinessTelephoneNumber|HomeFaxNumber|IMAddress",
                   "Mr.|John|A.|Carter|Carter Freight|Manager|020 111|020 119|jcarter",
                   "|Maria||Lopez|Lopez Design|Designer|091 222||")
        ' The empty Folder value keeps Anna in the store's Contacts folder, which is the folder
        ' GetDefaultFolder returns.
        WriteStore(Profiles, "Home.tsv", "Folder|FirstName|LastName|HomeTelephoneNumber", "|Anna|Smith|030 333")
    End Sub

    <Fact>
    Public Sub SelectProfileShowsTheChosenProfile()
        Using window As New MainWindow()
            UseProfiles(Profiles, "Home")
            window.Form.mnuSelectProfile.PerformClick()
            Assert.Equal("Home", window.Form.lblProfileName.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExtractAddsTheContactsOfEachProfileToTheList()
        Using window As New MainWindow()
            window.Extract(Profiles, "Work")
            window.Extract(Profiles, "Home")
            Dim rows = window.Form.lstConatactDetails.Items.Cast(Of ListViewItem)().ToList()
            ' Rows from the two extractions stack in order, and empty name parts are skipped, so
            ' Maria's name has no leading title.
            Assert.Equal({"Mr. John A. Carter", "Maria Lopez", "Anna Smith"}, rows.Select(Function(row) row.Text))
            ' Under the default boxes, Carter's job title, home fax and IM address come out empty,
            ' while the profile name always fills the last cell.
            Assert.Equal({"Carter Freight", "", "020 111", "", "", "", "", "", "", "", "", "", "Work"},
                         rows(0).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(1).Select(Function(cell) cell.Text))
            ' SubItems(5) is HomeTelephoneNumber: its ContactFields index is 4, plus one for the
            ' name column.
            Assert.Equal("030 333", rows(2).SubItems(5).Text)
            Assert.Equal("Home", rows(2).SubItems(13).Text)
            Assert.Equal("3", window.Form.lblCounter.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CheckBoxesChooseTheFieldsAndColumns()
        Using window As New MainWindow()
            Dim frm As frmMain = window.Form
            ' chkAllPhone sets all four phone boxes both ways, so clearing it also clears each
            ' phone box.
            frm.chkAllPhone.Checked = True
            Assert.True(frm.chkHomeFax.Checked)
            frm.chkAllPhone.Checked = False
            Assert.False(frm.chkBsnsPhone.Checked)
            frm.chkJobtitle.Checked = True
            frm.chkIm.Checked = True
            frm.chkCompany.Checked = False
            frm.chkMiddleName.Checked = False
            frm.checkBox5.Checked = False
            window.Extract(Profiles, "Work")
            Dim carter As ListViewItem = frm.lstConatactDetails.Items(0)
            Assert.Equal("John Carter", carter.Text)
            Assert.Equal({"", "Manager", "", "jcarter"}, {carter.SubItems(1).Text, carter.SubItems(2).Text, carter.SubItems(3).Text, carter.SubItems(9).Text})
            ' A cleared box gives its column width 0, and a checked one gives it width 120.
            Assert.Equal({0, 120, 0, 120}, {frm.ColumnHeader2.Width, frm.ColumnHeader3.Width, frm.ColumnHeader4.Width, frm.ColumnHeader10.Width})
            frm.chkFullName.Checked = False
            window.Extract(Profiles, "Work")
            ' Items(2) is Carter from the second extraction; with chkFullName clear, his name cell
            ' is empty and the name column's width is 0.
            Assert.Equal("", frm.lstConatactDetails.Items(2).Text)
            Assert.Equal(0, frm.ColumnHeader1.Width)
        End Using
    End Sub

    <Fact>
    Public Sub ExtractWithoutAProfileAsksForOneAndReadsNothing()
        Using window As New MainWindow()
            window.Form.btnExtract.PerformClick()
            Assert.Equal({"Please select an Outlook profile first."}, window.Messages)
            ' The ProfileName guard returns before RunWorkerAsync, so the worker never starts and
            ' no rows are added.
            Assert.False(window.Form.profilethread.IsBusy)
            Assert.Empty(window.Form.lstConatactDetails.Items)
        End Using
    End Sub

End Class
