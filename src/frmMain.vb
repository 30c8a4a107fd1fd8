Partial Class frmMain

    Private Const olFolderContacts As Integer = 10

    'The ContactItem properties read for each contact: the parts of the full name, then the fields of the
    'columns Company to Other address, in the order of lstConatactDetails' columns.
    Private ReadOnly NameParts As String() = {"Title", "FirstName", "MiddleName", "LastName"}
    Private ReadOnly ContactFields As String() = {"CompanyName", "JobTitle", "BusinessTelephoneNumber", "BusinessFaxNumber", "HomeTelephoneNumber", "HomeFaxNumber", "Email1Address", "WebPage", "IMAddress", "BusinessAddress", "HomeAddress", "OtherAddress"}

    Private oNS As Object
    Private ProfileName As String = ""

    'The check box that chooses each column of lstConatactDetails but the last (Profile).
    Private Function FieldBoxes() As CheckBox()
        Return {chkFullName, chkCompany, chkJobtitle, chkBsnsPhone, chkBsnsFax, chkHomePhone, chkHomeFax, chkEmail, chkWeb, chkIm, chkBusiness, chkHome, chkOther}
    End Function

    Private Sub ShowCount()
        lblTotalWord.Text = "Total Contacts :"
        lblCounter.Text = lstConatactDetails.Items.Count.ToString()
    End Sub

    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect.Click, mnuSelectProfile.Click
        Try
            Dim oApp As Object = CreateObject("Outlook.Application")
            Dim ns As Object = oApp.GetNamespace("MAPI")
            ns.Logon("", "", True, True)
            oNS = ns
            ProfileName = ns.CurrentProfileName
            lblProfileName.Text = ProfileName
            lblStatus.Text = "Profile selected: " & ProfileName
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub

    Private Sub btnExtract_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExtract.Click, mnuAddFolder.Click
        If ProfileName = "" Then
            MsgBox("Please select an Outlook profile first.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        If profilethread.IsBusy Then Return
        lblStatus.Text = "Extracting the contacts of " & ProfileName & "..."
        profilethread.RunWorkerAsync(ProfileName)
    End Sub

    'Reads every contact of the profile's Contacts folder, each as its properties by name.
    Private Sub profilethread_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles profilethread.DoWork
        Dim contacts As New List(Of Dictionary(Of String, String))
        For Each item As Object In oNS.GetDefaultFolder(olFolderContacts).Items
            Dim contact As New Dictionary(Of String, String) From {{"Profile", CStr(e.Argument)}}
            For Each field As String In NameParts.Concat(ContactFields)
                contact(field) = CStr(CallByName(item, field, CallType.Get))
            Next
            contacts.Add(contact)
        Next
        e.Result = contacts
    End Sub

    'Adds the contacts to the list, each field empty and its column hidden where its check box is clear.
    Private Sub profilethread_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles profilethread.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            lblStatus.Text = "Extraction failed: " & e.Error.Message
            Return
        End If
        Dim boxes As CheckBox() = FieldBoxes()
        Dim contacts As List(Of Dictionary(Of String, String)) = e.Result
        For Each contact As Dictionary(Of String, String) In contacts
            Dim row As New ListViewItem(If(chkFullName.Checked, FullName(contact), ""))
            For i As Integer = 0 To ContactFields.Length - 1
                row.SubItems.Add(If(boxes(i + 1).Checked, contact(ContactFields(i)), ""))
            Next
            row.SubItems.Add(contact("Profile"))
            lstConatactDetails.Items.Add(row)
        Next
        For i As Integer = 0 To boxes.Length - 1
            lstConatactDetails.Columns(i).Width = If(boxes(i).Checked, 120, 0)
        Next
        ShowCount()
        lblStatus.Text = contacts.Count & " contacts extracted."
    End Sub

    'The checked parts of the name (Title, First, Middle and Last Name) that the contact has.
    Private Function FullName(ByVal contact As Dictionary(Of String, String)) As String
        Dim boxes As CheckBox() = {checkBox5, chkFirstName, chkMiddleName, chkLastName}
        Return String.Join(" ", NameParts.Where(Function(field, i) boxes(i).Checked AndAlso contact(field) <> "").Select(Function(field) contact(field)))
    End Function

    Private Sub chkAllPhone_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAllPhone.CheckedChanged
        For Each box As CheckBox In {chkBsnsPhone, chkBsnsFax, chkHomePhone, chkHomeFax}
            box.Checked = chkAllPhone.Checked
        Next
    End Sub

    Private Sub tlbSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tlbSave.Click, mnuSave.Click
        If lstConatactDetails.Items.Count = 0 Then
            MsgBox("There are no contacts to save.", MsgBoxStyle.Information, Me.Text)
            Return
        End If
        Panel4.Visible = True
    End Sub

    'Writes one line a contact: the full name, then the numbers that the save options choose.
    Private Sub btnSve_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSve.Click
        Dim numberColumns As New List(Of Integer)
        If chkAllNum.Checked Then
            numberColumns.AddRange({3, 4, 5, 6})
        Else
            If chkBusinessNum.Checked Then numberColumns.Add(3)
            If chkHomeNum.Checked Then numberColumns.Add(5)
        End If
        If numberColumns.Count = 0 Then
            MsgBox("Please choose what to save.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        Using dialog As New SaveFileDialog With {.Filter = "Text Files (*.txt)|*.txt", .FileName = "Contacts.txt"}
            If dialog.ShowDialog() <> DialogResult.OK Then Return
            Dim lines As New List(Of String)
            For Each row As ListViewItem In lstConatactDetails.Items
                lines.Add(String.Join(",", {row.Text}.Concat(numberColumns.Select(Function(i) row.SubItems(i).Text).Where(Function(number) number <> ""))))
            Next
            File.WriteAllLines(dialog.FileName, lines)
            Panel4.Visible = False
            MsgBox("The contact list is saved in " & dialog.FileName, MsgBoxStyle.Information, Me.Text)
        End Using
    End Sub

    Private Sub btnCanse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCanse.Click
        Panel4.Visible = False
    End Sub

    Private Sub tlbRemoveSelected_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tlbRemoveSelected.Click, mnuRemoveSelected.Click
        For Each row As ListViewItem In lstConatactDetails.SelectedItems.Cast(Of ListViewItem)().ToList()
            row.Remove()
        Next
        ShowCount()
    End Sub

    Private Sub tlbEmptyList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tlbEmptyList.Click, mnuEmpty.Click
        lstConatactDetails.Items.Clear()
        ShowCount()
    End Sub

End Class
