Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>Conditions of a query: each is "field operator value", joined by AND unless a conjunction is given.</summary>
    Public Class Criteria
        Private ReadOnly _conditions As New List(Of Object())

        Public Sub Add(ByVal field As String, ByVal op As String, ByVal value As Object, Optional ByVal conjunction As String = "")
            _conditions.Add(New Object() {field, op, value, IIf(conjunction = "", "AND", conjunction)})
        End Sub

        Public Sub Clear()
            _conditions.Clear()
        End Sub

        ''' <summary>The WHERE clause, with each value added to args and named @p and its index there.</summary>
        Public Function ToWhere(ByVal args As List(Of Object)) As String
            Dim sql As String = ""
            For Each c As Object() In _conditions
                sql = sql & IIf(sql = "", " WHERE ", " " & c(3) & " ") & c(0) & " " & c(1) & " @p" & args.Count
                args.Add(c(2))
            Next
            Return sql
        End Function
    End Class

End Namespace
