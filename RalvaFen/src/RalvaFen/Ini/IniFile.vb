' Reads and writes key/value pairs in an INI file through the Windows kernel32 private-profile
' functions. Writing uses Defaultinipath when path is empty and creates the file first if needed;
' reading uses path exactly as set.
Imports System.Runtime.InteropServices
Imports System.Text


Namespace RalvaFen.Ini
Public Class IniFile
    Public path As String = ""
    Public Defaultinipath As String

    Public Sub New()
    End Sub

    Public Sub New(INIPath As String)
        path = INIPath
    End Sub

    <DllImport("kernel32")> _
    Private Shared Function WritePrivateProfileString(section As String, key As String, val As String, filePath As String) As Long
    End Function
    <DllImport("kernel32")> _
    Private Shared Function GetPrivateProfileString(section As String, key As String, def As String, retVal As StringBuilder, size As Integer, filePath As String) As Integer
    End Function

    Public Sub IniWriteValue(Section As String, Key As String, Value As String)
        If (path = "") Then
            path = Defaultinipath
        End If

        If Not System.IO.File.Exists(path) Then
            System.IO.File.Create(path).Dispose()
        End If

        WritePrivateProfileString(Section, Key, Value, path)
    End Sub

    Public Function IniReadValue(Section As String, Key As String) As String
        Dim sb As New StringBuilder(5000)
        ' The 5000-character buffer caps how much of a value is returned. A missing key yields the
        ' empty default.
        GetPrivateProfileString(Section, Key, "", sb, 5000, path)
        Return sb.ToString
    End Function

End Class
End Namespace
