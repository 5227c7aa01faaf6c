Imports CfdDataLoaderSys.AppController
Imports CfdDataLoaderSys.BusinessLogic
Imports CfdDataLoaderSys.BusinessLogic.BO

''' <summary>The broker API and update jobs, through the library as the programs call it, against stubs/httpserver.py and stubs/ftpserver.py.</summary>
Public Class BrokerAndUpdateTests

    ''' <summary>
    ''' GetAccounts loads the user's broker accounts. Single throws unless exactly one of them is
    ''' ABC12.
    ''' </summary>
    Private Function DemoAccount(ByVal Api As ApiController) As AccountData
        Api.GetAccounts()
        Return Api.Accounts.Single(Function(a) a.AccountName = "ABC12")
    End Function

    ''' <summary>The sync under a culture whose long time pattern is H.mm.ss; the broker's client holds a second account.</summary>
    <Fact>
    Public Sub ServiceSyncPutsEveryDownloadedTransactionIntoTheAccount()
        Dim Settings As ApplicationSettings = StubSettings("trader@example.test", "TK4Q9ZP2LM")
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The thread's culture is saved first and restored in Finally, so later code on this
        ' thread keeps its own culture even if an assertion fails.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fi-FI")
        Try
            Using Api As New ApiController(NewLog(), Settings)
                Dim Account As AccountData = DemoAccount(Api)
                ' As the seed has it, whichever sync ran before: the download starts at the last one.
                Account.ApiLastSynchronized = New Date(2000, 1, 1)
                Dim LastSynchronized As Date = Account.ApiLastSynchronized
                Api.DoLogin(Account)
                Assert.False(Api.HasError, Api.ErrorMessage)
                Api.DownloadTransactions(Account)
                Assert.False(Api.HasError, Api.ErrorMessage)
                ' The broker returns the 60 transactions on 2 pages, and all of them are
                ' collected.
                Assert.Equal(2, Api.TotalPages)
                Assert.Equal(60, Api.IG_Transactions.Count)
                ' The import takes the ApiController itself and works from its downloaded
                ' IG_Transactions.
                Using Import As New ImportAndUploadData(Api, NewLog(), Settings)
                    Import.DoImportApiData()
                    Assert.False(Import.HasError)
                End Using
                Api.DoLogout()
                ' A fresh GetAccounts after the import and logout returns a later
                ' ApiLastSynchronized, so the stored sync time moved forward.
                Assert.True(DemoAccount(Api).ApiLastSynchronized > LastSynchronized)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
        Dim Imported = From t In BackendData()("transactions") Where CStr(t("Account")) = "ABC12" AndAlso CStr(t("Reference")).StartsWith("ABC12-")
        Assert.Equal(60, Imported.Count)
    End Sub

    ''' <summary>The wrong password holds a quote and a backslash, which reach the broker as part of it.</summary>
    <Fact>
    Public Sub WrongApiPasswordEndsInAnErrorOfTheBroker()
        Dim Settings As ApplicationSettings = StubSettings("trader@example.test", "TK4Q9ZP2LM")
        Using Api As New ApiController(NewLog(), Settings)
            Dim Account As AccountData = DemoAccount(Api)
            Account.ApiPassword = New EncryptionServices(Key).EncryptData("not-the-""pass\word")
            Api.DoLogin(Account)
            Assert.True(Api.HasError)
            Assert.Contains("401", Api.ErrorMessage)
            ' After the failed login, the download also ends in an error and collects no
            ' transactions.
            Api.DownloadTransactions(Account)
            Assert.True(Api.HasError)
            Assert.Empty(Api.IG_Transactions)
        End Using
    End Sub

    <Fact>
    Public Sub PriceDownloadPagesThroughEveryCandle()
        Dim Settings As ApplicationSettings = StubSettings("trader@example.test", "TK4Q9ZP2LM")
        Using Api As New ApiController(NewLog(), Settings)
            Api.DoLogin(DemoAccount(Api))
            Api.DownloadFromDate = "2024-03-28T00:00:00"
            Api.DownloadUptoDate = "2024-03-28T23:55:00"
            Api.DownloadTimeFrame = "5"
            Api.DownloadEpic = "IX.D.SMI.IFD.IP"
            ' Pages are fetched until DownloadedPage reaches TotalPages. Five-minute candles from
            ' 00:00 to 23:55 make 24 × 12 = 288 prices, which arrive on 2 pages.
            Dim Page As Integer = 1
            Api.GetSmiCashPrices(Page)
            Do While Api.DownloadedPage < Api.TotalPages
                Page += 1
                Api.GetSmiCashPrices(Page)
            Loop
            Assert.Equal(2, Page)
            Assert.Equal(288, Api.DownloadedPricesCount)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCheckAndDownloadOfANewerVersion()
        Dim Paths As New ApplicationPfade
        Dim Update As New SoftwareUpdateController(Paths, NewLog())
        Update.CheckUpdateReqired()
        Assert.False(Update.IsUpdateRequired)
        Assert.Equal("2.0.9.3", Update.AvailableVersion)

        ' Update is replaced inside the callback, so the assertions below read the check made
        ' while AnnounceNewerVersion offers 2.1.0.0.
        AnnounceNewerVersion(Sub()
                                 Update = New SoftwareUpdateController(Paths, NewLog())
                                 Update.CheckUpdateReqired()
                             End Sub)
        Assert.True(Update.IsUpdateRequired)
        Assert.Equal("2.1.0.0", Update.AvailableVersion)
        Assert.Contains("CfdDataLoaderSys.dll", Update.FilesToDownload)
        ' The listed files are deleted from the installation folder, so DownloadFiles has to fetch
        ' each one. Their sizes are then compared with the repository's bin copies.
        For Each Installed As String In Update.FilesToDownload
            File.Delete(Path.Combine(Paths.InstallationPath, Installed))
        Next
        Update.DownloadFiles()
        For Each Installed As String In Update.FilesToDownload
            Assert.Equal(New FileInfo(Path.Combine(RepositoryPath, "bin", Installed)).Length, New FileInfo(Path.Combine(Paths.InstallationPath, Installed)).Length)
        Next
    End Sub

End Class
