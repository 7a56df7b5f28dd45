Imports Fennoren.Shopaid.Data4Sql

Namespace Global.Fennoren.Web.Util4BillPrint

    ''' <summary>
    ''' Reads a bill for printing. Each entry of the parameter table is a named parameter of the
    ''' procedure; the bill type (2 for an internal sale) goes as "BType".
    ''' </summary>
    Public Class BillPrintHelper

        Public Shared Function GetBillCopyHeader4Print(ByVal Con As DbConnection, ByVal ParamTable As Hashtable, ByVal BillType As Integer) As String
            Return GetBillCopy("ssp_BillCopyHeader4Print", Con, ParamTable, BillType)
        End Function

        Public Shared Function GetBillCopyDetail4Print(ByVal Con As DbConnection, ByVal ParamTable As Hashtable, ByVal BillType As Integer) As String
            Return GetBillCopy("ssp_BillCopyDetail4Print", Con, ParamTable, BillType)
        End Function

        Private Shared Function GetBillCopy(ByVal ProcedureName As String, ByVal Con As DbConnection, ByVal ParamTable As Hashtable, ByVal BillType As Integer) As String
            Using Cmd As DbCommand = Con.CreateCommand()
                Cmd.CommandText = ProcedureName
                Cmd.CommandType = CommandType.StoredProcedure
                For Each Entry As DictionaryEntry In ParamTable
                    Cmd.Parameters.Add(Factory.CreateParameter(Con, Entry.Key, Entry.Value))
                Next
                Cmd.Parameters.Add(Factory.CreateParameter(Con, "BType", BillType))
                Return CStr(Cmd.ExecuteScalar())
            End Using
        End Function

    End Class

End Namespace
