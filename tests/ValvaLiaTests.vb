Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.TO.Print.ElteroWatch
Imports Fennoren.TO.Transaction
Imports Xunit

' Runs against the database that setup-db.sh loads with example/Data.sql.
Public Class ValvaLiaTests

    ''' <summary>
    ''' Builds the report through the plug-in interface as the host would, with receiving store 2,
    ''' series TO and type Transfer Out fixed, so only the sending store, date and number vary.
    ''' </summary>
    Private Shared Function Print(StoreCode As Integer, Day As Date, Number As Integer) As TOPrint4ElteroWatch
        Dim Plugin As ITOPrint = New ValvaLia()
        Plugin.StoreCode = StoreCode
        Plugin.ToStoreCode = 2
        Plugin.TransactionDate = Day
        Plugin.TransactionSeries = "TO"
        Plugin.TransactionNumber = Number
        Plugin.Type = "Transfer Out"
        ' The Object from CreatePrint is converted to TOPrint4ElteroWatch on return, so a report
        ' of another class would throw here.
        Return Plugin.CreatePrint()
    End Function

    <Fact>
    Public Sub PrintsLinesByProductNameWithBothStoresAndTotal()
        Dim Report As TOPrint4ElteroWatch = Print(1, #12/1/2026#, 42)
        ' Reads the product names of rows 0 to 2 through cellPName's first binding, and the
        ' expected order is alphabetical.
        Dim Names = Enumerable.Range(0, 3).Select(Function(Row) CStr(Report.cellPName.DataBindings(0).GetValue(Row)))
        Assert.Equal({"Alarm Clock", "Sports Watch", "Wall Clock"}, Names)
        Assert.Equal("360.00", CStr(Report.cellAmount.DataBindings(0).GetValue(0)))
        Assert.Equal("2260.00", Report.lblTotalAmt.Text)
        Assert.Equal("Fennoren Harbour", Report.lblSupplierName.Text)
        ' The supplier labels carry the receiving store's address lines joined by CR LF, and
        ' StartsWith leaves any later lines unchecked.
        Assert.StartsWith("4 Quay Street" & vbCrLf & "Fort" & vbCrLf & "Phone : 0484 330022", Report.lblSupAddress.Text)
        Assert.StartsWith("12 Market Road" & vbCrLf & "Kochi", Report.lblStoreDetails.Text)
        Assert.Equal(vbCrLf & "Fennoren Central" & vbCrLf, Report.lblStoreBrandName.Text)
        Assert.Equal("For Fennoren Central", Report.lblStoreBrandNameFooter.Text)
        Assert.Equal({"TO 42", "01/12/2026", "Urgent restock", "6"}, {Report.lblGRNno.Text, Report.lblGRNDate.Text, Report.lblRemarks.Text, Report.cellTotalQty.Text})
    End Sub

    <Fact>
    Public Sub MarksCancelledCopy()
        Assert.Contains("Transferout Copy  Cancelled", Print(1, #12/2/2026#, 43).lblStoreBrandName.Text)
    End Sub

    <Fact>
    Public Sub WrongStoreCodeThrowsNamingTheProcedure()
        ' Store 9 makes the plug-in throw an ApplicationException whose message ends with the
        ' failing stored procedure's name.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() Print(9, #12/1/2026#, 42))
        Assert.EndsWith("-ssp_GetStoreDetails4PrintOut", ex.Message)
    End Sub

End Class
