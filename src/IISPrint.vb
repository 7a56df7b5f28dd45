Namespace Global.Fennoren.Shopaid.Interfaces

    ''' <summary>
    ''' A print of a store transaction. The web application sets the keys, calls CreatePrint inside
    ''' a request and shows the report that comes back.
    ''' </summary>
    Public Interface IISPrint
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property Type() As String
        Property FilePath() As String
        Property Mode() As String
        Function CreatePrint() As Object
    End Interface

End Namespace
