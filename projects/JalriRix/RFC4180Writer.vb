' Writes a DataTable to a TextWriter as comma-separated lines, one per row. A header line of
' column names can be added, and every value can optionally be wrapped in double quotes.
Imports System.IO

Public Class RFC4180Writer
    Public Shared Sub WriteDataTable(sourceTable As DataTable, writer As TextWriter, includeHeaders As Boolean, includeStringDelimiters As Boolean)

        If (includeHeaders) Then
            Dim headerValues As New List(Of String)
            For Each column As DataColumn In sourceTable.Columns
                If includeStringDelimiters Then
                    headerValues.Add(QuoteValue(column.ColumnName))
                Else
                    headerValues.Add(column.ColumnName)
                End If
            Next
            writer.WriteLine(String.Join(",", headerValues.ToArray()))
        End If

        Dim items() As String = Nothing
        For Each row As DataRow In sourceTable.Rows
            If includeStringDelimiters Then
                ' Each value goes through ToString, so DBNull is written as an empty field.
                items = row.ItemArray.Select(Function(obj) QuoteValue(obj.ToString())).ToArray()
                writer.WriteLine(String.Join(",", items))
            Else
                items = row.ItemArray.Select(Function(obj) obj.ToString()).ToArray()
                writer.WriteLine(String.Join(",", items))
            End If
        Next

        ' Flushes but leaves the writer open; the caller closes it.
        writer.Flush()
    End Sub

    Private Shared Function QuoteValue(value As String) As String
        ' Inner quotes are doubled and the value is wrapped in quotes, so a"b becomes "a""b".
        Return String.Concat("""", value.Replace("""", """"""), """")
    End Function

End Class
