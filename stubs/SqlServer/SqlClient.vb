' Stand-in for SQL Server and its SqlClient provider (there is no SQL Server here): only the
' SqlClient members that T11_ and Security_ call, handing on to System.Data.SQLite. The database
' named in the connection string (Initial Catalog) is one SQLite file beside RalvaFen.dll, made from
' OfficeSchema.sql when it does not exist yet. Where SQLite and SQL Server differ on the SQL the
' program sends, it does what SQL Server does: YEAR(), MONTH(), DAY(), and a datetime literal such
' as '2024-3-5 08:07:09' is stored as a datetime ('2024-03-05 08:07:09').
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Data.SqlClient

    Friend Class SqlConnection
        Inherits DbConnection
        Friend ReadOnly Inner As SQLiteConnection
        Private ReadOnly Given As String

        Shared Sub New()
            SQLiteFunction.RegisterFunction(GetType(YearFunction))
            SQLiteFunction.RegisterFunction(GetType(MonthFunction))
            SQLiteFunction.RegisterFunction(GetType(DayFunction))
        End Sub

        ''' <summary>
        ''' Unlike the real SqlConnection, which only stores the string, this constructor opens the
        ''' database and runs OfficeSchema.sql when the file does not exist yet.
        ''' </summary>
        Sub New(ByVal connectionString As String)
            Given = connectionString
            Dim cs As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Dim dir As String = Path.GetDirectoryName(GetType(SqlConnection).Assembly.Location)
            Dim file As String = Path.Combine(dir, CStr(cs("Initial Catalog")) & ".db")
            Dim isNew As Boolean = Not IO.File.Exists(file)
            Inner = New SQLiteConnection("Data Source=" & file)
            If isNew Then
                Inner.Open()
                Using cmd As New SQLiteCommand(IO.File.ReadAllText(Path.Combine(dir, "OfficeSchema.sql")), Inner)
                    cmd.ExecuteNonQuery()
                End Using
                Inner.Close()
            End If
        End Sub

        ''' <summary>Pads the date and time parts of datetime literals, as SQL Server reads them.</summary>
        Friend Shared Function Translate(ByVal sql As String) As String
            ' Any quoted text of this shape is rewritten, datetime or not, and an impossible date
            ' such as month 13 throws as soon as the command text is set; SQL Server leaves such
            ' text alone unless it converts it.
            Return Regex.Replace(sql, "'(\d{4})-(\d{1,2})-(\d{1,2})( (\d{1,2}):(\d{1,2}):(\d{1,2}))?'",
                Function(m As Match)
                    Dim d As New DateTime(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value))
                    If m.Groups(4).Success Then d = d.Add(New TimeSpan(CInt(m.Groups(5).Value), CInt(m.Groups(6).Value), CInt(m.Groups(7).Value)))
                    Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss") & "'"
                End Function)
        End Function

        ''' <summary>
        ''' The setter ignores its value, unlike SqlConnection, whose connection string can be set
        ''' while the connection is closed.
        ''' </summary>
        Public Overrides Property ConnectionString As String
            Get
                Return Given
            End Get
            Set(value As String)
            End Set
        End Property
        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property
        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub
        Public Overrides Sub Close()
            Inner.Close()
        End Sub
        Public Overrides Sub Open()
            Inner.Open()
        End Sub
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return Inner.BeginTransaction(isolationLevel)
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCommand(Inner.CreateCommand())
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A command whose text is translated to SQLite when it is set.</summary>
    Friend Class SqlCommand
        Inherits DbCommand
        Private ReadOnly Inner As SQLiteCommand

        Sub New(ByVal inner As SQLiteCommand)
            Me.Inner = inner
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return Inner.CommandText
            End Get
            Set(value As String)
                Inner.CommandText = SqlConnection.Translate(value)
            End Set
        End Property
        Public Overrides Property CommandTimeout As Integer
            Get
                Return Inner.CommandTimeout
            End Get
            Set(value As Integer)
                Inner.CommandTimeout = value
            End Set
        End Property
        Public Overrides Property CommandType As CommandType
            Get
                Return Inner.CommandType
            End Get
            Set(value As CommandType)
                Inner.CommandType = value
            End Set
        End Property
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As DbConnection
            Get
                ' This gives the inner SQLite connection, not the SqlConnection that was set,
                ' unlike SqlCommand.Connection.
                Return Inner.Connection
            End Get
            Set(value As DbConnection)
                ' Setting Nothing throws here, whereas SqlCommand accepts a null connection.
                Inner.Connection = CType(value, SqlConnection).Inner
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return Inner.Parameters
            End Get
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return Inner.Transaction
            End Get
            Set(value As DbTransaction)
                Inner.Transaction = CType(value, SQLiteTransaction)
            End Set
        End Property
        Public Overrides Sub Cancel()
            Inner.Cancel()
        End Sub
        Public Overrides Sub Prepare()
            Inner.Prepare()
        End Sub
        Public Overrides Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Return Inner.ExecuteScalar()
        End Function
        ''' <summary>
        ''' The parameters made here are SQLite ones, not SqlParameter.
        ''' </summary>
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return Inner.CreateParameter()
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return Inner.ExecuteReader(behavior)
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' Only the Fill and Update overloads shown exist, and unlike SqlDataAdapter this class does
    ''' not derive from DbDataAdapter.
    ''' </summary>
    Friend Class SqlDataAdapter
        Implements IDisposable
        Friend ReadOnly Inner As SQLiteDataAdapter

        Sub New(ByVal sql As String, ByVal conn As SqlConnection)
            Inner = New SQLiteDataAdapter(SqlConnection.Translate(sql), conn.Inner)
        End Sub
        Function Fill(ByVal ds As DataSet, ByVal tableName As String) As Integer
            Return Inner.Fill(ds, tableName)
        End Function
        Function Fill(ByVal dt As DataTable) As Integer
            Return Inner.Fill(dt)
        End Function
        Function Update(ByVal ds As DataSet, ByVal tableName As String) As Integer
            Return Inner.Update(ds, tableName)
        End Function
        Function Update(ByVal dt As DataTable) As Integer
            Return Inner.Update(dt)
        End Function
        Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    ''' <summary>Gives the adapter the insert, update and delete commands that Update needs.</summary>
    Friend Class SqlCommandBuilder
        Private ReadOnly Inner As SQLiteCommandBuilder
        Sub New(ByVal adapter As SqlDataAdapter)
            Inner = New SQLiteCommandBuilder(adapter.Inner)
        End Sub
    End Class

    ''' <summary>A part of a datetime, as SQL Server's YEAR(), MONTH() and DAY() give it.</summary>
    Friend MustInherit Class DatePartFunction
        Inherits SQLiteFunction
        Protected MustOverride Function Part(ByVal d As DateTime) As Integer
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Part(Convert.ToDateTime(args(0)))
        End Function
    End Class

    <SQLiteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class YearFunction
        Inherits DatePartFunction
        Protected Overrides Function Part(ByVal d As DateTime) As Integer
            Return d.Year
        End Function
    End Class

    <SQLiteFunction(Name:="MONTH", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class MonthFunction
        Inherits DatePartFunction
        Protected Overrides Function Part(ByVal d As DateTime) As Integer
            Return d.Month
        End Function
    End Class

    <SQLiteFunction(Name:="DAY", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class DayFunction
        Inherits DatePartFunction
        Protected Overrides Function Part(ByVal d As DateTime) As Integer
            Return d.Day
        End Function
    End Class
End Namespace
