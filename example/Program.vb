Imports System.Reflection
Imports System.Web
Imports System.Web.Hosting
Imports DevExpress.XtraReports.UI
Imports Fennoren.InternalSales.Transaction

''' <summary>
''' Plays the web application's part for the invoice print: sets up the ASP.NET application on this
''' folder, opens a request, prints the bill that the arguments name and writes the report as text.
''' Usage: PrintExample.exe StoreCode yyyy-MM-dd Series Number
''' </summary>
Public Class Program
    Inherits MarshalByRefObject

    Public Shared Function Main(ByVal Args() As String) As Integer
        If Args.Length <> 4 Then
            Console.WriteLine("Usage: PrintExample.exe StoreCode yyyy-MM-dd Series Number")
            Return 1
        End If
        Dim Site As String = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location))
        Dim Host As Program = ApplicationHost.CreateApplicationHost(GetType(Program), "/", Site)
        Return Host.Print(Args)
    End Function

    Public Function Print(ByVal Args() As String) As Integer
        Try
            HttpContext.Current = New HttpContext(New SimpleWorkerRequest("Print.aspx", "", Console.Out))
            Dim Bill As New Affinity With {
                .StoreCode = CInt(Args(0)),
                .TransactionDate = Date.ParseExact(Args(1), "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture),
                .TransactionSeries = Args(2),
                .TransactionNumber = CInt(Args(3))}
            Write(Bill.CreatePrint())
            Return 0
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Writes each control that has text as "Name: Text", each row of a table with its cells joined,
    ''' then each row of the report's data with the bound columns in binding order.
    ''' </summary>
    Private Shared Sub Write(ByVal Report As XtraReport)
        Dim Bindings As New List(Of XRBinding)
        For Each Field As FieldInfo In Report.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            Dim Control As XRControl = TryCast(Field.GetValue(Report), XRControl)
            If Control Is Nothing Then Continue For
            If Control.Text <> "" Then Console.WriteLine(Field.Name & ": " & Control.Text)
            Bindings.AddRange(Control.DataBindings)
            If TypeOf Control Is XRTable Then
                Dim Rows As List(Of XRTableRow) = CType(Control, XRTable).Rows
                For i As Integer = 0 To Rows.Count - 1
                    Console.WriteLine(Field.Name & " row " & i & ": " & String.Join(" | ", Rows(i).Cells.Select(Function(Cell) Cell.Text)))
                Next
            End If
        Next
        For Each Row As DataRow In CType(Report.DataSource, DataSet).Tables(Report.DataMember).Rows
            Console.WriteLine(String.Join(" | ", Bindings.Select(Function(Binding) String.Format(Binding.FormatString, Row(Binding.DataMember.Split("."c)(1))))))
        Next
    End Sub
End Class
