' Holds the column-name fragments and value fragments for one insert into a user table, paired by
' position, with the table name stored without quotes, @ or brackets.
Partial Public Class SBOTools

    Partial Public Class DI

        Partial Public Class UserTables

            Partial Public Class InsertManager

                Private InsertListColPart As New Dictionary(Of Integer, String)
                Private InsertValuesPart As New Dictionary(Of Integer, String)
                Private CodeFixedSize As Integer = 0

                Private RunQuery_ADOTb As New ADODB.Recordset

                Public Sub New(ByVal pTableName As String, Optional CodeSizeFixed As Integer = 0)
                    TableName = pTableName.Replace("""", "").Replace("@", "").Replace("[", "").Replace("]", "")
                    CodeFixedSize = CodeSizeFixed
                End Sub

                Public Sub Push(ByVal pListColPart As String, ByVal pValuePart As String)
                    ' The current count becomes the key in both dictionaries, so the first push
                    ' gets 0 and the second gets 1, and each column fragment shares its key with
                    ' its value.
                    Dim i As Integer = InsertListColPart.Count
                    InsertListColPart.Add(i, pListColPart)
                    InsertValuesPart.Add(i, pValuePart)
                End Sub

            End Class

        End Class

    End Class

End Class
