Imports Npgsql

Namespace Global.Fennoren.Shopaid.Data4Sql

    Public Enum MasterOptions
        TransferOutCopyPrint
    End Enum

    ' Each name is a column of the MasterOption table.
    Public Enum Fields
        Shortname
    End Enum

    ''' <summary>Data access to the store database (PostgreSQL).</summary>
    Public Module Data4Sql

        ''' <summary>
        ''' A new, closed connection to the database that FENNOREN_DB names, by default the server on
        ''' this machine.
        ''' </summary>
        Public Function GetConnection() As Common.DbConnection
            Dim ConnectionString As String = Environment.GetEnvironmentVariable("FENNOREN_DB")
            If ConnectionString = "" Then ConnectionString = "Host=/var/run/postgresql;Database=fennoren"
            Return New NpgsqlConnection(ConnectionString)
        End Function

        ''' <summary>A command on the open connection, with each key of Criteria as a parameter.</summary>
        Friend Function CreateCommand(Con As Common.DbConnection, Sql As String, Criteria As Hashtable) As Common.DbCommand
            Dim Cmd As Common.DbCommand = Con.CreateCommand()
            Cmd.CommandText = Sql
            For Each Key As String In Criteria.Keys
                Dim Param As Common.DbParameter = Cmd.CreateParameter()
                Param.ParameterName = Key
                Param.Value = Criteria(Key)
                Cmd.Parameters.Add(Param)
            Next
            Return Cmd
        End Function

        ''' <summary>
        ''' Runs the named stored function for the store on a connection of its own and returns its
        ''' text, or the error's text when it fails.
        ''' </summary>
        Public Function GetResult4StoredProcedure(ProcedureName As String, StoreCode As Integer) As String
            Try
                Using Con As Common.DbConnection = GetConnection()
                    Con.Open()
                    Return CStr(CreateCommand(Con, "SELECT " & ProcedureName & "(@StoreCode)", New Hashtable From {{"StoreCode", StoreCode}}).ExecuteScalar())
                End Using
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>The store's value of the option in the given column, or Nothing when it is not set.</summary>
        Public Function GetOptionValue(Opt As MasterOptions, Field As Fields, StoreCode As Integer, Con As Common.DbConnection, Tran As Common.DbTransaction) As Object
            Dim Cmd As Common.DbCommand = CreateCommand(Con, "SELECT " & Field.ToString() & " FROM MasterOption WHERE OptionCode = @OptionCode AND StoreCode = @StoreCode",
                New Hashtable From {{"OptionCode", CInt(Opt)}, {"StoreCode", StoreCode}})
            Cmd.Transaction = Tran
            Return Cmd.ExecuteScalar()
        End Function

    End Module

    ''' <summary>The store that a criteria such as "StoreCode=5" selects.</summary>
    Public Class Store
        ' Decimal places of the store's amounts; 0 when no store matches.
        Public ReadOnly Property Precision As Integer

        Public Sub New(Criteria As String, Con As Common.DbConnection)
            Dim Part() As String = Criteria.Split("="c)
            Precision = CInt(CreateCommand(Con, "SELECT Precision FROM Store WHERE " & Part(0) & " = @Value",
                New Hashtable From {{"Value", CInt(Part(1))}}).ExecuteScalar())
        End Sub
    End Class

    Public Class Setup
        Public Shared Function GetClientName(Con As Common.DbConnection) As String
            Return CStr(CreateCommand(Con, "SELECT ClientName FROM Setup", New Hashtable).ExecuteScalar())
        End Function
    End Class

End Namespace
