' Builds a filled TOPrint4ElteroWatch report for one stock transfer between two stores.
' CreatePrint reads the transfer's header and item XML using the source store, destination store,
' date, series and number properties. It sorts the items by ProductName and loads the store
' details of both stores through the same stored procedure. It then turns the addresses into label
' text and binds the sorted items to report cells. All properties used as criteria must be set
' before CreatePrint runs, and every helper call shares one connection held in a field.
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.TO.Print.ElteroWatch
Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Web.Help
Imports Fennoren.Web.Util4TOPrint.ToPrintHelper
Imports System.Xml.Linq
Imports System.IO
Imports System.Xml
Imports System.Text

Public Class ValvaLia
    Implements ITOPrint

    ''' <summary>
    ''' Set again on each CreatePrint call and opened only when not already open; every data helper
    ''' inside CreatePrint receives this same connection.
    ''' </summary>
    Private Con As Common.DbConnection
    Private Cmd As Common.DbCommand

    Private Print_FilePath As String
    Public Property FilePath() As String Implements ITOPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal value As String)
            Print_FilePath = value
        End Set
    End Property

    Private Print_ImagePath As String

    Public Property ImagePath() As String Implements ITOPrint.ImagePath
        Get
            Return Print_ImagePath
        End Get
        Set(ByVal value As String)
            Print_ImagePath = value
        End Set
    End Property

    Private Print_Mode As String

    Public Property Mode() As String Implements ITOPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal value As String)
            Print_Mode = value
        End Set
    End Property

    ''' <summary>
    ''' Source store code: it picks the Store record, the quantity precision, the option value, the
    ''' FromStore criterion and the details in the store block.
    ''' </summary>
    Private Print_StoreCode As Integer
    Public Property StoreCode() As Integer Implements ITOPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal value As Integer)
            Print_StoreCode = value
        End Set
    End Property

    Private Print_TerminalNumber As Integer
    Public Property TerminalNumber() As Integer Implements ITOPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal value As Integer)
            Print_TerminalNumber = value
        End Set
    End Property

    Private Print_TransactionDate As Date
    Public Property TransactionDate() As Date Implements ITOPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal value As Date)
            Print_TransactionDate = value
        End Set
    End Property

    Private Print_TransactionNumber As Integer
    Public Property TransactionNumber() As Integer Implements ITOPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal value As Integer)
            Print_TransactionNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Printed before the number with one space between them, so series "TO" and number 15 show as
    ''' "TO 15".
    ''' </summary>
    Private Print_TransactionSeries As String

    Public Property TransactionSeries() As String Implements ITOPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal value As String)
            Print_TransactionSeries = value
        End Set
    End Property
    ''' <summary>
    ''' Destination store code: it fills the ToStore criterion and supplies the details shown in the
    ''' supplier block.
    ''' </summary>
    Private Print_ToStoreCode As Integer
    Public Property ToStoreCode() As Integer Implements ITOPrint.ToStoreCode
        Get
            Return Print_ToStoreCode
        End Get
        Set(ByVal value As Integer)
            Print_ToStoreCode = value
        End Set
    End Property

    ''' <summary>
    ''' CreatePrint prints this value, followed by a line break, as the report title.
    ''' </summary>
    Private Print_Type As String

    Public Property Type() As String Implements ITOPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal value As String)
            Print_Type = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the filled TOPrint4ElteroWatch report as Object. The source store, destination
    ''' store, date, series and number properties must be set first, because they select the
    ''' transfer.
    ''' </summary>
    Public Function CreatePrint() As Object Implements ITOPrint.CreatePrint
        Try
            ' GetConnection may return an already open connection, so Open is called only when the
            ' state is not Open, which avoids an exception from opening twice.
            Con = GetConnection()

            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If

            Dim strClientName As String
            Dim strStoreName As String
            Dim strStoreBrandName As String
            Dim strTINNo As String
            Dim strDLNo As String
            '
            Dim strStoreAddress1 As String
            Dim strStoreAddress2 As String
            Dim strStoreAddress3 As String
            Dim strStoreTel As String
            '
            Dim ToPrint As TOPrint4ElteroWatch
            Dim strHeader As String
            Dim strStoreXml As String
            Dim xmlDoc As XmlDocument


            ' The store is looked up with a filter string, so store code 12 becomes
            ' "StoreCode=12". Its Precision becomes the format string used for unit values in the
            ' header and detail calls.
            Dim MyStore As New Store("StoreCode=" & Print_StoreCode, Con)
            Dim UnitFormat As String = GetPrecision4FormatFnc(MyStore.Precision)

            Dim strBilledQtyPrecision As String = GetPrecision4XtraReportQty(Con, False, Print_StoreCode, False, Nothing, False, Nothing)

            Dim strTranNo As String = Print_TransactionSeries & " " & CStr(Print_TransactionNumber)
            ' The same criteria table drives both the header and the detail queries, so the two
            ' always describe the same transfer.
            Dim CriteriaTable As New Hashtable()
            CriteriaTable.Add("ToDate", Print_TransactionDate)
            CriteriaTable.Add("ToNumber", Print_TransactionNumber)
            CriteriaTable.Add("ToStore", Print_ToStoreCode)
            CriteriaTable.Add("FromStore", Print_StoreCode)
            CriteriaTable.Add("ToSeries", Print_TransactionSeries)
            '
            'Call function to get the header part
            '
            strHeader = GetTransferOutCopyHeader4Print(Con, CriteriaTable, UnitFormat, strBilledQtyPrecision)

            'Call function to get the detail part
            Dim output As String = GetTransferOutCopyDetail4Print(Con, CriteriaTable, 0, UnitFormat, strBilledQtyPrecision)
            '
            Dim xdoc As XDocument = XDocument.Parse(output)
            ' --------------------------------------------------------------------.]
            'Create a new xdocument that will sort the products by alphabet      .]
            '---------------------------------------------------------------------]
            Dim sortedXDoc As XDocument = New XDocument()
            ' The root already belongs to xdoc, so LINQ to XML adds a copy of it. RemoveNodes then
            ' clears only the copy's children and keeps its attributes, while xdoc still holds the
            ' items that the query below reads.
            sortedXDoc.Add(xdoc.Root)
            sortedXDoc.Root.RemoveNodes()

            ' Items are ordered by their ProductName attribute text. An item without that
            ' attribute makes .Value throw a NullReferenceException.
            sortedXDoc.Root.Add( _
             From item In xdoc.Root.Elements() _
             Order By item.Attribute("ProductName").Value Ascending _
             Select item _
            )
            '
            'Call function to get the store details
            strStoreXml = GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_StoreCode)
            Dim docstore As XmlDocument
            'Load the XML Data
            If strStoreXml.Contains("<StoreDetails>") = True Then
                docstore = New XmlDocument()
                docstore.LoadXml(strStoreXml)
            Else
                Throw New ApplicationException(strStoreXml + "-" + "ssp_GetStoreDetails4PrintOut")
            End If
            ' Only the first Store element is read. Each attribute is read by name, so a missing
            ' attribute throws a NullReferenceException rather than giving an empty string.
            Dim Nodestore As XmlNode = docstore.SelectSingleNode("//StoreDetails/Store")
            strStoreAddress1 = Nodestore.Attributes("Address1").Value
            strStoreAddress2 = Nodestore.Attributes("Address2").Value
            strStoreAddress3 = Nodestore.Attributes("Address3").Value
            strStoreTel = Nodestore.Attributes("LandLine").Value

            strClientName = Setup.GetClientName(Con)
            strStoreBrandName = Nodestore.Attributes("StoreBrandName").Value
            strStoreName = Nodestore.Attributes("StoreName").Value
            strTINNo = Nodestore.Attributes("TINNumber").Value
            strDLNo = Nodestore.Attributes("DLNumber").Value


            ' Same check and error message as for the source store, applied here to the
            ' destination store.
            strStoreXml = GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_ToStoreCode)
            'Load the XML Data
            If strStoreXml.Contains("<StoreDetails>") = True Then
                xmlDoc = New XmlDocument()
                xmlDoc.LoadXml(strStoreXml)
            Else
                Throw New ApplicationException(strStoreXml + "-" + "ssp_GetStoreDetails4PrintOut")
            End If
            Dim NodeToStore As XmlNode = xmlDoc.SelectSingleNode("//StoreDetails/Store")
            Dim strToStoreAddress1 As String = NodeToStore.Attributes("Address1").Value
            Dim strToStoreAddress2 As String = NodeToStore.Attributes("Address2").Value
            Dim strToStoreAddress3 As String = NodeToStore.Attributes("Address3").Value
            '
            Dim strToStoreName As String = NodeToStore.Attributes("StoreName").Value
            Dim strToTinNo As String = NodeToStore.Attributes("TINNumber").Value
            Dim strToDLNo As String = NodeToStore.Attributes("DLNumber").Value
            Dim strToStoreTel As String = NodeToStore.Attributes("LandLine").Value
            Dim strToStoreBrandName As String = NodeToStore.Attributes("StoreBrandName").Value

            Dim doc As New XmlDocument
            doc.LoadXml(strHeader)

            ' The "//" path searches the whole header document, so the TransferOut element is
            ' found wherever TransferOutCopy sits. Its attributes supply validity, date, quantity
            ' and remarks.
            Dim node As XmlNode = doc.DocumentElement.SelectSingleNode("//TransferOutCopy/TransferOut")
            Dim strTransVal As String

            strTransVal = CType(GetOptionValue(MasterOptions.TransferOutCopyPrint, Fields.Shortname, Print_StoreCode, Con, Nothing), String)
            ToPrint = New TOPrint4ElteroWatch

            ' Each non-empty destination line is followed by CR LF. The phone line gets a "Phone :
            ' " prefix, and empty fields add nothing.
            Dim strSupDetails As New StringBuilder
            If strToStoreAddress1 <> "" Then
                strSupDetails.Append(strToStoreAddress1)
                strSupDetails.Append(ControlChars.CrLf)
            End If
            If strToStoreAddress2 <> "" Then
                strSupDetails.Append(strToStoreAddress2)
                strSupDetails.Append(ControlChars.CrLf)
            End If
            If strToStoreAddress3 <> "" Then
                strSupDetails.Append(strToStoreAddress3)
                strSupDetails.Append(ControlChars.CrLf)
            End If
            If strToStoreTel <> "" Then
                strSupDetails.Append(Trim("Phone" & " " & ":" & " " & strToStoreTel))
                strSupDetails.AppendLine()
            End If
            ' The destination TIN goes to its own label, lblSupTIN. In the address text it leaves
            ' only an extra blank line.
            If strToTinNo <> "" Then
                ToPrint.lblSupTIN.Text = strToTinNo
                strSupDetails.AppendLine()

            End If
            ToPrint.lblSupplierName.Text = strToStoreBrandName
            ToPrint.lblSupAddress.Text = strSupDetails.ToString
            ' The source store block has the same layout, except that the phone line is followed
            ' by a blank line. The DL number comes last with no trailing break, and its caption
            ' "DL Number " plus " " prints two spaces before the colon.
            Dim strStoreDetails As New StringBuilder
            If strStoreAddress1 <> "" Then
                strStoreDetails.Append(strStoreAddress1)
                strStoreDetails.Append(ControlChars.CrLf)
            End If
            If strStoreAddress2 <> "" Then
                strStoreDetails.Append(strStoreAddress2)
                strStoreDetails.Append(ControlChars.CrLf)
            End If
            If strStoreAddress3 <> "" Then
                strStoreDetails.Append(strStoreAddress3)
                strStoreDetails.Append(ControlChars.CrLf)
            End If
            If strStoreTel <> "" Then
                strStoreDetails.Append(Trim("Phone" & " " & ":" & " " & strStoreTel) & ControlChars.CrLf)
                strStoreDetails.AppendLine()
            End If
            If strTINNo <> "" Then
                strStoreDetails.Append(Trim("TIN Number" & " " & ":" & " " & strTINNo))
                strStoreDetails.AppendLine()
            End If
            If strDLNo <> "" Then
                strStoreDetails.Append(Trim("DL Number " & " " & ":" & " " & strDLNo))
            End If
            ToPrint.lblStoreDetails.Text = strStoreDetails.ToString
            ' The attribute text is compared with numbers: 0 prints the brand name alone, and 1
            ' adds the "Transferout Copy  Cancelled" caption. Any other value leaves
            ' lblStoreBrandName as the report defines it.
            If node.Attributes("TransactionValidity").Value = 0 Then
                ToPrint.lblStoreBrandName.Text = ControlChars.CrLf + strStoreBrandName + ControlChars.CrLf
            ElseIf node.Attributes("TransactionValidity").Value = 1 Then
                ToPrint.lblStoreBrandName.Text = ControlChars.CrLf + strStoreBrandName + ControlChars.CrLf + " " + "Transferout Copy " + " " + "Cancelled" + ControlChars.CrLf
            End If

            ToPrint.lblTitle.Text = Type + ControlChars.CrLf

            ToPrint.lblGRNno.Text = strTranNo
            ' The date is printed exactly as the header XML gives it, with no formatting here.
            ToPrint.lblGRNDate.Text = node.Attributes("TransferOutDate").Value
            ' ReadXml infers tables and columns from the sorted XML. DataMember and the bindings
            ' refer to a table named ProductDetail with columns SNo, Brand, ProductName, ItemCost,
            ' BatchDescription, Quantity, MRP and Amount1.
            Dim dsProduct As New DataSet("ProductDetail")

            Dim xmlSR As New StringReader(sortedXDoc.ToString)
            dsProduct.ReadXml(xmlSR)
            Dim decAmount As Decimal
            Dim decTotal As Decimal
            ' Rows are late-bound, so the inferred string columns convert to Decimal when added.
            ' An empty Amount1 or MRP value throws an InvalidCastException, and an item XML from
            ' which no table is inferred fails at Tables(0).
            For Each dtRow As Object In dsProduct.Tables(0).Rows
                decTotal += dtRow("Amount1")
                decAmount += dtRow("MRP")
            Next
            ToPrint.DataSource = dsProduct
            ToPrint.DataMember = "ProductDetail"
            ToPrint.cellSNo.DataBindings.Add("Text", dsProduct, "ProductDetail.SNo")
            ToPrint.cellCompanyName.DataBindings.Add("Text", dsProduct, "ProductDetail.Brand")
            ToPrint.cellPName.DataBindings.Add("Text", dsProduct, "ProductDetail.ProductName")
            ToPrint.CellPrice.DataBindings.Add("Text", dsProduct, "ProductDetail.ItemCost")
            ToPrint.CellBarCode.DataBindings.Add("Text", dsProduct, "ProductDetail.BatchDescription")
            ToPrint.cellQty.DataBindings.Add("Text", dsProduct, "ProductDetail.Quantity")
            ToPrint.cellMRP.DataBindings.Add("Text", dsProduct, "ProductDetail.MRP")
            ToPrint.cellAmount.DataBindings.Add("Text", dsProduct, "ProductDetail.Amount1")
            ' NetQuantity is optional and leaves the cell untouched when absent. Remarks, by
            ' contrast, is read without a check.
            If node.Attributes("NetQuantity") IsNot Nothing Then
                ToPrint.cellTotalQty.Text = node.Attributes("NetQuantity").Value
            End If
            ' The total is the sum of Amount1 over all rows, formatted with the "Fixed" named
            ' format, so 1234.5 prints as "1234.50".
            ToPrint.lblTotalAmt.Text = Format(decTotal, "FIXED")
            ToPrint.lblRemarks.Text = node.Attributes("Remarks").Value
            ToPrint.lblStoreBrandNameFooter.Text = "For " + strStoreBrandName
            ' The report is returned as Object to match ITOPrint.CreatePrint, so callers must cast
            ' it to use it as a report.
            Return ToPrint
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
