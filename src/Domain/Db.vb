Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>Runs the BLL's SQL on PostgreSQL. Values go in as parameters @p0, @p1, ... in the order given.</summary>
    Friend Module Db

        Friend Function Open() As NpgsqlConnection
            Dim conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("LabResult").ConnectionString)
            conn.Open()
            Return conn
        End Function

        Friend Function Command(ByVal conn As NpgsqlConnection, ByVal sql As String, ByVal args() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, conn)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(args(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Friend Function Query(ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
            Dim table As New DataTable
            Using conn = Open(), adapter As New NpgsqlDataAdapter(Command(conn, sql, args))
                adapter.Fill(table)
            End Using
            Return table
        End Function

        Friend Function Scalar(ByVal sql As String, ByVal ParamArray args() As Object) As Object
            Using conn = Open(), cmd = Command(conn, sql, args)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>Runs one statement on a connection whose transaction is open; returns the rows it touched.</summary>
        Friend Function Execute(ByVal conn As NpgsqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As Integer
            Using cmd = Command(conn, sql, args)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>The values of a list the page builds, such as '12','13', or of a single bare value such as 12.</summary>
        Friend Function Values(ByVal list As String) As String()
            Return (From v In If(list, "").Split(","c)
                    Let s = v.Trim().Trim("'"c).Replace("''", "'")
                    Where s <> ""
                    Select s).ToArray()
        End Function
    End Module
End Namespace
