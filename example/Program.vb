Imports DevExpress.XtraReports.UI
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.TO.Transaction

' The host's part: loads the plug-in as the store program does and writes what the report holds.
' Arguments: sending store, receiving store, date, series, number, title.
Module Program

    Sub Main(Args As String())
        Try
            ' Each selection property is set before CreatePrint is called.
            Dim Plugin As ITOPrint = New ValvaLia()
            Plugin.StoreCode = CInt(Args(0))
            Plugin.ToStoreCode = CInt(Args(1))
            Plugin.TransactionDate = CDate(Args(2))
            Plugin.TransactionSeries = Args(3)
            Plugin.TransactionNumber = CInt(Args(4))
            Plugin.Type = Args(5)
            Dim Report As XtraReport = Plugin.CreatePrint()
            ' Every public field of the report's runtime type is cast to XRControl, keeping its
            ' field name.
            Dim Controls = (From Field In Report.GetType().GetFields() Select Name = Field.Name, Control = CType(Field.GetValue(Report), XRControl)).ToList()
            For Each Label In Controls.Where(Function(c) TypeOf c.Control Is XRLabel)
                Console.WriteLine(Label.Name & ": " & Label.Control.Text)
            Next
            ' Rows come from the table that DataMember names in the DataSet held as DataSource, so
            ' three lines give rows 0 to 2.
            For Row As Integer = 0 To CType(Report.DataSource, Data.DataSet).Tables(Report.DataMember).Rows.Count - 1
                Dim Index As Integer = Row
                ' Prints one line per row, with each bound control as name=value from its first
                ' binding.
                Console.WriteLine(String.Join(" | ", From Cell In Controls Where Cell.Control.DataBindings.Count > 0
                                                     Select Cell.Name & "=" & CStr(Cell.Control.DataBindings(0).GetValue(Index))))
            Next
        Catch ex As Exception
            ' A missing or unconvertible argument also ends here, printing only the message.
            Console.WriteLine(ex.Message)
        End Try
    End Sub

End Module
