'Writes store files of the Outlook stand-in for a test: rows of values separated by "|", the first naming
'ContactItem properties; and points the stand-in at a folder of profiles.
Friend Module StoreFiles

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "contacts-grabber-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function WriteStore(ByVal folder As String, ByVal fileName As String, ParamArray rows As String()) As String
        Dim store As String = Path.Combine(folder, fileName)
        File.WriteAllLines(store, rows.Select(Function(row) row.Replace("|", vbTab)))
        Return store
    End Function

    Public Sub UseProfiles(ByVal folder As String, ByVal defaultProfile As String)
        Environment.SetEnvironmentVariable("OUTLOOK_PROFILES", folder)
        Environment.SetEnvironmentVariable("OUTLOOK_DEFAULT_PROFILE", defaultProfile)
    End Sub

End Module
