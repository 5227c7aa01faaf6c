Imports CfdDataLoaderSys.AppController
Imports CfdDataLoaderSys.BusinessLogic
Imports CfdDataLoaderSys.BusinessLogic.BO

''' <summary>The database jobs, through the library as the programs call it, against stubs/sqlserver.py.</summary>
Public Class BackendJobTests

    ''' <summary>
    ''' Address and token of a user the backend knows. StubSettings with this pair makes the library
    ''' act as that user.
    ''' </summary>
    Private Const Trader As String = "trader@example.test"
    Private Const TraderToken As String = "TK4Q9ZP2LM"

    ''' <summary>
    ''' Returns the references the backend holds for one account, in the order it stores them.
    ''' </summary>
    Private Function TransactionsOf(ByVal Account As String) As List(Of String)
        Return (From t In BackendData()("transactions") Where CStr(t("Account")) = Account Select CStr(t("Reference"))).ToList
    End Function

    <Fact>
    Public Sub TransactionExportLandsInItsAccountOnceAndTheFileIsDeleted()
        Dim Settings As ApplicationSettings = StubSettings(Trader, TraderToken)
        ' Both runs upload the same three references. Because the test later expects each of them
        ' once, the second upload adds no duplicate rows.
        For Each Run As Integer In {1, 2}
            ' The account ABC12 comes from the file name, between "TransactionHistory-" and the
            ' next hyphen.
            Dim Export As String = WriteTransactionExport($"TransactionHistory-ABC12-run{Run}.csv", "REF-A1", "REF-A2", "REF-A3")
            Using Upload As New ImportAndUploadData(Export, NewLog(), Settings)
                Upload.DoImportTransactionsCsvFile()
                Assert.False(Upload.HasError)
            End Using
            ' A successful upload deletes its export file.
            Assert.False(File.Exists(Export))
        Next
        ' Only the REF-A references are compared, because ABC12 also receives rows from other
        ' tests, such as the API sync. The comparison is of arrays, so order counts too.
        Assert.Equal({"REF-A1", "REF-A2", "REF-A3"}, TransactionsOf("ABC12").Where(Function(r) r.StartsWith("REF-A")).ToArray)
        ' After the upload, the account's IsUploadLocked is 0 again.
        Assert.Equal(0, CInt(CType(BackendData()("accounts"), Newtonsoft.Json.Linq.JArray).Single(Function(a) CStr(a("Account")) = "ABC12")("IsUploadLocked")))
    End Sub

    <Fact>
    Public Sub LockedAccountRefusesTheUploadAndKeepsTheFile()
        ' The second user owns LCK01, an account the backend holds with its upload lock engaged.
        Dim Settings As ApplicationSettings = StubSettings("second@example.test", "SE7H2KQ9WX")
        Dim Export As String = WriteTransactionExport("TransactionHistory-LCK01-locked.csv", "REF-L1")
        Dim Log As ApplicationTraceListener = NewLog()
        Using Upload As New ImportAndUploadData(Export, Log, Settings)
            Upload.DoImportTransactionsCsvFile()
            Assert.True(Upload.HasError)
        End Using
        ' When the upload is refused, the file is kept so it can be uploaded later, and no row
        ' reaches the account.
        Assert.True(File.Exists(Export))
        Assert.Empty(TransactionsOf("LCK01"))
        Assert.Contains("UploadLock engaged", ReadLog(Log))
    End Sub

    <Fact>
    Public Sub WrongDatabaseLoginIsReportedAndNothingIsUploaded()
        Dim Settings As ApplicationSettings = StubSettings(Trader, TraderToken)
        ' The settings keep the database password encrypted with Key, so the wrong password is put
        ' in encrypted the same way.
        Settings.DbUserPwd = New EncryptionServices(Key).EncryptData("wrong")
        Using Connection As New ConnectionController(NewLog(), Settings)
            Connection.ConnectToSqlServer()
            Assert.False(Connection.isConnected)
            Assert.Contains("Login failed", Connection.ErrorMessage)
        End Using
        ' The upload uses the same bad login, fails and keeps its file.
        Dim Export As String = WriteTransactionExport("TransactionHistory-ABC12-nodb.csv", "REF-N1")
        Using Upload As New ImportAndUploadData(Export, NewLog(), Settings)
            Upload.DoImportTransactionsCsvFile()
            Assert.True(Upload.HasError)
        End Using
        Assert.True(File.Exists(Export))
    End Sub

    <Fact>
    Public Sub ChartExportsAreUploadedPerInstrumentAndCandle()
        Dim Settings As ApplicationSettings = StubSettings(Trader, TraderToken)
        For Each FileName As String In {"TradingView_DAX_5.csv", "IG_US500_5.csv", "TradingView_DAX_5.csv"}
            Dim Export As String = WriteChartExport(FileName, 4)
            Using Upload As New ImportAndUploadData(Export, NewLog(), Settings)
                Upload.DoImportChartDataCsvFile()
                Assert.False(Upload.HasError)
            End Using
            Assert.False(File.Exists(Export))
        Next
        Dim Chart = BackendData()("chartdata")
        Assert.Equal(4, Chart.Count(Function(c) CStr(c("Instrument")) = "DAX_5"))
        Assert.Equal(4, Chart.Count(Function(c) CStr(c("Instrument")) = "IG_US500_5"))
        ' Rows pass through stage_chartdata on their way to chartdata, and the staging table is
        ' empty once the uploads finish.
        Assert.Empty(BackendData()("stage_chartdata"))
    End Sub

    <Fact>
    Public Sub MappingIsCreatedReadAndChecked()
        Dim Settings As ApplicationSettings = StubSettings(Trader, TraderToken)
        Dim Direct As String = WriteChartExport("FirstRate_NQ_1.csv", 1)
        Using Mapping As New ImportAndUploadData(Direct, NewLog(), Settings)
            ' The instrument has no mapping yet, so GetTradingViewMapping leaves ID 0. After
            ' InsertOrUpdateTradingViewMapping, a new instance reads a non-zero ID, which shows
            ' the call inserted a row.
            Assert.False(Mapping.CheckExistMapping())
            Mapping.GetTradingViewMapping()
            Assert.Equal(0, Mapping.TradingViewMappingBo.TradingViewMappingID)
            Mapping.TradingViewMappingBo.TradingViewInstrumentName = "NASDAQ 100"
            Mapping.TradingViewMappingBo.TradingViewStockExchange = "NASDAQ"
            Mapping.TradingViewMappingBo.TradingViewIndexName = "NQ"
            Mapping.TradingViewMappingBo.TradingViewRegularTimeStart = "15:30:00"
            Mapping.TradingViewMappingBo.TradingViewRegularTimeEnd = "22:00:00"
            Mapping.InsertOrUpdateTradingViewMapping()
        End Using
        Using Mapping As New ImportAndUploadData(Direct, NewLog(), Settings)
            Assert.True(Mapping.CheckExistMapping())
            Mapping.GetTradingViewMapping()
            Assert.NotEqual(0, Mapping.TradingViewMappingBo.TradingViewMappingID)
            ' The values are trimmed before comparing, so any padding of stored text does not
            ' affect the result.
            Assert.Equal("NASDAQ 100", Mapping.TradingViewMappingBo.TradingViewInstrumentName.Trim)
            Assert.Equal("22:00:00", Mapping.TradingViewMappingBo.TradingViewRegularTimeEnd.Trim)
        End Using
    End Sub

    <Fact>
    Public Sub AccountCallsOfEditConfig()
        ' These settings name no user, so every account call passes address and token itself.
        Dim Settings As ApplicationSettings = StubSettings()
        ' Each call opens its own connection, so every read returns what the backend stores at
        ' that moment.
        Dim Accounts = Function()
                           Using Connection As New ConnectionController(NewLog(), Settings)
                               Connection.ConnectToSqlServer()
                               Connection.GetAccountData("second@example.test", "SE7H2KQ9WX")
                               Assert.False(Connection.HasError)
                               Return (From r As DataRow In Connection.AccountDataTable.Rows Select New AccountData(r)).ToList
                           End Using
                       End Function
        Using Connection As New ConnectionController(NewLog(), Settings)
            Connection.ConnectToSqlServer()
            Connection.AddAccount("second@example.test", "SE7H2KQ9WX", "NEW01", "New account", 1)
            Assert.False(Connection.HasError)
        End Using
        ' The new account is read back as the last of the user's accounts, with type DEMO.
        Dim Added As AccountData = Accounts().Last
        Assert.Equal("NEW01", Added.AccountName)
        Assert.Equal("DEMO", Added.AccountType)
        Using Connection As New ConnectionController(NewLog(), Settings)
            Connection.ConnectToSqlServer()
            Connection.UpdateAccountName(Added.AccountID, "Renamed")
            Connection.UpdateAccountApiData(Added.AccountID, "key-1", "user-1", "pwd-1")
            Connection.UpdateAccountApiServiceActive(Added.AccountID, 1)
            Connection.ReorderAccount("second@example.test", "SE7H2KQ9WX", Added.AccountID, 1)
            Assert.False(Connection.HasError)
        End Using
        Dim Changed As List(Of AccountData) = Accounts()
        Assert.Equal({"NEW01", "LCK01"}, Changed.Select(Function(a) a.AccountName).ToArray)
        ' UpdateAccountName sets AccountDescription; AccountName stays NEW01.
        Assert.Equal("Renamed", Changed(0).AccountDescription)
        Assert.Equal("user-1", Changed(0).ApiUser)
        Assert.Equal(1, Changed(0).ApiServiceActive)
        Using Connection As New ConnectionController(NewLog(), Settings)
            Connection.ConnectToSqlServer()
            Connection.DeleteAccount("second@example.test", "SE7H2KQ9WX", Added.AccountID)
            Assert.False(Connection.HasError)
        End Using
        ' After the delete, only the account the user had before is left.
        Assert.Equal({"LCK01"}, Accounts().Select(Function(a) a.AccountName).ToArray)
    End Sub

    <Fact>
    Public Sub TokenOfAKnownAddressAndErrorForAnUnknownOne()
        Dim Settings As ApplicationSettings = StubSettings()
        Using Connection As New ConnectionController(NewLog(), Settings)
            Connection.ConnectToSqlServer()
            Assert.Equal(TraderToken, Connection.GetAuthenticationToken(Trader))
        End Using
        Using Connection As New ConnectionController(NewLog(), Settings)
            Connection.ConnectToSqlServer()
            ' An unknown address returns an empty token and sets ErrorMessage, instead of
            ' throwing.
            Assert.Equal("", Connection.GetAuthenticationToken("nobody@example.test"))
            Assert.Contains("Unknown UserEmailAddress", Connection.ErrorMessage)
        End Using
        Using Connection As New ConnectionController(NewLog(), Settings)
            Connection.ConnectToSqlServer()
            ' A wrong token for a known address makes GetAccountData set HasError.
            Connection.GetAccountData(Trader, "WRONGTOKEN")
            Assert.True(Connection.HasError)
        End Using
    End Sub

End Class
