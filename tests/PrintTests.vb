Imports System.Diagnostics

''' <summary>
''' The invoice print against the sample database of db/, through the example that plays the web
''' application's part, as a user starts it.
''' </summary>
Public Class PrintTests

    Private Shared Function Print(ByVal Number As Integer) As String
        Dim Exe As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../example/bin/PrintExample.exe"))
        Dim Start As New ProcessStartInfo("mono", """" & Exe & """ 1 2026-12-01 IS " & Number) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using Run As Process = Process.Start(Start)
            Dim Output As String = Run.StandardOutput.ReadToEnd()
            Run.WaitForExit()
            Assert.True(Run.ExitCode = 0, Output)
            Return Output
        End Using
    End Function

    <Fact>
    Public Sub PrintsTheInternalSaleToAStore()
        Dim Output As String = Print(42)
        For Each Line As String In {"cellInvoiceNo: IS42", "lblStoreBrandName: Fennoren Fresh",
                "lblStoreAddress: 12 Market Road, Gandhi Nagar", "Near Bus Stand, Chennai - 600020",
                "lblBuystrore: Fennoren Hill Store", "lbladd: Fern Hill", "lblTIN: TIN : 33769876543",
                "CellDespatchDocNo: 77", "CellDespatchThro: Swift Couriers", "cellDestinations: Nilgiris",
                "1 | P100 | Basmati Rice 5 kg | Bag | 2 | 120.00 | 100.00 | 10.00 | 20.00 | 5.00 | 9.00 | 189.00",
                "1.1 | P900 | Cloth Bag (free)", "3 | P210 |",
                "cellGtax: 75.96", "cellGtotal: 738.46", "cellGDisc: 37.50", "CellGqty: 7", "CellTotalwitoTax: 662.50",
                "CellTotalBill: 738.00", "CellAmtWords: Rupees Seven Hundred Thirty Eight Only",
                "TableDes row 1: VAT @ 5% | 9.00", "TableDes row 2: VAT @ 12.5% | 18.75", "TableDes row 3: VAT @ 14.5% | 48.21",
                "lblTerms: Terms and conditions of Fennoren Fresh:" & vbCrLf & "1. Goods once sold will not be taken back."}
            Assert.Contains(Line, Output)
        Next
    End Sub

    <Fact>
    Public Sub PrintsASaleToNoStoreWithoutBuyerOrDespatch()
        Dim Output As String = Print(43)
        For Each Line As String In {"cellInvoiceNo: IS43", "TableDes row 1: VAT @ 5% | 5.00", "TableDes row 2: VAT @ 12.5% | 10.00",
                "CellTotalwitoTax: 180.00", "CellAmtWords: Rupees One Hundred Ninety Five Only"}
            Assert.Contains(Line, Output)
        Next
        For Each Name As String In {"lblBuystrore", "lbladd", "lblTIN", "CellDespatchDocNo", "CellDespatchThro", "cellDestinations", "TableDes row 3"}
            Assert.DoesNotContain(Name, Output)
        Next
    End Sub

    <Fact>
    Public Sub PrintsASaleWithACustomerCodeThatIsNoNumberWithoutBuyer()
        Dim Output As String = Print(44)
        Assert.Contains("CellAmtWords: Rupees One Hundred Five Only", Output)
        Assert.DoesNotContain("lblBuystrore", Output)
    End Sub

    <Fact>
    Public Sub ABillThatIsNotThereEndsAtTheHeader()
        Dim Print As New Affinity With {.StoreCode = 1, .TransactionDate = New Date(2026, 12, 1), .TransactionSeries = "IS", .TransactionNumber = 99}
        Dim Failure = Assert.Throws(Of ApplicationException)(Function() Print.CreatePrint())
        Assert.StartsWith("Error At : 5 ", Failure.Message)
        Assert.EndsWith("No bill IS99 of 2026-12-01 at store 1 - ssp_BillCopyHeader4Print", Failure.Message)
    End Sub

End Class
