Imports CfdDataLoaderSys.AppController

''' <summary>
''' The service through UploadService's own code, started and stopped the way its host calls it
''' (mono-service calls OnStart, and OnStop on SIGTERM).
''' </summary>
Public Class ServiceTests

    Private Class HostedService
        Inherits TELLERO.UploadService
        Public Sub HostStart()
            OnStart({})
        End Sub
        Public Sub HostStop()
            OnStop()
        End Sub
    End Class

    ''' <summary>Registered settings whose API window runs from Start to End.</summary>
    Private Sub RegisteredSettings(ByVal Start As String, ByVal [End] As String)
        Dim Settings As ApplicationSettings = StubSettings("trader@example.test", "TK4Q9ZP2LM")
        Settings.ServiceOperationStart = Start
        Settings.ServiceOperationEnd = [End]
        Settings.SaveApplicationSettings()
    End Sub

    ''' <summary>
    ''' Renames a file written under a temporary name, as a browser finishes a download. The rename
    ''' is mv's: Mono's File.Move links and unlinks, which a watcher sees as no rename.
    ''' </summary>
    Private Function RenameIntoDownloads(ByVal Written As String) As String
        Dim Target As String = Path.Combine(Path.GetDirectoryName(Written), Path.GetFileName(Written).Substring(4))
        Process.Start("mv", $"""{Written}"" ""{Target}""").WaitForExit()
        Return Target
    End Function

    Private Function WaitUntil(ByVal Condition As Func(Of Boolean)) As Boolean
        For Attempt As Integer = 1 To 150
            If Condition() Then Return True
            Threading.Thread.Sleep(200)
        Next
        Return False
    End Function

    Private Function WaitUntilGone(ByVal FullPath As String) As Boolean
        Return WaitUntil(Function() Not File.Exists(FullPath))
    End Function

    <Fact>
    Public Sub RenamedExportsAreUploadedAndTheApiAccountsSynced()
        RegisteredSettings("00:00:00", "23:59:59")
        Dim Pending As String = WriteTransactionExport("TransactionHistory-XYZ99-pending.csv", "S1")
        Dim ImportsBefore As Integer = ApiImports()
        Dim Service As New HostedService
        Service.HostStart()
        Try
            Assert.False(File.Exists(Pending))
            ' The first sync runs beside the start.
            Assert.True(WaitUntil(Function() ApiImports() = ImportsBefore + 1))

            Dim Transactions As String = RenameIntoDownloads(WriteTransactionExport("tmp_TransactionHistory-XYZ99-renamed.csv", "S2", "S3"))
            Dim Prepared As String = RenameIntoDownloads(WriteChartExport("tmp_TradingView_IG_US500_5.csv", 2))
            Dim Mapped As String = RenameIntoDownloads(WriteChartExport("tmp_IG_US500_5.csv", 3))
            Dim Unmapped As String = RenameIntoDownloads(WriteChartExport("tmp_IG_DAX_5.csv", 3))
            Assert.True(WaitUntilGone(Transactions))
            Assert.True(WaitUntilGone(Prepared))
            Assert.True(WaitUntilGone(Mapped))
            Threading.Thread.Sleep(1000)
            Assert.True(File.Exists(Unmapped))
            Dim Data = BackendData()
            Assert.Equal(3, Data("transactions").Count(Function(t) CStr(t("Account")) = "XYZ99" AndAlso CStr(t("Reference")).StartsWith("S")))
            Assert.NotEmpty(Data("chartdata"))
        Finally
            Service.HostStop()
        End Try
        Dim Log As String = File.ReadAllText(Service.MyAppPathObject.ServiceAppSessionLogFilename)
        Assert.Contains("No mapping for IG_DAX_5 found.", Log)
        Assert.Contains("SERVICE STOP", Log)
    End Sub

    ''' <summary>The watcher handlers run on their own threads and write to the one service log at once.</summary>
    <Fact>
    Public Sub LinesLoggedAtOnceByTheHandlersAreAllKept()
        Using Log As ApplicationTraceListener = NewLog()
            Threading.Tasks.Parallel.For(0, 2000, Sub(Line) Log.WriteLine($"at once {Line}", "FSW_Renamed"))
            Assert.Equal(2000, ReadLog(Log).Split(CChar(vbLf)).Count(Function(Entry) Entry.Contains("(FSW_Renamed) : at once ")))
        End Using
    End Sub

    <Fact>
    Public Sub OutsideItsWindowTheApiSyncOnlyLogs()
        RegisteredSettings("00:00:00", "00:00:00")
        Dim ImportsBefore As Integer = ApiImports()
        Dim Service As New HostedService
        Service.HostStart()
        Assert.True(WaitUntil(Function() ReadLog(Service.MyServiceLog).Contains("No Activity outside of operational timespann.")))
        Service.HostStop()
        Assert.Equal(ImportsBefore, ApiImports())
    End Sub

    ''' <summary>
    ''' A FirstRate export that appears under its name while it is still being written, in two parts.
    ''' Its name is a link (ln) to the file being written, so the writer already holds it when Created is raised.
    ''' </summary>
    <Fact>
    Public Sub FirstRateFileWrittenDirectlyIsUploadedOnceComplete()
        RegisteredSettings("00:00:00", "00:00:00")
        Dim Service As New HostedService
        Service.HostStart()
        Try
            Dim Written As String = Path.Combine(Service.MyAppPathObject.TransactionsDownloadPath, "tmp_FirstRate_ES_5.part")
            Dim Export As String = Path.Combine(Service.MyAppPathObject.TransactionsDownloadPath, "FirstRate_ES_5.csv")
            Using Writer As New StreamWriter(Written)
                Writer.WriteLine("time,open,high,low,close,Volume")
                Writer.WriteLine("1709629200,5100.0,5105.5,5098.25,5102.75,100")
                Writer.Flush()
                Process.Start("ln", $"""{Written}"" ""{Export}""").WaitForExit()
                Threading.Thread.Sleep(3000)
                Writer.WriteLine("1709629500,5102.75,5106.0,5101.5,5104.0,101")
            End Using
            File.Delete(Written)
            Assert.True(WaitUntilGone(Export))
        Finally
            Service.HostStop()
        End Try
        Assert.Equal(2, BackendData()("chartdata").Count(Function(c) CStr(c("Instrument")) = "FirstRate_ES_5"))
    End Sub

    ''' <summary>The update check at the start finds a newer version: the service stops and the updater runs.</summary>
    <Fact>
    Public Sub RequiredUpdateStopsTheServiceAndStartsTheUpdater()
        RegisteredSettings("00:00:00", "00:00:00")
        Dim Paths As New ApplicationPfade
        For Each Built As String In Directory.GetFiles(Path.Combine(RepositoryPath, "bin"))
            File.Copy(Built, Path.Combine(Paths.InstallationPath, Path.GetFileName(Built)), True)
        Next
        Dim LogsBefore As String() = Directory.GetFiles(Paths.UserAppLogPath)
        Dim Service As New HostedService
        AnnounceNewerVersion(Sub() Service.HostStart())
        Dim Log As String = File.ReadAllText(Service.MyAppPathObject.ServiceAppSessionLogFilename)
        Assert.Contains("Download and Install new Version starting now", Log)
        Assert.Contains("SERVICE STOP", Log)
        Assert.DoesNotContain("Registration Status", Log)
        Assert.True(WaitUntil(Function() Directory.GetFiles(Paths.UserAppLogPath).Except(LogsBefore).Any(Function(Updater) File.ReadAllText(Updater).Contains("UPDATE COMPLETE"))))
    End Sub

    <Fact>
    Public Sub UnregisteredServiceSetsUpNoWatchers()
        StubSettings()
        Dim Pending As String = WriteTransactionExport("TransactionHistory-XYZ99-waiting.csv", "W1")
        Dim Service As New HostedService
        Service.HostStart()
        Assert.False(Service.MyTransactions_FSW.EnableRaisingEvents)
        Assert.True(File.Exists(Pending))
        File.Delete(Pending)
        ' The service has asked its host to stop it; under Mono that has run OnStop already.
        Dim Log As String = File.ReadAllText(Service.MyAppPathObject.ServiceAppSessionLogFilename)
        Assert.Contains("Registration is not completed yet. Service Start not possible.", Log)
        Assert.Contains("SERVICE STOP", Log)
    End Sub

End Class
