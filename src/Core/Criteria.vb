Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Conditions of a lookup, one per Add: a field (a property name of the DTO or a column of
    ''' the table), an operator and a value, and the connector that joins it to the next one.
    ''' The values become parameters of the query.
    ''' </summary>
    Public Class Criteria
        Private ReadOnly _items As New List(Of String())

        Public Sub Clear()
            _items.Clear()
        End Sub

        Public Sub Add(ByVal field As String, ByVal op As String, ByVal value As Object, Optional ByVal connector As String = "")
            _items.Add(New String() {field, op, CStr(value), connector})
        End Sub

        ''' <summary>
        ''' The WHERE clause for the conditions, or "" when there are none; the values are added
        ''' to cmd as parameters.
        ''' </summary>
        Public Function ToWhere(ByVal cmd As System.Data.Common.DbCommand) As String
            If _items.Count = 0 Then Return ""
            Dim sb As New System.Text.StringBuilder(" WHERE ")
            For i As Integer = 0 To _items.Count - 1
                Dim name As String = "@c" & i
                Dim p = cmd.CreateParameter()
                p.ParameterName = name
                p.Value = _items(i)(2)
                cmd.Parameters.Add(p)
                sb.Append("[" & _items(i)(0) & "] " & _items(i)(1) & " " & name)
                If i < _items.Count - 1 Then sb.Append(" " & _items(i)(3).Trim() & " ")
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace
