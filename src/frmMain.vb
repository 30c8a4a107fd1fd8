Partial Class frmMain

    Private Const olFolderContacts As Integer = 10

    'The ContactItem properties read for each contact: the parts of the full name, then the fields of the
    'columns Company to Other address, in the order of lstConatactDetails' columns.
    Private ReadOnly NameParts As String() = {"Title", "FirstName", "MiddleName", "LastName"}
    ''' <summary>
    ''' These are the phone and fax properties in column order. ContactFields places them at columns
    ''' 3 to 6, and FolderNumbers reads only these four from PST contacts.
    ''' </summary>
    Private ReadOnly PhoneFields As String() = {"BusinessTelephoneNumber", "BusinessFaxNumber", "HomeTelephoneNumber", "HomeFaxNumber"}
    ''' <summary>
    ''' These are twelve properties; ContactFields(i) fills subitem i + 1, which is also the index
    ''' of its box in FieldBoxes. For example, JobTitle at index 1 goes to column 2 and is gated by
    ''' chkJobtitle.
    ''' </summary>
    Private ReadOnly ContactFields As String() = {"CompanyName", "JobTitle"}.Concat(PhoneFields).Concat({"Email1Address", "WebPage", "IMAddress", "BusinessAddress", "HomeAddress", "OtherAddress"}).ToArray()

    ''' <summary>
    ''' This is the MAPI namespace from the last successful logon. profilethread_DoWork reads the
    ''' Contacts folder through it, and it is set just before ProfileName, which btnExtract_Click
    ''' checks.
    ''' </summary>
    Private oNS As Object
    ''' <summary>
    ''' It stays empty until a logon succeeds; btnExtract_Click refuses to start while it is empty,
    ''' and each extracted contact is tagged with it.
    ''' </summary>
    Private ProfileName As String = ""

    'The check box that chooses each column of lstConatactDetails but the last (Profile).
    Private Function FieldBoxes() As CheckBox()
        ' The order must match the list's columns: index 0 gates the full name, and index i + 1
        ' gates ContactFields(i). Reordering this array or ContactFields misaligns fields, boxes
        ' and column widths.
        Return {chkFullName, chkCompany, chkJobtitle, chkBsnsPhone, chkBsnsFax, chkHomePhone, chkHomeFax, chkEmail, chkWeb, chkIm, chkBusiness, chkHome, chkOther}
    End Function

    ''' <summary>
    ''' This is called after every change to lstConatactDetails, so lblCounter always follows the
    ''' row count.
    ''' </summary>
    Private Sub ShowCount()
        lblTotalWord.Text = "Total Contacts :"
        lblCounter.Text = lstConatactDetails.Items.Count.ToString()
    End Sub

    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect.Click, mnuSelectProfile.Click
        Try
            ' Outlook is created through its ProgId and called late-bound, so each member is
            ' resolved only when the line runs.
            Dim oApp As Object = CreateObject("Outlook.Application")
            Dim ns As Object = oApp.GetNamespace("MAPI")
            ' An empty profile name with ShowDialog True lets the logon pick the profile and ask
            ' the user where needed; any failure goes to the Catch.
            ns.Logon("", "", True, True)
            ' oNS and ProfileName are set only after Logon returns, so a failed logon keeps the
            ' previous session and profile.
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
        ' A second click while an extraction runs is ignored, since RunWorkerAsync throws on a
        ' busy worker.
        If profilethread.IsBusy Then Return
        lblStatus.Text = "Extracting the contacts of " & ProfileName & "..."
        ' The profile name goes as the argument, so every contact of this run is tagged with the
        ' name current at its start.
        profilethread.RunWorkerAsync(ProfileName)
    End Sub

    'Reads every contact of the profile's Contacts folder, each as its properties by name.
    Private Sub profilethread_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles profilethread.DoWork
        Dim contacts As New List(Of Dictionary(Of String, String))
        ' This runs on the worker thread through oNS; any exception here reaches
        ' RunWorkerCompleted as e.Error.
        For Each item As Object In oNS.GetDefaultFolder(olFolderContacts).Items
            ' The Profile key is seeded first and the loop then adds all sixteen properties, so
            ' every key that RunWorkerCompleted reads exists.
            Dim contact As New Dictionary(Of String, String) From {{"Profile", CStr(e.Argument)}}
            For Each field As String In NameParts.Concat(ContactFields)
                ' CallByName reads the property by its name, so each string in NameParts and
                ' ContactFields must match a contact property.
                contact(field) = CStr(CallByName(item, field, CallType.Get))
            Next
            contacts.Add(contact)
        Next
        ' The list goes back through e.Result; the controls are touched only in
        ' RunWorkerCompleted.
        e.Result = contacts
    End Sub

    'Adds the contacts to the list, each field empty and its column hidden where its check box is clear.
    Private Sub profilethread_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles profilethread.RunWorkerCompleted
        ' On failure no rows are added, and the status shows the message.
        If e.Error IsNot Nothing Then
            lblStatus.Text = "Extraction failed: " & e.Error.Message
            Return
        End If
        Dim boxes As CheckBox() = FieldBoxes()
        Dim contacts As List(Of Dictionary(Of String, String)) = e.Result
        For Each contact As Dictionary(Of String, String) In contacts
            ' Rows are appended, not replaced, so extracting twice or from two profiles stacks
            ' their contacts.
            Dim row As New ListViewItem(If(chkFullName.Checked, FullName(contact), ""))
            For i As Integer = 0 To ContactFields.Length - 1
                ' boxes(i + 1) pairs ContactFields(i) with its box, skipping chkFullName at 0. A
                ' cleared box writes "" but keeps the cell, so the columns stay aligned; for
                ' example, clearing chkCompany gives SubItems(1) = "".
                row.SubItems.Add(If(boxes(i + 1).Checked, contact(ContactFields(i)), ""))
            Next
            ' The profile is written whatever the boxes say, in column 13, which FieldBoxes does
            ' not cover.
            row.SubItems.Add(contact("Profile"))
            lstConatactDetails.Items.Add(row)
        Next
        For i As Integer = 0 To boxes.Length - 1
            ' A column is hidden by setting its width to 0 rather than removing it, so the column
            ' indexes stay fixed for btnSve_Click. Only columns 0 to 12 change, and Profile keeps
            ' its width.
            lstConatactDetails.Columns(i).Width = If(boxes(i).Checked, 120, 0)
        Next
        ShowCount()
        ' This counts only the current run, while lblCounter counts the whole list.
        lblStatus.Text = contacts.Count & " contacts extracted."
    End Sub

    'The checked parts of the name (Title, First, Middle and Last Name) that the contact has.
    Private Function FullName(ByVal contact As Dictionary(Of String, String)) As String
        ' The boxes pair index by index with NameParts: checkBox5 with Title, chkFirstName with
        ' FirstName, and so on.
        Dim boxes As CheckBox() = {checkBox5, chkFirstName, chkMiddleName, chkLastName}
        ' A part is kept only when its box is checked and its value is not empty, so no double
        ' spaces appear. For example, an empty Title, "Maria", an empty MiddleName and "Lopez"
        ' give "Maria Lopez".
        Return String.Join(" ", NameParts.Where(Function(field, i) boxes(i).Checked AndAlso contact(field) <> "").Select(Function(field) contact(field)))
    End Function

    Private Sub chkAllPhone_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAllPhone.CheckedChanged
        ' All four phone boxes are set both ways, so clearing chkAllPhone also clears boxes that
        ' were checked one by one.
        For Each box As CheckBox In {chkBsnsPhone, chkBsnsFax, chkHomePhone, chkHomeFax}
            box.Checked = chkAllPhone.Checked
        Next
    End Sub

    Private Sub tlbSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tlbSave.Click, mnuSave.Click
        If lstConatactDetails.Items.Count = 0 Then
            MsgBox("There are no contacts to save.", MsgBoxStyle.Information, Me.Text)
            Return
        End If
        ' Panel4 holds the save options: btnSve_Click writes the file, and btnCanse_Click hides
        ' the panel.
        Panel4.Visible = True
    End Sub

    'Asks for a text file, writes the lines to it and says where; False where the user cancels or the file
    'cannot be written.
    Private Function SaveLines(ByVal fileName As String, ByVal lines As IEnumerable(Of String), ByVal savedIn As String) As Boolean
        ' fileName only seeds the dialog; the path the user picks is the one written.
        Using dialog As New SaveFileDialog With {.Filter = "Text Files (*.txt)|*.txt", .FileName = fileName}
            ' Cancelling returns False without writing anything.
            If dialog.ShowDialog() <> DialogResult.OK Then Return False
            Try
                ' An existing file at the chosen path is overwritten.
                File.WriteAllLines(dialog.FileName, lines)
            Catch ex As Exception
                ' An error such as a folder that does not exist is shown, and False keeps the
                ' caller's panel open.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                Return False
            End Try
            MsgBox(savedIn & dialog.FileName, MsgBoxStyle.Information, Me.Text)
            Return True
        End Using
    End Function

    'Writes one line a contact: the full name, then the numbers that the save options choose (columns 3 to
    '6 hold the business phone, business fax, home phone and home fax).
    Private Sub btnSve_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSve.Click
        Dim numberColumns As New List(Of Integer)
        ' chkAllNum overrides the other two boxes and gives columns 3 to 6. Otherwise the boxes
        ' give the business phone (3) and the home phone (5), but never the faxes.
        If chkAllNum.Checked Then
            numberColumns.AddRange({3, 4, 5, 6})
        Else
            If chkBusinessNum.Checked Then numberColumns.Add(3)
            If chkHomeNum.Checked Then numberColumns.Add(5)
        End If
        ' When no option is chosen, no dialog opens and nothing is written.
        If numberColumns.Count = 0 Then
            MsgBox("Please choose what to save.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        Dim lines As New List(Of String)
        For Each row As ListViewItem In lstConatactDetails.Items
            ' The name always leads, even when it is empty, and empty numbers are dropped, so no
            ' blank fields appear. The text is read from the cells, so a field whose box was clear
            ' at extraction is "" and is left out.
            lines.Add(String.Join(",", {row.Text}.Concat(numberColumns.Select(Function(i) row.SubItems(i).Text).Where(Function(number) number <> ""))))
        Next
        ' The panel stays open when the save failed or was cancelled, so the user can try again.
        If SaveLines("Contacts.txt", lines, "The contact list is saved in ") Then Panel4.Visible = False
    End Sub

    Private Sub btnCanse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCanse.Click
        Panel4.Visible = False
    End Sub

    Private Sub tlbRemoveSelected_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tlbRemoveSelected.Click, mnuRemoveSelected.Click
        ' The selection is copied first, since removing rows while walking SelectedItems would
        ' change that collection.
        For Each row As ListViewItem In lstConatactDetails.SelectedItems.Cast(Of ListViewItem)().ToList()
            row.Remove()
        Next
        ShowCount()
    End Sub

    Private Sub tlbEmptyList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tlbEmptyList.Click, mnuEmpty.Click
        lstConatactDetails.Items.Clear()
        ShowCount()
    End Sub

    'Every number read from the PST files (Sr. No., Numbers), and the text that NumberslistView shows only
    'the numbers holding ("" shows them all).
    Private ReadOnly PSTNumbers As New List(Of ListViewItem)
    ''' <summary>
    ''' FilterText is kept so that numbers arriving during a PST read are shown only when they match
    ''' the current filter.
    ''' </summary>
    Private FilterText As String = ""

    Private Sub btnPST_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPST.Click
        OpenFileDialog1.Filter = "Outlook Data Files (*.pst)|*.pst"
        ' Several files can be picked at once; each becomes a root node whose text
        ' btnStartPST_Click reads as a path.
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.FileName = ""
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Return
        For Each pstFile As String In OpenFileDialog1.FileNames
            ' Adding the same file twice gives two nodes, and that file is read twice.
            TreeView1.Nodes.Add(pstFile)
        Next
        TabControl5.SelectedTab = TabPage6
    End Sub

    Private Sub btnStartPST_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStartPST.Click
        If TreeView1.Nodes.Count = 0 Then
            MsgBox("Please add a .PST file first.", MsgBoxStyle.Exclamation, Me.Text)
            Return
        End If
        ' The Start button is hidden while the worker runs, so it cannot be started twice;
        ' RunWorkerCompleted shows it again.
        btnStartPST.Visible = False
        tabControl3.SelectedTab = TabPage7
        ' A list of the paths is passed, so the worker never reads TreeView1 itself.
        BackgroundWorker1.RunWorkerAsync(TreeView1.Nodes.Cast(Of TreeNode)().Select(Function(node) node.Text).ToList())
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
        ' This only requests a stop: DoWork checks it before each file, so the file being read is
        ' finished first.
        BackgroundWorker1.CancelAsync()
    End Sub

    'Opens each PST file in Outlook, reports its name, then the numbers of the contacts in all its folders.
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' This namespace is separate from oNS, so reading PST files does not need a selected
        ' profile.
        Dim ns As Object = CreateObject("Outlook.Application").GetNamespace("MAPI")
        For Each pstFile As String In e.Argument
            If BackgroundWorker1.CancellationPending Then
                e.Cancel = True
                Return
            End If
            ' Progress carries a String for a file name and a List(Of String) for its numbers, and
            ' ProgressChanged tells the two apart by type.
            BackgroundWorker1.ReportProgress(0, pstFile)
            ns.AddStore(pstFile)
            ' The store just added is taken as the last root folder.
            Dim store As Object = ns.Folders.GetLast()
            Try
                BackgroundWorker1.ReportProgress(0, FolderNumbers(store))
            Finally
                ' Running this in Finally detaches the store even when reading fails; the
                ' exception still ends the worker and is reported by RunWorkerCompleted.
                ns.RemoveStore(store)
            End Try
        Next
    End Sub

    'The phone and fax numbers of the contacts in the folder and its subfolders.
    Private Function FolderNumbers(ByVal folder As Object) As List(Of String)
        ' The function is recursive: it keeps each item's non-empty PhoneFields in order, then
        ' appends each subfolder's numbers, depth first.
        Dim numbers As New List(Of String)
        For Each item As Object In folder.Items
            For Each field As String In PhoneFields
                Dim number As String = CallByName(item, field, CallType.Get)
                If number <> "" Then numbers.Add(number)
            Next
        Next
        For Each subfolder As Object In folder.Folders
            numbers.AddRange(FolderNumbers(subfolder))
        Next
        Return numbers
    End Function

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If TypeOf e.UserState Is String Then
            lblStatus.Text = "Reading " & e.UserState
            Return
        End If
        For Each number As String In e.UserState
            ' The serial number is the last stored number plus one, or 1 on an empty list, so it
            ' starts again at 1 after Empty.
            Dim row As New ListViewItem(If(PSTNumbers.Count = 0, 1, CInt(PSTNumbers.Last().Text) + 1).ToString())
            row.SubItems.Add(number)
            PSTNumbers.Add(row)
            ' Every row is stored, but it is shown only when it holds FilterText; an empty filter
            ' matches everything.
            If number.Contains(FilterText) Then NumberslistView.Items.Add(row)
        Next
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        btnStartPST.Visible = True
        If e.Error IsNot Nothing Then
            lblStatus.Text = "Reading the PST files failed: " & e.Error.Message
        Else
            ' The count covers every stored number, including numbers hidden by the filter and
            ' numbers from earlier runs.
            lblStatus.Text = If(e.Cancelled, "Stopped: ", "Done: ") & PSTNumbers.Count & " numbers."
        End If
    End Sub

    Private Sub btnPSTSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPSTSave.Click
        If NumberslistView.Items.Count = 0 Then
            MsgBox("There are no numbers to save.", MsgBoxStyle.Information, Me.Text)
            Return
        End If
        ' Only the visible rows are saved, so an active filter limits the file; column 1 holds the
        ' number and column 0 the serial.
        SaveLines("Numbers.txt", NumberslistView.Items.Cast(Of ListViewItem)().Select(Function(row) row.SubItems(1).Text), "The numbers are saved in ")
    End Sub

    Private Sub btnPSTRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPSTRemove.Click
        For Each row As ListViewItem In NumberslistView.SelectedItems.Cast(Of ListViewItem)().ToList()
            ' The row is also removed from PSTNumbers, so ShowNumbers cannot bring it back.
            PSTNumbers.Remove(row)
            row.Remove()
        Next
    End Sub

    Private Sub btnPSTEmpty_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPSTEmpty.Click
        ' Both are cleared together, so the next number read starts at 1.
        PSTNumbers.Clear()
        NumberslistView.Items.Clear()
    End Sub

    Private Sub btnFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFilter.Click
        Dim text As String = InputBox("Show only the numbers that hold:", "Filter")
        ' An empty or cancelled InputBox leaves the current filter unchanged.
        If text <> "" Then ShowNumbers(text)
    End Sub

    Private Sub btnRemoveFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveFilter.Click
        ShowNumbers("")
    End Sub

    Private Sub ShowNumbers(ByVal filter As String)
        FilterText = filter
        NumberslistView.Items.Clear()
        ' The view is rebuilt from PSTNumbers, so hidden rows return when the filter widens. For
        ' example, "020" shows "020 111" but not "091 222".
        NumberslistView.Items.AddRange(PSTNumbers.Where(Function(row) row.SubItems(1).Text.Contains(filter)).ToArray())
        ' Remove Filter is enabled only while a filter is active.
        btnRemoveFilter.Enabled = filter <> ""
    End Sub

    Private Sub ToolStripMenuItem3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItem3.Click
        MsgBox("Outlook contacts:" & vbCrLf &
               "1. Click Select Outlook Profile and choose a profile." & vbCrLf &
               "2. Check the contact fields to extract." & vbCrLf &
               "3. Click Start Extracting Contact." & vbCrLf &
               "4. Click Save List and choose the numbers to save." & vbCrLf & vbCrLf &
               "PST files:" & vbCrLf &
               "1. Click Add .PST File and choose the files." & vbCrLf &
               "2. Click Start to list their numbers on the PST File tab.", MsgBoxStyle.Information, "Help")
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutToolStripMenuItem.Click
        MsgBox(My.Application.Info.Title & vbCrLf & "Version " & My.Application.Info.Version.ToString(), MsgBoxStyle.Information, "About")
    End Sub

    Private Sub mnuActivate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuActivate.Click
        ' The key is trimmed, so a key of spaces alone counts as empty and is never sent to
        ' LicenceServer.
        Dim key As String = InputBox("Enter your activation key:", "Activate").Trim()
        If key = "" Then
            MsgBox("Please enter an activation key.", MsgBoxStyle.Exclamation, Me.Text)
        ElseIf New LicenceServer().Activate(key) Then
            MsgBox("Thank you: the program is activated.", MsgBoxStyle.Information, Me.Text)
        Else
            MsgBox("The activation key was not accepted.", MsgBoxStyle.Exclamation, Me.Text)
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

End Class
