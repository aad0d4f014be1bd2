Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Runs SQL against the database of the "CAS" connection string; values go in as @p0, @p1, ...</summary>
    Friend Class DBHelper
        Public Shared Function Connect() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            con.Open()
            Return con
        End Function

        ''' <summary>The WHERE (or, after another condition, AND) part for a condition that the caller gave, none when it is empty.</summary>
        Public Shared Function Where(ByVal condition As String, Optional ByVal keyword As String = "WHERE") As String
            Return IIf(String.IsNullOrWhiteSpace(condition), "", " " & keyword & " " & condition)
        End Function

        Public Shared Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As NpgsqlConnection = Connect(), da As New NpgsqlDataAdapter(Command(con, Nothing, sql, values))
                da.Fill(dt)
            End Using
            Return dt
        End Function

        Public Shared Function Execute(ByVal con As NpgsqlConnection, ByVal tran As NpgsqlTransaction, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Return Command(con, tran, sql, values).ExecuteNonQuery()
        End Function

        Public Shared Function Command(ByVal con As NpgsqlConnection, ByVal tran As NpgsqlTransaction, ByVal sql As String, ByVal ParamArray values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con, tran)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function
    End Class
End Namespace
