Imports Fennoren.Shopaid.Data4Sql

Namespace Global.Fennoren.Web.Help

    ''' <summary>Number formats from the stores' precisions.</summary>
    Public Module Help

        ''' <summary>The Format function's pattern for the decimal places: 2 gives "0.00", 0 gives "0".</summary>
        Public Function GetPrecision4FormatFnc(Precision As Integer) As String
            If Precision <= 0 Then Return "0"
            Return "0." & New String("0"c, Precision)
        End Function

        ''' <summary>
        ''' The report's format string for the store's quantities: a quantity precision of 3 gives
        ''' "{0:0.000}". Only the store keeps a precision here; the flags and codes for other
        ''' precisions are taken as the callers pass them.
        ''' </summary>
        Public Function GetPrecision4XtraReportQty(Con As Common.DbConnection, IsFreeQty As Boolean, StoreCode As Integer, ByProduct As Boolean, ProductCode As Object, ByBatch As Boolean, BatchCode As Object) As String
            Dim QtyPrecision As Integer = CInt(CreateCommand(Con, "SELECT QtyPrecision FROM Store WHERE StoreCode = @StoreCode",
                New Hashtable From {{"StoreCode", StoreCode}}).ExecuteScalar())
            Return "{0:" & GetPrecision4FormatFnc(QtyPrecision) & "}"
        End Function

    End Module

End Namespace
