Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>Runs a query on the hospital database; the values are bound as @p0, @p1 and so on.</summary>
    Friend Module Db
        Function Table(ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString), da As New NpgsqlDataAdapter(sql, con)
                For i As Integer = 0 To args.Length - 1
                    da.SelectCommand.Parameters.AddWithValue("p" & i, If(args(i), DBNull.Value))
                Next
                da.Fill(dt)
            End Using
            Return dt
        End Function
    End Module

End Namespace
