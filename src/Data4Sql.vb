Namespace Global.Fennoren.Shopaid

    Public Class DocByNotFoundException
        Inherits ApplicationException

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    Public Class AreaNotFoundException
        Inherits ApplicationException

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class

End Namespace

Namespace Global.Fennoren.Shopaid.Data4Sql

    Public Class Factory

        ''' <summary>A parameter of the connection's own provider.</summary>
        Public Shared Function CreateParameter(ByVal Con As DbConnection, ByVal Name As String, ByVal Value As Object) As DbParameter
            Dim Parameter As DbParameter = DbProviderFactories.GetFactory(Con).CreateParameter()
            Parameter.ParameterName = Name
            Parameter.Value = Value
            Return Parameter
        End Function

        ''' <summary>The first row of the table that the filter selects, or Nothing.</summary>
        Friend Shared Function SelectRow(ByVal TableName As String, ByVal Filter As String, ByVal Con As DbConnection) As DataRow
            Dim Rows As New DataTable
            Using Cmd As DbCommand = Con.CreateCommand()
                Cmd.CommandText = "SELECT * FROM " & TableName & " WHERE " & Filter
                Using Reader As DbDataReader = Cmd.ExecuteReader()
                    Rows.Load(Reader)
                End Using
            End Using
            If Rows.Rows.Count = 0 Then Return Nothing
            Return Rows.Rows(0)
        End Function

        ''' <summary>The row that the filter selects; an ApplicationException when there is none.</summary>
        Friend Shared Function LoadRow(ByVal TableName As String, ByVal Filter As String, ByVal Con As DbConnection) As DataRow
            Dim Row As DataRow = SelectRow(TableName, Filter, Con)
            If Row Is Nothing Then Throw New ApplicationException("No " & TableName & " where " & Filter)
            Return Row
        End Function

    End Class

    ''' <summary>The despatch details of a bill.</summary>
    Public Class DCHeaderOtherInfo
        Public ReadOnly Property DocByCode As Integer
        Public ReadOnly Property Destination As Integer

        Public Sub New(ByVal Filter As String, ByVal Con As DbConnection)
            Dim Row As DataRow = Factory.LoadRow("DCHeaderOtherInfo", Filter, Con)
            DocByCode = Row("DocByCode")
            Destination = Row("Destination")
        End Sub
    End Class

    ''' <summary>A despatch agent.</summary>
    Public Class DocBy
        Public ReadOnly Property DocByName As String

        Public Sub New(ByVal Filter As String, ByVal Con As DbConnection)
            Dim Row As DataRow = Factory.SelectRow("DocBy", Filter, Con)
            If Row Is Nothing Then Throw New DocByNotFoundException("No DocBy where " & Filter)
            DocByName = Row("DocByName")
        End Sub
    End Class

    Public Class Area
        Public ReadOnly Property AreaName As String

        Public Sub New(ByVal Filter As String, ByVal Con As DbConnection)
            Dim Row As DataRow = Factory.SelectRow("Area", Filter, Con)
            If Row Is Nothing Then Throw New AreaNotFoundException("No Area where " & Filter)
            AreaName = Row("AreaName")
        End Sub
    End Class

    Public Class OptionGroup
        Public Sub New(ByVal Filter As String, ByVal Con As DbConnection)
            Factory.LoadRow("OptionGroup", Filter, Con)
        End Sub
    End Class

    Public Class OptionParameter
        Public Sub New(ByVal Filter As String, ByVal Con As DbConnection)
            Factory.LoadRow("OptionParameter", Filter, Con)
        End Sub
    End Class

    Public Class NumberSeries
        Public Sub New(ByVal Filter As String, ByVal Con As DbConnection)
            Factory.LoadRow("NumberSeries", Filter, Con)
        End Sub
    End Class

End Namespace
