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

        Friend Function Open() As SqliteConnection
            Dim cs As String = ConfigurationManager.ConnectionStrings("PortalDb").ConnectionString
            Dim file As String = Nothing
            For Each part As String In cs.Split(";"c)
                Dim kv = part.Split(New Char() {"="c}, 2)
                If kv.Length = 2 AndAlso kv(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then file = kv(1).Trim()
            Next
            file = file.Replace("|DataDirectory|", System.Web.Hosting.HostingEnvironment.MapPath("~/App_Data") & "/")
            SyncLock _lock
                If Not System.IO.File.Exists(file) Then
                    Using con As New SqliteConnection("Data Source=" & file & ";Version=3")
                        con.Open()
                        Using cmd = con.CreateCommand()
                            cmd.CommandText = System.IO.File.ReadAllText(Path.Combine(Path.GetDirectoryName(file), "schema.sql"))
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                End If
            End SyncLock
            Dim conn As New SqliteConnection("Data Source=" & file & ";Version=3")
            conn.Open()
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
            For Each col As DataColumn In dt.Columns
                col.ReadOnly = False
                col.AllowDBNull = True
                col.MaxLength = -1
            Next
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
