Imports DevExpress.XtraReports.UI

Namespace Global.Fennoren.TO.Print.ElteroWatch

    ''' <summary>
    ''' The transfer-out copy layout: the supplier labels show the receiving store, the store labels
    ''' the sending store, and the table rows are bound to the ProductDetail lines.
    ''' </summary>
    Public Class TOPrint4ElteroWatch
        Inherits XtraReport

        Public lblSupTIN, lblSupplierName, lblSupAddress, lblStoreDetails, lblStoreBrandName, lblTitle,
            lblGRNno, lblGRNDate, lblTotalAmt, lblRemarks, lblStoreBrandNameFooter As New XRLabel
        Public cellSNo, cellCompanyName, cellPName, CellPrice, CellBarCode, cellQty, cellMRP,
            cellAmount, cellTotalQty As New XRTableCell
    End Class

End Namespace
