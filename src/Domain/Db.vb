Imports System.Configuration
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The portal's database: SQLite through Mono.Data.Sqlite, standing in for SQL Server. The
    ''' connection string "PortalDb" comes from web.config; a missing database file is made from
    ''' App_Data/schema.sql, which holds the schema and the seed data.
    ''' </summary>
    Friend Module Db
        Private ReadOnly _lock As New Object
        ''' <summary>The configured connection, with |DataDirectory| as the site's App_Data.</summary>
        Private ReadOnly _settings As New Lazy(Of SqliteConnectionStringBuilder)(
            Function() New SqliteConnectionStringBuilder(ConfigurationManager.ConnectionStrings("PortalDb").ConnectionString.Replace(
                "|DataDirectory|", System.Web.Hosting.HostingEnvironment.MapPath("~/App_Data") & "/")))

        Friend Function Open() As SqliteConnection
            Dim settings = _settings.Value
            Dim conn As New SqliteConnection(settings.ConnectionString)
            SyncLock _lock
                Dim isNew As Boolean = Not File.Exists(settings.DataSource)
                conn.Open()
                If isNew Then
                    Using cmd = conn.CreateCommand()
                        cmd.CommandText = File.ReadAllText(Path.Combine(Path.GetDirectoryName(settings.DataSource), "schema.sql"))
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            End SyncLock
            Return conn
        End Function

        Friend Function Command(ByVal con As DbConnection, ByVal sql As String, ByVal args As Object()) As DbCommand
            Dim cmd = con.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To args.Length - 1
                Dim p = cmd.CreateParameter()
                p.ParameterName = "@p" & i
                p.Value = ToDb(args(i))
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function

        ''' <summary>Dates are kept as ISO text, the form SQLite's date functions read.</summary>
        Friend Function ToDb(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Return value
        End Function

        ''' <summary>Runs a query whose values are @p0, @p1, ... in order.</summary>
        Friend Function Table(ByVal sql As String, ByVal ParamArray args As Object()) As DataTable
            Using con = Open(), cmd = Command(con, sql, args)
                Return Load(cmd)
            End Using
        End Function

        ''' <summary>Runs a query whose conditions come from a Criteria, after the @p values.</summary>
        Friend Function TableWhere(ByVal sql As String, ByVal criteria As Core.Criteria, ByVal orderBy As String, ByVal ParamArray args As Object()) As DataTable
            Using con = Open(), cmd = Command(con, sql, args)
                cmd.CommandText = "SELECT * FROM (" & sql & ") X" & criteria.ToWhere(cmd) & " ORDER BY " & orderBy
                Return Load(cmd)
            End Using
        End Function

        Friend Function Load(ByVal cmd As DbCommand) As DataTable
            Dim dt As New DataTable
            Using rd = cmd.ExecuteReader()
                dt.Load(rd)
            End Using
            Return dt
        End Function

        Friend Function Scalar(ByVal sql As String, ByVal ParamArray args As Object()) As Object
            Using con = Open(), cmd = Command(con, sql, args)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Friend Function Execute(ByVal sql As String, ByVal ParamArray args As Object()) As Integer
            Using con = Open(), cmd = Command(con, sql, args)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Value of a column, or the default when it is NULL.</summary>
        Friend Function Field(Of T)(ByVal row As DataRow, ByVal column As String, ByVal fallback As T) As T
            If IsDBNull(row(column)) Then Return fallback
            Return CType(row(column), T)
        End Function

        ''' <summary>Adds a typed column filled from each row, e.g. an HHmm number from a time.</summary>
        Friend Sub AddColumn(ByVal dt As DataTable, ByVal name As String, ByVal type As Type, ByVal fill As Func(Of DataRow, Object))
            dt.Columns.Add(name, type)
            For Each row As DataRow In dt.Rows
                row(name) = fill(row)
            Next
        End Sub

        Friend Function HHmm(ByVal value As Object) As Object
            If IsDBNull(value) Then Return DBNull.Value
            Return CInt(CDate(value).ToString("HHmm", Globalization.CultureInfo.InvariantCulture))
        End Function
    End Module

End Namespace
