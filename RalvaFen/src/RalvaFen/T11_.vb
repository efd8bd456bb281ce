Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports RalvaFen.RalvaFen.Ini

Namespace RalvaFen
    ''' <summary>
    ''' The program's one database helper. The database settings come from the [Database] section
    ''' of the INI at IniPath: Access through OleDb (Jet) when IsAccess, else SQL Server through
    ''' SqlClient. Text and number helpers never throw on Nothing or DBNull.
    ''' </summary>
    Public Class T11_
        Private IsAccess As Boolean
        Private AccessPassword As String
        Private Ini As IniFile
        Private Crc As New CRCCalc
        Public LogFile As String

        Sub New(ByVal key_ As String, ByVal IsAccess_ As Boolean, ByVal AccessPassword_ As String, ByVal IniPath As String, ByVal flag As Boolean)
            IsAccess = IsAccess_
            AccessPassword = AccessPassword_
            Ini = New IniFile(IniPath)
            LogFile = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(IniPath)), Ini.IniReadValue("Files", "LogFile"))
        End Sub

#Region "Text and numbers"
        Public Function AsstringF(ByVal v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            Return CStr(v)
        End Function
        Public Function Asstring(ByVal v As Object) As String
            Return AsstringF(v)
        End Function
        Public Function AsIntegerF(ByVal v As Object) As Integer
            Dim d As Double
            If Double.TryParse(AsstringF(v).Trim, NumberStyles.Any, CultureInfo.CurrentCulture, d) Then Return CInt(Math.Truncate(d))
            Return 0
        End Function
        Public Function AsBooleanF(ByVal v As Object) As Boolean
            If v Is Nothing OrElse IsDBNull(v) Then Return False
            Try
                Return CBool(v)
            Catch ex As InvalidCastException
                Return False
            End Try
        End Function
        Public Function AscurrencyF(ByVal v As Object) As Decimal
            Dim d As Decimal
            If Decimal.TryParse(AsstringF(v).Trim, NumberStyles.Any, CultureInfo.CurrentCulture, d) Then Return d
            Return 0
        End Function
        Public Function IntToStr(ByVal n As Integer) As String
            Return n.ToString(CultureInfo.InvariantCulture)
        End Function
        Public Function CurrToStr(ByVal c As Decimal) As String
            Return c.ToString(CultureInfo.InvariantCulture)
        End Function
        Public Function IntAsStrF(ByVal v As Object) As String
            Return IntToStr(AsIntegerF(v))
        End Function
        ''' <summary>Zero-padded to digits: Int2Str(7, 2) gives "07".</summary>
        Public Function Int2Str(ByVal n As Integer, ByVal digits As Integer) As String
            Return IntToStr(n).PadLeft(digits, "0"c)
        End Function
        ''' <summary>Y*10000+M*100+D.</summary>
        Public Function DateToInt(ByVal d As DateTime) As Integer
            Return d.Year * 10000 + d.Month * 100 + d.Day
        End Function
        ''' <summary>H*10000+M*100+S.</summary>
        Public Function TimeToInts(ByVal d As DateTime) As Integer
            Return d.Hour * 10000 + d.Minute * 100 + d.Second
        End Function
        ''' <summary>An SQL text literal: quoted, with its quotes doubled.</summary>
        Public Function QuotedStr(ByVal s As Object) As String
            Return "'" & AsstringF(s).Replace("'", "''") & "'"
        End Function
        Public Function IIf(ByVal cond As Boolean, ByVal a As Object, ByVal b As Object) As Object
            If cond Then Return a
            Return b
        End Function
        ''' <summary>
        ''' Returns the text before the first delim and removes it, with the delim, from s. With no
        ''' delim left it returns all of s and empties s.
        ''' </summary>
        Public Function GetToken(ByRef s As String, ByVal delim As String) As String
            Dim i As Integer = AsstringF(s).IndexOf(delim)
            If i < 0 Then
                GetToken = AsstringF(s)
                s = ""
                Return GetToken
            End If
            GetToken = s.Substring(0, i)
            s = s.Substring(i + delim.Length)
        End Function
        Public Function EncryptStr(ByVal s As Object) As String
            If AsstringF(s) = "" Then Return ""
            Return Crc.Encrypt(AsstringF(s))
        End Function
        Public Function DecryptStr(ByVal s As Object) As String
            If AsstringF(s) = "" Then Return ""
            Return Crc.Decrypt(AsstringF(s))
        End Function
        ''' <summary>Whether the user interface is Arabic (the UI culture's language).</summary>
        Public Function IsArabic(ByVal userId As Integer) As Boolean
            Return Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "ar"
        End Function
        Public Sub AddToLog(ByVal message As String, ByVal level As Integer)
            File.AppendAllText(LogFile, Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " [" & level & "] " & message & Environment.NewLine)
        End Sub
#End Region

#Region "Database"
        Private Function Setting(ByVal key As String) As String
            Return Ini.IniReadValue("Database", key)
        End Function
        Private Function SqlConnectionString() As String
            Return "Data Source=" & Setting("Server") & ";Initial Catalog=" & Setting("Database") & ";User ID=" & Setting("User") & ";Password=" & Setting("Password")
        End Function
        ''' <summary>The OLE DB string of the same database, for the C# parts' OleDbConnection.</summary>
        Public Function GetConnectionString() As String
            If IsAccess Then Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Setting("AccessFile") & ";Jet OLEDB:Database Password=" & AccessPassword
            Return "Provider=SQLOLEDB;" & SqlConnectionString()
        End Function
        Private Function NewConnection() As IDbConnection
            If IsAccess Then Return New OleDb.OleDbConnection(GetConnectionString())
            Return New SqlConnection(SqlConnectionString())
        End Function
        ''' <summary>The rows of sql, or Nothing (with a log line) when it fails.</summary>
        Public Function OpenRecordSet(ByVal sql As String) As DataTable
            Dim dt As New DataTable
            Try
                If IsAccess Then
                    Using ad As New OleDb.OleDbDataAdapter(sql, GetConnectionString())
                        ad.Fill(dt)
                    End Using
                Else
                    Using conn As New SqlConnection(SqlConnectionString()), ad As New SqlDataAdapter(sql, conn)
                        ad.Fill(dt)
                    End Using
                End If
                Return dt
            Catch ex As Exception
                AddToLog(ex.Message & " : " & sql, 0)
                Return Nothing
            End Try
        End Function
        ''' <summary>A DataSet whose table tableName the adapter writes back with Update.</summary>
        Friend Function OpenRecordSet_(ByVal sql As String, ByRef adapter As SqlDataAdapter, ByRef conn As SqlConnection, ByVal tableName As String) As DataSet
            Dim ds As New DataSet
            conn = New SqlConnection(SqlConnectionString())
            adapter = New SqlDataAdapter(sql, conn)
            Dim builder As New SqlCommandBuilder(adapter)
            adapter.Fill(ds, tableName)
            Return ds
        End Function
        Private Function Execute(ByVal conn As IDbConnection, ByVal sql As String) As Boolean
            Dim wasClosed As Boolean = conn.State = ConnectionState.Closed
            Try
                If wasClosed Then conn.Open()
                Using cmd As IDbCommand = conn.CreateCommand()
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End Using
                Return True
            Catch ex As Exception
                AddToLog(ex.Message & " : " & sql, 0)
                Return False
            Finally
                If wasClosed Then conn.Close()
            End Try
        End Function
        ''' <summary>Runs one or more statements on a connection of its own.</summary>
        Public Function Exec_S(ByVal sql As String) As Boolean
            Using conn As IDbConnection = NewConnection()
                Return Execute(conn, sql)
            End Using
        End Function
        ''' <summary>Runs sql on conn, or on a connection of its own when conn is Nothing.</summary>
        Friend Function Excute_SQL(ByVal conn As SqlConnection, ByVal sql As String) As Boolean
            If conn Is Nothing Then Return Exec_S(sql)
            Return Execute(conn, sql)
        End Function
        ''' <summary>Runs sql on the OleDb connection that the caller holds.</summary>
        Public Function Excute_SQLOLE(ByVal conn As DbConnection, ByVal sql As String) As Boolean
            Return Execute(conn, sql)
        End Function
        Private Function Where(ByVal criteria As String) As String
            If AsstringF(criteria).Trim = "" Then Return ""
            Return " Where " & criteria
        End Function
        Public Function DCount(ByVal table As String, ByVal criteria As String) As Integer
            Dim dt As DataTable = OpenRecordSet("Select Count(*) From " & table & Where(criteria))
            If dt Is Nothing Then Return 0
            Return AsIntegerF(dt.Rows(0)(0))
        End Function
        ''' <summary>The field of the first row that fits, or Nothing when no row does.</summary>
        Public Function DLookup(ByVal table As String, ByVal field As String, ByVal criteria As String) As Object
            Dim dt As DataTable = OpenRecordSet("Select " & field & " From " & table & Where(criteria))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)(0)
        End Function
        ''' <summary>The largest field over the selected rows plus one; 1 when there are none.</summary>
        Public Function GetNextID(ByVal table As String, ByVal field As String, ByVal criteria As String) As Integer
            Return AsIntegerF(DLookup(table, "Max(" & field & ")", criteria)) + 1
        End Function
        Public Function Get_Next_ID_S(ByVal table As String, ByVal field As String, ByVal criteria As String) As Integer
            Return GetNextID(table, field, criteria)
        End Function
#End Region
    End Class
End Namespace
