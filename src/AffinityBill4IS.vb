Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

''' <summary>
''' The layout of the internal-sale invoice that Affinity fills: the seller and buyer blocks, the
''' bill's details, the product lines bound to the detail rows, the totals, the tax table and the
''' store's terms.
''' </summary>
Public Class AffinityBill4IS
    Inherits XtraReport

    Friend lblStoreBrandName, lblStoreAddress, Lblcst, lblBuystrore, lbladd, lblTIN As New XRLabel
    Friend cellInvoiceNo, cellDate, CellDespatchDocNo, CellBuyerOrderNo, cellLRDate, CellNoofcase, CellDeliveryDate,
        CellTransport, CellDueDat, CellDespatchThro, cellDestinations As New XRTableCell
    ' The product line cells, in the order Affinity binds them.
    Friend cellSno, CellItemCode, cellGoods, CellSize, cellQuantity, cellMRP, cellPrice, CellDiscPer, cellDisc,
        CellVatDesc, cellTax, celltotal As New XRTableCell
    Friend cellGtax, cellGtotal, cellGDisc, CellGqty, CellTotalwitoTax, CellDiscountAmt, CellTotalVat, CellRoundOff,
        CellTotalBill, CellAmtWords, CellRemarks, CellDueDate, CellStorenameEnd As New XRTableCell
    ' The tax lines: a caption row and two rows for the values.
    Friend TableDes As New XRTable
    Friend lblTerms As New XRRichText

    Public Sub New()
        For i As Integer = 0 To 2
            Dim Row As New XRTableRow With {.Height = 20}
            Row.Cells.Add(New XRTableCell With {.Text = If(i = 0, "Tax", ""), .TextAlignment = TextAlignment.MiddleCenter, .Borders = BorderSide.All})
            Row.Cells.Add(New XRTableCell With {.Text = If(i = 0, "Tax Amount", ""), .TextAlignment = TextAlignment.BottomRight, .Borders = BorderSide.All})
            TableDes.Rows.Add(Row)
        Next
    End Sub
End Class
