Imports Fennoren.Shopaid.Data4Sql

Namespace Global.Fennoren.Web.Util4TOPrint

    ''' <summary>
    ''' The transfer-out copy as XML for the print plug-ins. The criteria keys FromStore, ToSeries,
    ''' ToNumber, ToStore and ToDate select the transfer.
    ''' </summary>
    Public Module ToPrintHelper

        Private Const TransferOutCriteria As String = " WHERE t.FromStore = @FromStore AND t.ToSeries = @ToSeries" &
            " AND t.ToNumber = @ToNumber AND t.ToStore = @ToStore AND t.ToDate = CAST(@ToDate AS date)"

        Private Function GetRows(Con As Common.DbConnection, Sql As String, Criteria As Hashtable) As DataTable
            Dim Rows As New DataTable
            Using Reader As Common.DbDataReader = CreateCommand(Con, Sql, Criteria).ExecuteReader()
                Rows.Load(Reader)
            End Using
            Return Rows
        End Function

        ''' <summary>
        ''' &lt;TransferOutCopy&gt; with a TransferOut element for the selected transfer (none when no
        ''' transfer matches), its NetQuantity in the quantity format.
        ''' </summary>
        Public Function GetTransferOutCopyHeader4Print(Con As Common.DbConnection, Criteria As Hashtable, UnitFormat As String, QtyFormat As String) As String
            Dim Rows As DataTable = GetRows(Con, "SELECT t.ToDate, t.TransactionValidity, t.Remarks, (SELECT sum(d.Quantity) FROM TransferOutDetail d" &
                " WHERE d.FromStore = t.FromStore AND d.ToSeries = t.ToSeries AND d.ToNumber = t.ToNumber) AS NetQuantity FROM TransferOut t" & TransferOutCriteria, Criteria)
            Return (<TransferOutCopy>
                        <%= From Row As DataRow In Rows.Rows Select
                            <TransferOut TransactionValidity=<%= Row("TransactionValidity") %>
                                TransferOutDate=<%= String.Format("{0:dd/MM/yyyy}", Row("ToDate")) %>
                                NetQuantity=<%= String.Format(QtyFormat, Row("NetQuantity")) %>
                                Remarks=<%= Row("Remarks") %>/> %>
                    </TransferOutCopy>).ToString()
        End Function

        ''' <summary>
        ''' &lt;ProductDetails&gt; with a ProductDetail element for each line of the selected transfer, in
        ''' line order and numbered from 1; amounts in the unit format and quantities in the quantity format.
        ''' </summary>
        Public Function GetTransferOutCopyDetail4Print(Con As Common.DbConnection, Criteria As Hashtable, PrintType As Integer, UnitFormat As String, QtyFormat As String) As String
            Dim Rows As DataTable = GetRows(Con, "SELECT row_number() OVER (ORDER BY d.LineNo) AS SNo, d.*, d.Quantity * d.ItemCost AS Amount1" &
                " FROM TransferOut t JOIN TransferOutDetail d USING (FromStore, ToSeries, ToNumber)" & TransferOutCriteria & " ORDER BY d.LineNo", Criteria)
            Return (<ProductDetails>
                        <%= From Row As DataRow In Rows.Rows Select
                            <ProductDetail SNo=<%= Row("SNo") %> Brand=<%= Row("Brand") %> ProductName=<%= Row("ProductName") %>
                                ItemCost=<%= Format(Row("ItemCost"), UnitFormat) %> BatchDescription=<%= Row("BatchDescription") %>
                                Quantity=<%= String.Format(QtyFormat, Row("Quantity")) %> MRP=<%= Format(Row("MRP"), UnitFormat) %>
                                Amount1=<%= Format(Row("Amount1"), UnitFormat) %>/> %>
                    </ProductDetails>).ToString()
        End Function

    End Module

End Namespace
