' Stand-in for Microsoft Outlook, a host program that cannot run here. CreateObject("Outlook.Application")
' makes it through its ProgId, and the form calls it late-bound as it would call Outlook. It has only the
' members that the form calls. Its stores are plain text files: a header row naming ContactItem properties
' (and Folder, the folder path inside the store; "Contacts" where there is none), then one contact a row,
' the values separated by tabs. OUTLOOK_PROFILES names the folder that holds one store a profile,
' <profile name>.tsv; OUTLOOK_DEFAULT_PROFILE, where it is set, names the profile that Logon takes without
' asking, as Outlook does with a default profile.
<ProgId("Outlook.Application")>
Public Class OutlookApplication

    Public Function GetNamespace(ByVal Type As String) As OutlookNameSpace
        Return New OutlookNameSpace()
    End Function

End Class

Public Class OutlookNameSpace

    'The root folder of every open store: the profile's own first.
    Public ReadOnly Property Folders As New OutlookFolders()
    Public Property CurrentProfileName As String = ""

    Public Sub Logon(ByVal Profile As String, ByVal Password As String, ByVal ShowDialog As Boolean, ByVal NewSession As Boolean)
        Dim profilesFolder As String = Environment.GetEnvironmentVariable("OUTLOOK_PROFILES")
        Dim profiles As String() = {}
        If Directory.Exists(profilesFolder) Then
            profiles = Directory.GetFiles(profilesFolder, "*.tsv").Select(AddressOf Path.GetFileNameWithoutExtension).OrderBy(Function(name) name).ToArray()
        End If
        If Profile = "" Then Profile = Environment.GetEnvironmentVariable("OUTLOOK_DEFAULT_PROFILE")
        If String.IsNullOrEmpty(Profile) AndAlso ShowDialog Then Profile = ProfileChooser.Choose(profiles)
        If Not profiles.Contains(Profile) Then Throw New COMException("The Outlook profile """ & Profile & """ could not be found.")
        Folders.Clear()
        Folders.Add(OutlookFolder.Load(Path.Combine(profilesFolder, Profile & ".tsv"), Profile))
        CurrentProfileName = Profile
    End Sub

    Public Function GetDefaultFolder(ByVal FolderType As Integer) As OutlookFolder
        Const olFolderContacts As Integer = 10
        If FolderType <> olFolderContacts Then Throw New COMException("This stand-in holds only the Contacts folder.")
        If CurrentProfileName = "" Then Throw New COMException("No profile is logged on.")
        Return Folders(0).Folder("Contacts")
    End Function

    'Opens a .pst file, a store file of the format above; its root folder is the last of Folders.
    Public Sub AddStore(ByVal Store As Object)
        Folders.Add(OutlookFolder.Load(CStr(Store), Path.GetFileNameWithoutExtension(CStr(Store))))
    End Sub

    Public Sub RemoveStore(ByVal Folder As OutlookFolder)
        Folders.Remove(Folder)
    End Sub

End Class

Public Class OutlookFolders
    Inherits List(Of OutlookFolder)

    Public Function GetLast() As OutlookFolder
        Return Me(Count - 1)
    End Function

End Class

Public Class OutlookFolder

    Public Property Name As String
    Public ReadOnly Property Folders As New OutlookFolders()
    Public ReadOnly Property Items As New List(Of OutlookContact)()

    'The subfolder of that name, made where the store has none yet.
    Friend Function Folder(ByVal folderName As String) As OutlookFolder
        Dim found As OutlookFolder = Folders.Find(Function(f) f.Name = folderName)
        If found Is Nothing Then
            found = New OutlookFolder With {.Name = folderName}
            Folders.Add(found)
        End If
        Return found
    End Function

    'Reads a store file into its root folder.
    Friend Shared Function Load(ByVal storeFile As String, ByVal storeName As String) As OutlookFolder
        Dim root As New OutlookFolder With {.Name = storeName}
        Dim lines As String() = File.ReadAllLines(storeFile)
        If lines.Length = 0 Then Return root
        Dim header As String() = lines(0).Split(ControlChars.Tab)
        For Each line As String In lines.Skip(1).Where(Function(l) l.Trim() <> "")
            Dim values As String() = line.Split(ControlChars.Tab)
            Dim contact As New OutlookContact()
            Dim folder As OutlookFolder = root.Folder("Contacts")
            For i As Integer = 0 To Math.Min(header.Length, values.Length) - 1
                If header(i) = "Folder" Then
                    If values(i) = "" Then Continue For
                    folder = root
                    For Each part As String In values(i).Split("\"c)
                        folder = folder.Folder(part)
                    Next
                Else
                    CallByName(contact, header(i), CallType.Let, values(i))
                End If
            Next
            folder.Items.Add(contact)
        Next
        Return root
    End Function

End Class

Public Class OutlookContact
    Public Property Title As String = ""
    Public Property FirstName As String = ""
    Public Property MiddleName As String = ""
    Public Property LastName As String = ""
    Public Property CompanyName As String = ""
    Public Property JobTitle As String = ""
    Public Property BusinessTelephoneNumber As String = ""
    Public Property BusinessFaxNumber As String = ""
    Public Property HomeTelephoneNumber As String = ""
    Public Property HomeFaxNumber As String = ""
    Public Property Email1Address As String = ""
    Public Property WebPage As String = ""
    Public Property IMAddress As String = ""
    Public Property BusinessAddress As String = ""
    Public Property HomeAddress As String = ""
    Public Property OtherAddress As String = ""
End Class
