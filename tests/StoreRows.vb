Imports CommonLibrary

' Reads what a test's store holds, row by row, as column name -> text.
Friend Module StoreRows
    Function ReadRows(db As Database, sql As String) As List(Of Dictionary(Of String, String))
        Dim result As New List(Of Dictionary(Of String, String))
        Using r = db.QueryReaderStart(sql)
            While r.Read()
                Dim row As New Dictionary(Of String, String)
                For i = 0 To r.FieldCount - 1
                    row(r.GetName(i)) = r.GetValue(i).ToString()
                Next
                result.Add(row)
            End While
        End Using
        Return result
    End Function
End Module
