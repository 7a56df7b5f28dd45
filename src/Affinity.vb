' Builds a printable bill report for one transaction, identified by store code, transaction date,
' series and number. CreatePrint opens a database connection and fetches the bill header and
' detail as XML through BillPrintHelper. It fetches store and buyer details through stored
' procedures and loads the detail XML into a DataSet, which the AffinityBill4IS report's product
' cells are bound to. Header and store attributes fill report labels directly, totals are summed
' from the product nodes, and a tax breakup table is filled from one more stored procedure. The
' identifying properties must be set before CreatePrint runs, because it reads their backing
' fields.
Imports System.Text
Imports System.Xml
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Shopaid.Data4Sql
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Common
Imports Fennoren.Web.UI
Imports Fennoren.Shopaid
Imports Fennoren

Imports Fennoren.Web.Util4BillPrint
Imports Fennoren.Web.Help
Imports System.IO
Imports System.Xml.Serialization
Imports System.Drawing.Text
Imports System.Drawing
Imports System.Drawing.Printing
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

''' <summary>
''' Print generator for one bill. Each instance keeps the connection, the parameter table and the
''' step marker used during a CreatePrint call.
''' </summary>
Public Class Affinity
    Implements IISPrint

    ''' <summary>
    ''' Backing fields for the IISPrint properties. CreatePrint reads the store code, date, series
    ''' and number from these fields to select the bill.
    ''' </summary>
    Dim Print_StoreCode As Integer
    Dim Print_TerminalNumber As Integer
    Dim Print_TransactionDate As Date
    Dim Print_TransactionNumber As Integer
    Dim Print_TransactionSeries As String
    Dim Print_Type As String
    Dim Print_FilePath As String
    Dim Print_Mode As String

    Dim PrintResult As String = "1"
    ''' <summary>
    ''' Connection shared by every lookup in CreatePrint. It is opened at the start and closed in
    ''' that method's Finally block.
    ''' </summary>
    Dim Con As DbConnection
    Dim Cmd As DbCommand
    Private ParentFolderName As String
    Dim PrecisionText As String
    Dim StoreDetail As String
    ''' <summary>
    ''' Holds the BDate, BSeries, BNumber and SCode keys passed to both BillPrintHelper calls.
    ''' </summary>
    Dim ParamTable As System.Collections.Hashtable
    Dim OtherInfo As Fennoren.Shopaid.Data4Sql.DCHeaderOtherInfo
    ''' <summary>
    ''' Step marker that is overwritten as CreatePrint moves on. Its last value goes into the
    ''' message of the rethrown exception, so a failure after step 46 reports "Error At : 46".
    ''' </summary>
    Dim ErrorCheck As String


    Dim testprint As String = ""
    Dim teststorecode As Int32

    Public Property StoreCode() As Integer Implements Fennoren.Shopaid.Interfaces.IISPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal value As Integer)
            Print_StoreCode = value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements Fennoren.Shopaid.Interfaces.IISPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal value As Integer)
            Print_TerminalNumber = value
        End Set
    End Property

    Public Property TransactionDate() As Date Implements Fennoren.Shopaid.Interfaces.IISPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal value As Date)
            Print_TransactionDate = value
        End Set
    End Property

    Public Property TransactionNumber() As Integer Implements Fennoren.Shopaid.Interfaces.IISPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal value As Integer)
            Print_TransactionNumber = value
        End Set
    End Property

    Public Property TransactionSeries() As String Implements Fennoren.Shopaid.Interfaces.IISPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal value As String)
            Print_TransactionSeries = value
        End Set
    End Property

    Public Property Type() As String Implements Fennoren.Shopaid.Interfaces.IISPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal value As String)
            Print_Type = value
        End Set
    End Property

    Public Property FilePath() As String Implements Fennoren.Shopaid.Interfaces.IISPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal value As String)
            Print_FilePath = value
        End Set
    End Property

    Public Property Mode() As String Implements Fennoren.Shopaid.Interfaces.IISPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal value As String)
            Print_Mode = value
        End Set
    End Property

    ''' <summary>
    ''' Gathers all bill data, fills the report's labels and cells, binds the product rows and
    ''' returns the report object. Any exception is rethrown as an ApplicationException prefixed
    ''' with the last ErrorCheck value.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Fennoren.Shopaid.Interfaces.IISPrint.CreatePrint
        Try
            ErrorCheck = "1"
            Con = Helper.GetConnection()

            ' GetConnection may hand back a connection that is already open, so Open is called
            ' only when it is not.
            If Con.State <> ConnectionState.Open Then
                Con.Open()
                ErrorCheck = "2"
            End If
            Dim Report As New AffinityBill4IS()
            ErrorCheck = "3"
            ParamTable = New Hashtable

            StoreCode = Print_StoreCode
            ParamTable.Add("BDate", Print_TransactionDate)
            ParamTable.Add("BSeries", Print_TransactionSeries)
            ParamTable.Add("BNumber", Print_TransactionNumber)
            ParamTable.Add("SCode", StoreCode)
            Dim InvoiceNumber As String
            ' Series and number are joined with no separator, so series "A" and number 123 give
            ' the invoice number "A123".
            InvoiceNumber = Print_TransactionSeries & Print_TransactionNumber

            ' Header and detail receive the same parameters. Each call returns either XML or some
            ' other text, and the checks below treat text without a "<BillInfo>" tag as an error
            ' message.
            Dim Head As String = BillPrintHelper.GetBillCopyHeader4Print(Con, ParamTable, 2)
            ErrorCheck = "4"

            ErrorCheck = "5"

            Dim Body As String = BillPrintHelper.GetBillCopyDetail4Print(Con, ParamTable, 2)
            Dim HeaderDoc As XmlDocument
            If Head.Contains("<BillInfo>") Then
                HeaderDoc = New XmlDocument
                HeaderDoc.LoadXml(Head)
            Else

                ' The returned text and the procedure name become the exception message. The outer
                ' Catch then wraps that message again with the step marker.
                Throw New ApplicationException(Head + " - " + "ssp_BillCopyHeader4Print")
            End If
            Dim BodyDoc As XmlDocument

            ErrorCheck = "7"
            If Body.Contains("<BillInfo>") Then
                BodyDoc = New XmlDocument
                BodyDoc.LoadXml(Body)
                ErrorCheck = "7.1"
            Else
                ErrorCheck = "7.2"
                Throw New ApplicationException(Body + " - " + "ssp_BillCopyDetail4Print")
            End If

            ErrorCheck = "8"

            Dim BuyerStoreDoc As XmlDocument
            Dim StoreDoc As XmlDocument
            If StoreCode <> 0 Then
                ErrorCheck = "9"
                Dim StoreDetail As String
                ' The selling store's details are fetched by store code and must contain
                ' "<StoreDetails>"; otherwise the text is raised as an error.
                StoreDetail = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", StoreCode)

                If StoreDetail.Contains("<StoreDetails>") Then
                    StoreDoc = New XmlDocument
                    StoreDoc.LoadXml(StoreDetail)
                Else
                    Throw New ApplicationException(StoreDetail + " - ssp_GetStoreDetails4PrintOut")
                End If

            End If
            ErrorCheck = "12"
            ErrorCheck = "9"
            ' Store first points at the selling store's node. It is reassigned to the buyer's
            ' store node further down when the bill has a nonzero customer code.
            Dim Store As XmlNode = StoreDoc.DocumentElement.SelectSingleNode("//StoreDetails/Store")
            ErrorCheck = "10"

            Dim BillHeader As XmlNode = HeaderDoc.DocumentElement.SelectSingleNode("//BillInfo/BillHeader")

            ErrorCheck = "11"
            Dim xcustomercode As String
            If BillHeader.Attributes("CustomerCode") IsNot Nothing AndAlso Trim(BillHeader.Attributes("CustomerCode").Value) <> "" Then

                xcustomercode = BillHeader.Attributes("CustomerCode").Value
                ' Val reads only a leading number, so a code of "0" or one with no leading digits
                ' skips the customer lookup.
                If xcustomercode <> "" And Val(xcustomercode) <> 0 And xcustomercode IsNot Nothing Then

                    Dim CustomerDetailString As String

                    CustomerDetailString = Helper.GetResult4StoredProcedure("ssp_GetCustomerDetails4PrintOut", xcustomercode)

                    Dim CustomerDetailDoc As XmlDocument
                    ' The lookup still fails the whole print if the returned text lacks a
                    ' "<CustomerDetails>" tag.
                    If CustomerDetailString.Contains("<CustomerDetails>") Then
                        CustomerDetailDoc = New XmlDocument
                        CustomerDetailDoc.LoadXml(CustomerDetailString)
                    Else
                        Throw New ApplicationException(CustomerDetailString + " - ssp_GetCustomerDetails4PrintOut")
                    End If

                    Dim Customer As XmlNode = CustomerDetailDoc.DocumentElement.SelectSingleNode("//CustomerDetails/Customer")
                End If
            End If

            ErrorCheck = "12"

            ' The detail XML is read a second time, this time into a DataSet. ReadXml infers
            ' tables from the element structure. The renumbering loop uses the first table, and
            ' the report binding uses the table named Product.
            Dim sr = New System.IO.StringReader(Body)
            Dim ds = New DataSet("Products")
            ds.ReadXml(sr)

            ErrorCheck = "13"

            Dim count As Double
            count = ds.Tables(0).Rows.Count
            Dim sno As Integer
            Dim index As Integer
            ' Billed items keep their SNo, and each following non-billed row gets a sub-number
            ' under it. For example, a billed row with SNo 3 followed by two non-billed rows gives
            ' "3.1" and "3.2". The counter restarts at every billed row, and a non-billed row
            ' before any billed one becomes "0.1".
            For Each row As DataRow In ds.Tables(0).Rows
                If CBool(row("IsBilledItem")) Then
                    sno = row("SNo")
                    index = 0
                Else
                    index = index + 1
                    row("SNo") = sno & "." & index
                End If
            Next
            ErrorCheck = "14"

            Dim ProductRows As XmlNodeList
            Dim row1 As DataRow
            ' The totals below are taken from the XML nodes, not from the DataSet, so the
            ' renumbering above has no effect on them.
            ProductRows = BodyDoc.DocumentElement.SelectNodes("//BillInfo/Product")

            ErrorCheck = "15"
            Dim gtax As Decimal = 0
            Dim gtotal As Decimal = 0
            Dim GDisc As Decimal = 0
            Dim GTotalWOTax As Decimal = 0
            Dim gqty As Integer = 0
            Dim gpdisc As Double = 0
            Dim gmrp As Double = 0
            Dim gprice As Double = 0
            Dim gdiscount As Double = 0
            ' Val turns each attribute text into a number, and empty text counts as 0. Because
            ' gqty is an Integer, each running sum is converted back to a whole number after every
            ' addition.
            For Each Product As Object In ProductRows
                gtax += Val(Product.Attributes("TaxAmount").value)
                gtotal += Val(Product.Attributes("TransactionAmount").value)
                gqty += Val(Product.Attributes("Quantity").value)
                gpdisc += Val(Product.Attributes("PDiscountAmt").value)
                gmrp += Val(Product.Attributes("MRP").value)
                gdiscount += Val(Product.Attributes("Discount").value)
            Next
            ErrorCheck = "16"
            ' F2 gives two decimals, so 1234.5 shows as "1234.50". The discount cell shows the sum
            ' of PDiscountAmt, not the Discount attribute.
            Report.cellGtax.Text = String.Format("{0:F2}", gtax)
            Report.cellGtotal.Text = String.Format("{0:F2}", gtotal)
            Report.cellGDisc.Text = String.Format("{0:F2}", gpdisc)
            Report.CellGqty.Text = gqty
            ErrorCheck = "17"
            Dim OptionGroup As OptionGroup
            Dim OptionParameter As OptionParameter
            Dim ProductSeries As Fennoren.Shopaid.Data4Sql.NumberSeries

            OptionGroup = New OptionGroup("OptionGroupDescription = 'Bill'", Con)
            ErrorCheck = "18"
            OptionParameter = New OptionParameter("ParameterKey = 'BillFormat'", Con)

            ErrorCheck = "19"
            ' Single quotes in the series are doubled so the name stays inside the quoted filter
            ' literal; O'K becomes O''K.
            ProductSeries = New NumberSeries("SeriesName = '" & Replace(Print_TransactionSeries, "'", "''") & "'", Con)

            ErrorCheck = "20"
            ' A non-blank brand name is preferred, and StoreName is used only when the brand
            ' attribute is missing or blank.
            If Store.Attributes("StoreBrandName") IsNot Nothing AndAlso Trim(Store.Attributes("StoreBrandName").Value) <> "" Then
                Report.lblStoreBrandName.Text = Store.Attributes("StoreBrandName").Value
            Else
                Report.lblStoreBrandName.Text = Store.Attributes("StoreName").Value
            End If

            ErrorCheck = "21"

            ErrorCheck = "22"
            ' The address is built by appending to the label's existing text. Address1 and
            ' Address3 end with a comma and Address2 with a line break. Address1 "12 Main Rd",
            ' Address2 "Block B", CityName "Town" and Pincode "600001" give "12 Main Rd, Block B",
            ' a line break, then "Town - 600001".
            If Store.Attributes("Address1") IsNot Nothing AndAlso Trim(Store.Attributes("Address1").Value) <> "" Then
                Report.lblStoreAddress.Text += Store.Attributes("Address1").Value + ", "
            End If

            ErrorCheck = "23"
            If Store.Attributes("Address2") IsNot Nothing AndAlso Trim(Store.Attributes("Address2").Value) <> "" Then
                Report.lblStoreAddress.Text += Store.Attributes("Address2").Value + Chr(13) + Chr(10)
            End If

            ErrorCheck = "24"
            If Store.Attributes("Address3") IsNot Nothing AndAlso Trim(Store.Attributes("Address3").Value) <> "" Then
                Report.lblStoreAddress.Text += Store.Attributes("Address3").Value + ", "
            End If

            ErrorCheck = "25"
            If Store.Attributes("CityName") IsNot Nothing AndAlso Trim(Store.Attributes("CityName").Value) <> "" Then
                Report.lblStoreAddress.Text += Store.Attributes("CityName").Value
            End If

            ErrorCheck = "26"
            If Store.Attributes("Pincode") IsNot Nothing AndAlso Trim(Store.Attributes("Pincode").Value) <> "" Then
                Report.lblStoreAddress.Text += " - " + Store.Attributes("Pincode").Value + Chr(13) + Chr(10)
            End If

            ErrorCheck = "27"
            If Store.Attributes("LandLine") IsNot Nothing AndAlso Trim(Store.Attributes("LandLine").Value) <> "" Then
                Report.lblStoreAddress.Text += "Phone : " + Store.Attributes("LandLine").Value
            End If

            ErrorCheck = "28"
            If Store.Attributes("Fax") IsNot Nothing AndAlso Trim(Store.Attributes("Fax").Value) <> "" Then
                Report.lblStoreAddress.Text += "  Fax : " + Store.Attributes("Fax").Value + Chr(13) + Chr(10)
            End If

            ErrorCheck = "29"
            If Store.Attributes("Email") IsNot Nothing AndAlso Trim(Store.Attributes("Email").Value) <> "" Then
                Report.lblStoreAddress.Text += "EMail  :" + Store.Attributes("Email").Value
            End If

            ErrorCheck = "30"
            If Store.Attributes("TINNumber") IsNot Nothing AndAlso Trim(Store.Attributes("TINNumber").Value) <> "" Then
                ' The TIN line replaces any earlier text of Lblcst, and the CST line and the "PAN
                ' Number: " caption are appended after it. The caption is added whether or not the
                ' other lines are present.
                Report.Lblcst.Text = "TIN Number: " + Store.Attributes("TINNumber").Value + vbCrLf
            End If

            ErrorCheck = "31"
            If Store.Attributes("CSTNumber") IsNot Nothing AndAlso Trim(Store.Attributes("CSTNumber").Value) <> "" Then
                Report.Lblcst.Text += "CST Number: " + Store.Attributes("CSTNumber").Value + vbCrLf
            End If

            Report.Lblcst.Text += "PAN Number: "

            ErrorCheck = "32"
            Dim index1 As Integer

            Dim StoreBrandName As String
            Dim StoreName As String
            Dim StoreAddress As String = ""
            Dim City As String = ""
            Dim StoreBrandCode As Integer = 65
            Dim Tin As String
            Dim Cst As String

            Dim StoreDetailDoc1 As New XmlDocument

            Dim Storestring As String
            Dim AddressString1 As New System.Text.StringBuilder
            Dim AddressString2 As New System.Text.StringBuilder
            Dim cityname As String
            ' The customer code is passed as a store code, so the buyer is looked up as a store.
            ' From here on Store refers to the buyer's node, and later reads of Store, including
            ' Precision, use the buyer's attributes whenever the code is nonzero.
            If Val(BillHeader.Attributes("CustomerCode").Value) <> 0 Then
                StoreDetail = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", BillHeader.Attributes("CustomerCode").Value)


                If StoreDetail.Contains("<StoreDetails>") Then
                    BuyerStoreDoc = New XmlDocument
                    BuyerStoreDoc.LoadXml(StoreDetail)
                Else
                    Throw New ApplicationException(StoreDetail + "-" + "ssp_GetStoreDetails4PrintOut")
                End If
                ErrorCheck = "11"
                ' The buyer's CityName is read without checking that the attribute exists, and the
                ' buyer block below prints it with the Pincode.
                Store = BuyerStoreDoc.SelectSingleNode("//StoreDetails/Store")
                cityname = Store.Attributes("CityName").Value
            End If

            If Val(BillHeader.Attributes("CustomerCode").Value) <> 0 Then

                ' Same brand-over-name rule as for the seller, but the buyer's details go to
                ' lblBuystrore, lbladd and lblTIN. Address2 replaces lbladd's text, and the later
                ' lines are appended to it.
                If Store.Attributes("StoreBrandName").Value <> "" Then
                    Storestring = Store.Attributes("StoreBrandName").Value
                Else
                    Storestring = Store.Attributes("StoreName").Value
                End If
                Report.lblBuystrore.Text = Storestring & Chr(13) + Chr(10)
                If Store.Attributes("Address1") IsNot Nothing AndAlso Trim(Store.Attributes("Address1").Value) <> "" Then
                    Report.lblBuystrore.Text += Store.Attributes("Address1").Value + Chr(13) + Chr(10)
                End If
                If Store.Attributes("Address2") IsNot Nothing AndAlso Trim(Store.Attributes("Address2").Value) <> "" Then
                    Report.lbladd.Text = Store.Attributes("Address2").Value + Chr(13) + Chr(10)
                End If
                If Store.Attributes("Address3") IsNot Nothing AndAlso Trim(Store.Attributes("Address3").Value) <> "" Then
                    Report.lbladd.Text += Store.Attributes("Address3").Value + Chr(13) + Chr(10)
                End If
                If cityname <> "" Then
                    Report.lbladd.Text += cityname + " - " + Store.Attributes("Pincode").Value
                End If

                If Store.Attributes("TINNumber") IsNot Nothing AndAlso Trim(Store.Attributes("TINNumber").Value) <> "" Then
                    Report.lblTIN.Text = "TIN : " + Store.Attributes("TINNumber").Value + Chr(13) + Chr(10)
                End If
                If Store.Attributes("CSTNumber") IsNot Nothing AndAlso Trim(Store.Attributes("CSTNumber").Value) <> "" Then
                    Report.lblTIN.Text += "CST : " + Store.Attributes("CSTNumber").Value
                End If
            End If

            ErrorCheck = "43"

            ' precisionReports is the format string applied to the numeric product bindings
            ' further down.
            Dim precision As String = Helper.GetPrecision4Trans()
            Dim precisionReports As String = Helper.GetPrecision4Reports()

            ErrorCheck = "44"

            Report.cellInvoiceNo.Text = InvoiceNumber

            ErrorCheck = "45"
            Dim DocNo As String = ""
            Dim DocSeries As String = ""
            Dim DocSeries1 As String
            ' OrderReference is treated as "series;number", and only the part after the first
            ' semicolon is shown.
            If BillHeader.Attributes("OrderReference") IsNot Nothing AndAlso Trim(BillHeader.Attributes("OrderReference").Value) <> "" Then
                DocNo = BillHeader.Attributes("OrderReference").Value
            End If

            ErrorCheck = "46"
            Try
                If DocNo <> "" Then

                    ' Spaces are removed before splitting, so "AB ; 1042" becomes "AB;1042" and
                    ' the despatch document cell shows "1042". A value with no semicolon leaves
                    ' the cell as designed, and the surrounding Try lets any error here pass
                    ' without stopping the print.
                    DocNo = DocNo.Replace(" ", "")

                    Dim DocStr() As String
                    DocStr = DocNo.Split(New Char() {";"c})

                    If DocStr.Length > 1 Then
                        DocSeries = DocStr(0)
                        DocSeries1 = DocStr(1)
                        Report.CellDespatchDocNo.Text = DocSeries1
                    End If
                End If
            Catch ex As Exception

            End Try

            ErrorCheck = "47"

            ' The bill date prints as day/month/year, for example 05/03/2021.
            Report.cellDate.Text = Format(Print_TransactionDate, "dd/MM/yyyy")

            ' Each optional header attribute is copied only when present and non-blank, so missing
            ' values leave the report's designed text in place.
            If BillHeader.Attributes("LRNumber") IsNot Nothing AndAlso Trim(BillHeader.Attributes("LRNumber").Value) <> "" Then
                Report.CellBuyerOrderNo.Text = BillHeader.Attributes("LRNumber").Value
            End If
            ErrorCheck = "47.1"
            If BillHeader.Attributes("LRDate") IsNot Nothing AndAlso Trim(BillHeader.Attributes("LRDate").Value) <> "" Then
                Report.cellLRDate.Text = BillHeader.Attributes("LRDate").Value
            End If
            If BillHeader.Attributes("NoofCases") IsNot Nothing AndAlso Trim(BillHeader.Attributes("NoofCases").Value) <> "" Then
                Report.CellNoofcase.Text = BillHeader.Attributes("NoofCases").Value
            End If
            If BillHeader.Attributes("DeliveryDate") IsNot Nothing AndAlso Trim(BillHeader.Attributes("DeliveryDate").Value) <> "" Then
                Report.CellDeliveryDate.Text = BillHeader.Attributes("DeliveryDate").Value
            End If
            If BillHeader.Attributes("Transport") IsNot Nothing AndAlso Trim(BillHeader.Attributes("Transport").Value) <> "" Then
                Report.CellTransport.Text = BillHeader.Attributes("Transport").Value
            End If
            If BillHeader.Attributes("DueDate") IsNot Nothing AndAlso Trim(BillHeader.Attributes("DueDate").Value) <> "" Then
                Report.CellDueDat.Text = BillHeader.Attributes("DueDate").Value
            End If
            ErrorCheck = "48"

            Try

                ' The filter matches the bill on store code, escaped series, the date as
                ' yyyy-MM-dd and the number as a quoted literal. Every failure in this block is
                ' caught, so the bill still prints without despatch agent or destination.
                OtherInfo = New Fennoren.Shopaid.Data4Sql.DCHeaderOtherInfo("StoreCode = " & StoreCode & " AND BillSeries='" & Replace(Print_TransactionSeries, "'", "''") & "' AND BillDate='" & Format(Print_TransactionDate, "yyyy-MM-dd") & "' AND BillNumber='" & Print_TransactionNumber & "' ", Con)

                ErrorCheck = "49"
                ErrorCheck = "50"
                ErrorCheck = "51"

                ErrorCheck = "52"
                ' A code of 0 means none is recorded, and the lookup is skipped.
                If OtherInfo.DocByCode <> 0 Then
                    Try
                        Dim DespatchAgent As New Fennoren.Shopaid.Data4Sql.DocBy("DocByCode=" & OtherInfo.DocByCode, Con)
                        Report.CellDespatchThro.Text = DespatchAgent.DocByName
                    Catch de As Fennoren.Shopaid.DocByNotFoundException
                    Catch de1 As Exception
                    End Try
                End If

                ErrorCheck = "53"
                If OtherInfo.Destination <> 0 Then
                    Try
                        Dim DestinationArea As New Fennoren.Shopaid.Data4Sql.Area("AreaCode=" & OtherInfo.Destination, Con)
                        Report.cellDestinations.Text = DestinationArea.AreaName
                    Catch ae As Fennoren.Shopaid.AreaNotFoundException
                    Catch ae2 As Exception
                    End Try
                End If

                ErrorCheck = "54"
                ErrorCheck = "55"
            Catch ex As Exception

            End Try
            ErrorCheck = "56"

            ErrorCheck = "57"
            ' Commits the SNo changes so every row is unchanged before the report binds to the
            ' DataSet.
            ds.AcceptChanges()

            ErrorCheck = "58"
            ' With DataMember "Product", the detail band repeats once per row of the Product
            ' table. Each binding path below names a column of that table, and the last argument
            ' is the display format.
            Report.DataSource = ds
            Report.DataMember = "Product"
            ErrorCheck = "59"

            Report.cellSno.DataBindings.Add("Text", ds, "Product.SNo")
            Report.CellItemCode.DataBindings.Add("Text", ds, "Product.ProductCode")
            Report.cellGoods.DataBindings.Add("Text", ds, "Product.ProductFullName")
            Report.CellSize.DataBindings.Add("Text", ds, "Product.UnitDescription")
            Report.cellQuantity.DataBindings.Add("Text", ds, "Product.Quantity")
            Report.cellMRP.DataBindings.Add("Text", ds, "Product.MRP")
            Report.cellPrice.DataBindings.Add("Text", ds, "Product.Rate", precisionReports)
            Report.CellDiscPer.DataBindings.Add("Text", ds, "Product.PDiscountPer", precisionReports)
            Report.cellDisc.DataBindings.Add("Text", ds, "Product.PDiscountAmt", precisionReports)
            Report.CellVatDesc.DataBindings.Add("Text", ds, "Product.Tax", precisionReports)

            Report.cellTax.DataBindings.Add("Text", ds, "Product.TaxAmount", precisionReports)
            Report.celltotal.DataBindings.Add("Text", ds, "Product.TransactionAmount", precisionReports)
            ErrorCheck = "60"

            ErrorCheck = "61"
            Dim gprice1 As Double
            ' The formatted totals are parsed back from the cell texts. A total of 1180.00 with
            ' tax of 180.00 gives 1000.00, which the second assignment shows as "1000.00",
            ' replacing the CStr text.
            gprice1 = CDbl(Report.cellGtotal.Text)

            Dim gtaxvalue As Double
            ErrorCheck = "62"
            gtaxvalue = CDbl(Report.cellGtax.Text)

            Dim totalwotax As Double
            ErrorCheck = "63"
            totalwotax = (gprice1 - gtaxvalue)

            ErrorCheck = "64"
            Report.CellTotalwitoTax.Text = CStr(totalwotax)

            ErrorCheck = "65"
            Report.CellTotalwitoTax.Text = String.Format("{0:F2}", totalwotax)

            ErrorCheck = "66"
            If BillHeader.Attributes("DiscountAmount") IsNot Nothing AndAlso Trim(BillHeader.Attributes("DiscountAmount").Value) <> "" Then
                Report.CellDiscountAmt.Text = BillHeader.Attributes("DiscountAmount").Value
            End If
            If BillHeader.Attributes("TotalVAT") IsNot Nothing AndAlso Trim(BillHeader.Attributes("TotalVAT").Value) <> "" Then
                Report.CellTotalVat.Text = BillHeader.Attributes("TotalVAT").Value
            End If
            ErrorCheck = "67"

            If BillHeader.Attributes("ROD") IsNot Nothing AndAlso Trim(BillHeader.Attributes("ROD").Value) <> "" Then
                Report.CellRoundOff.Text = BillHeader.Attributes("ROD").Value
            End If

            ErrorCheck = "68"
            If BillHeader.Attributes("BillAmount") IsNot Nothing AndAlso Trim(BillHeader.Attributes("BillAmount").Value) <> "" Then
                Report.CellTotalBill.Text = BillHeader.Attributes("BillAmount").Value
            End If

            ErrorCheck = "69"
            ' Words are produced from whatever CellTotalBill holds, which is the designed default
            ' text when the header has no BillAmount.
            Report.CellAmtWords.Text = Helper.AmountInWords(Report.CellTotalBill.Text)

            ErrorCheck = "70"
            If BillHeader.Attributes("AdditionalInformation") IsNot Nothing AndAlso Trim(BillHeader.Attributes("AdditionalInformation").Value) <> "" Then
                Report.CellRemarks.Text = BillHeader.Attributes("AdditionalInformation").Value
            End If

            ErrorCheck = "71"
            If BillHeader.Attributes("DueDate") IsNot Nothing AndAlso Trim(BillHeader.Attributes("DueDate").Value) <> "" Then
                Report.CellDueDate.Text = BillHeader.Attributes("DueDate").Value
            End If
            ErrorCheck = "72"
            ' The closing store name repeats the seller's label exactly as it was set above.
            Report.CellStorenameEnd.Text = Report.lblStoreBrandName.Text


            ErrorCheck = "73"

            ' PrecisionText is built from the Precision attribute of the current Store node and
            ' later formats the amounts in appended tax rows.
            PrecisionText = Helper.GetPrecision4FormatFnc(CInt(Store.Attributes("Precision").Value))


            ErrorCheck = "74"


            ' Show the store's rtf terms file in the footer section
            If File.Exists(HttpContext.Current.Request.MapPath("/shopaid/ispages/bills/Footer/" & Print_StoreCode & ".rtf")) Then
                ' A terms file named after the store code is loaded only if it exists, so a store
                ' without one prints an empty terms area. Both MapPath calls need
                ' HttpContext.Current, so this runs only inside a web request.
                Report.lblTerms.LoadFile(HttpContext.Current.Server.MapPath("/shopaid/ispages/bills/Footer/" & Print_StoreCode & ".rtf"))
            End If
            ErrorCheck = "75"

            Using dtGSTDetails As New System.Data.DataTable()
                ' The Cmd field is reused for this command and disposed at the end of the Using
                ' block.
                Using Cmd = Con.CreateCommand

                    With Cmd
                        ' The procedure receives the same four bill keys, passed as named
                        ' parameters, and each row it returns holds a Description and a TaxAmount.
                        Using adp As Common.DbDataAdapter = Helper.GetDataAdapter
                            .CommandText = "ssp_GetTaxBreakup4WSBillPrint"
                            .CommandType = CommandType.StoredProcedure

                            .Parameters.Add(Factory.CreateParameter(Con, "BDate", Print_TransactionDate))
                            .Parameters.Add(Factory.CreateParameter(Con, "BSeries", Print_TransactionSeries))
                            .Parameters.Add(Factory.CreateParameter(Con, "BNumber", Print_TransactionNumber))
                            .Parameters.Add(Factory.CreateParameter(Con, "SCode", Print_StoreCode))
                            adp.SelectCommand = Cmd
                            adp.Fill(dtGSTDetails)
                        End Using
                    End With

                End Using
                ErrorCheck = "76"

                Dim ivcnt As Integer = dtGSTDetails.Rows.Count
                ErrorCheck = "77"
                Dim dtDescMapping As New DataTable
                ErrorCheck = "78"
                dtDescMapping.Columns.Add(New DataColumn("Description", System.Type.GetType("System.String")))
                ErrorCheck = "79"
                dtDescMapping.Columns.Add(New DataColumn("TaxAmount", System.Type.GetType("System.Decimal")))
                ErrorCheck = "80"
                ' With one or two breakup rows, the entries fill the report table's existing rows
                ' starting at index 1, and row 0 is not touched.
                If ivcnt < 3 Then
                    For k As Integer = 0 To dtGSTDetails.Rows.Count - 1

                        Report.TableDes.Rows(k + 1).Cells(0).Text = dtGSTDetails.Rows(k).Item("Description")
                        Report.TableDes.Rows(k + 1).Cells(1).Text = dtGSTDetails.Rows(k).Item("TaxAmount")
                    Next

                End If
                ErrorCheck = "81"
                Dim tablerowcount As Integer
                ' With more than two rows, ivcnt - 2 rows are appended and then all entries are
                ' written to rows 1 through ivcnt, so the table needs at least ivcnt + 1 rows. For
                ' ivcnt = 5, three rows are appended, which is enough when the designed table has
                ' three rows.
                If ivcnt > 2 Then
                    tablerowcount = ivcnt - 2
                    Dim fontName As String = "Tahoma"
                    Dim fontsize As Integer = 8
                    Dim TableFont As Font = New Font(fontName, 8.25F, FontStyle.Bold)
                    For i As Integer = 0 To tablerowcount - 1

                        ' The first tablerowcount breakup rows are copied into dtDescMapping,
                        ' which serves only as the source for the appended rows' initial text.
                        Dim drowCopyInMapping As DataRow = dtDescMapping.NewRow()
                        drowCopyInMapping("Description") = dtGSTDetails.Rows(i).Item("Description")
                        drowCopyInMapping("TaxAmount") = dtGSTDetails.Rows(i).Item("TaxAmount")

                        dtDescMapping.Rows.Add(drowCopyInMapping)
                    Next
                    dtDescMapping.AcceptChanges()
                    ErrorCheck = "82"
                    For i As Integer = 0 To tablerowcount - 1
                        Dim drB As DataRow = dtDescMapping.Rows(i)
                        Dim trB As New XRTableRow()
                        trB.Height = 20
                        Dim tcB As New XRTableCell()
                        tcB.Text = drB("Description")
                        tcB.TextAlignment = TextAlignment.MiddleCenter
                        tcB.Borders = BorderSide.All
                        trB.Cells.Add(tcB)

                        tcB = New XRTableCell()
                        ' Amounts in appended rows are formatted with PrecisionText, but the loop
                        ' below writes the raw values over every row up to ivcnt.
                        tcB.Text = Format(drB("TaxAmount"), PrecisionText)
                        tcB.TextAlignment = TextAlignment.BottomRight
                        tcB.Borders = BorderSide.All
                        ' This assignment replaces the one above it, so amount cells keep only a
                        ' bottom border.
                        tcB.Borders = BorderSide.Bottom

                        trB.Cells.Add(tcB)
                        Report.TableDes.Rows.Add(trB)
                    Next

                    ' Overwrites rows 1 through ivcnt with the breakup entries in order, covering
                    ' both the designed rows and the appended rows.
                    For k As Integer = 0 To dtGSTDetails.Rows.Count - 1

                        Report.TableDes.Rows(k + 1).Cells(0).Text = dtGSTDetails.Rows(k).Item("Description")
                        Report.TableDes.Rows(k + 1).Cells(1).Text = dtGSTDetails.Rows(k).Item("TaxAmount")
                    Next
                    TableFont.Dispose()

                    ErrorCheck = "83"
                End If
            End Using
            ' The report is returned still bound to the in-memory DataSet. The connection is
            ' closed by Finally after the return.
            Return Report
        Catch ex As Exception
            ' Only the original message is carried, prefixed with the last step reached, for
            ' example "Error At : 75     Error : ...".
            Throw New ApplicationException("Error At : " & ErrorCheck & "     Error : " & ex.Message)
        Finally
            ' Runs after both success and failure, so the connection never stays open after
            ' CreatePrint.
            If Con IsNot Nothing AndAlso Con.State <> ConnectionState.Closed Then Con.Close()
        End Try
    End Function
End Class
