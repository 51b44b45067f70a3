Namespace Global.Fennoren.Shopaid.Interfaces

    ''' <summary>
    ''' A transfer print plug-in as the store program loads it: the program sets the selection and
    ''' the title, then calls CreatePrint and shows the report it returns.
    ''' </summary>
    Public Interface ITOPrint
        Property FilePath() As String
        Property ImagePath() As String
        Property Mode() As String
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property ToStoreCode() As Integer
        Property Type() As String
        Function CreatePrint() As Object
    End Interface

End Namespace
