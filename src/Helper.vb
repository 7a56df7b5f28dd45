Imports Fennoren.Shopaid.Data4Sql
Imports Npgsql

Namespace Global.Fennoren.Web.Help

    ''' <summary>The web application's database and number helpers.</summary>
    Public Class Helper

        Private Shared ReadOnly Ones() As String = {"", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten",
            "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
        Private Shared ReadOnly Tens() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}
        Private Shared ReadOnly GroupSizes() As Long = {10000000, 100000, 1000, 100}
        Private Shared ReadOnly GroupNames() As String = {"Crore", "Lakh", "Thousand", "Hundred"}

        ''' <summary>A new connection to the shop database from the Shopaid connection string. It is not opened.</summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        Public Shared Function GetDataAdapter() As DbDataAdapter
            Return New NpgsqlDataAdapter()
        End Function

        ''' <summary>
        ''' Runs a stored procedure on a connection of its own, with the values as its parameters in
        ''' order, and returns the text it replies.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal ProcedureName As String, ByVal ParamArray Values() As Object) As String
            Using Con As DbConnection = GetConnection(), Cmd As DbCommand = Con.CreateCommand()
                Cmd.CommandText = ProcedureName
                Cmd.CommandType = CommandType.StoredProcedure
                For Each Value As Object In Values
                    Cmd.Parameters.Add(Factory.CreateParameter(Con, "", Value))
                Next
                Con.Open()
                Return CStr(Cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' The amount in words with Indian grouping, e.g. "1234567.5" gives "Rupees Twelve Lakh Thirty
        ''' Four Thousand Five Hundred Sixty Seven and Fifty Paise Only".
        ''' </summary>
        Public Shared Function AmountInWords(ByVal Amount As String) As String
            Dim Value As Decimal = Math.Round(CDec(Val(Amount)), 2)
            Dim Rupees As Long = Math.Truncate(Value)
            Dim Paise As Long = (Value - Rupees) * 100
            Dim Words As String = "Rupees " & If(Rupees = 0, "Zero", NumberInWords(Rupees))
            If Paise <> 0 Then Words &= " and " & NumberInWords(Paise) & " Paise"
            Return Words & " Only"
        End Function

        Private Shared Function NumberInWords(ByVal Number As Long) As String
            For i As Integer = 0 To GroupSizes.Length - 1
                If Number >= GroupSizes(i) Then
                    Return Trim(NumberInWords(Number \ GroupSizes(i)) & " " & GroupNames(i) & " " & NumberInWords(Number Mod GroupSizes(i)))
                End If
            Next
            If Number < 20 Then Return Ones(Number)
            Return Trim(Tens(Number \ 10) & " " & Ones(Number Mod 10))
        End Function

        ''' <summary>The Format() pattern for a number of decimals: 0 gives "0", 2 gives "0.00".</summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal Decimals As Integer) As String
            Return If(Decimals > 0, "0." & New String("0"c, Decimals), "0")
        End Function

        ''' <summary>The Format() pattern for the application's Precision setting.</summary>
        Public Shared Function GetPrecision4Trans() As String
            Return GetPrecision4FormatFnc(CInt(ConfigurationManager.AppSettings("Precision")))
        End Function

        ''' <summary>The report binding format for the application's Precision setting, e.g. "{0:0.00}".</summary>
        Public Shared Function GetPrecision4Reports() As String
            Return "{0:" & GetPrecision4Trans() & "}"
        End Function

    End Class

End Namespace
