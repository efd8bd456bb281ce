Imports RalvaFen.RalvaFen.Ini

''' <summary>Each test gets a settings file and a database of its own.</summary>
Module Helpers
    Public ReadOnly Dir As String = Path.GetDirectoryName(GetType(Helpers).Assembly.Location)

    Function FreshIni(ByVal name As String) As String
        Dim iniPath As String = Path.Combine(Dir, name & ".ini")
        File.Copy(Path.Combine(Dir, "Settings.ini"), iniPath, True)
        Dim ini As New IniFile(iniPath)
        ini.IniWriteValue("Database", "Database", name)
        File.Delete(Path.Combine(Dir, name & ".db"))
        Return iniPath
    End Function
End Module
