Imports CfdDataLoaderSys.AppController
Imports Newtonsoft.Json.Linq

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The programs' own folders of the test user (the test run points HOME at a scratch folder),
''' a log for each test, and the settings file pointed at the backend stand-in.
''' </summary>
Public Module TestEnvironment

    Public Const Key As String = "ENCRYPTION_KEY_PLACEHOLDER"

    Public Function NewLog() As ApplicationTraceListener
        Return New ApplicationTraceListener(New ApplicationPfade().UserAppSessionLogFilename, "TestLog")
    End Function

    Public Function ReadLog(ByVal Log As ApplicationTraceListener) As String
        Using Reader As New StreamReader(New FileStream(Log.LogFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return Reader.ReadToEnd
        End Using
    End Function

    ''' <summary>Starts from no settings file, as on a first start.</summary>
    Public Sub DeleteSettingsFile()
        File.Delete(New ApplicationPfade().UserAppSettingsFilename)
    End Sub

    Public ReadOnly Property RepositoryPath As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."))

    ''' <summary>
    ''' Puts the shipped stand-in settings file in place, as the README does, and registers the
    ''' given user of the backend's seed (none: unregistered).
    ''' </summary>
    Public Function StubSettings(Optional ByVal Email As String = Nothing, Optional ByVal Token As String = Nothing) As ApplicationSettings
        Dim Paths As New ApplicationPfade
        File.Copy(Path.Combine(RepositoryPath, "stubs", "ApplicationSettings.xml"), Paths.UserAppSettingsFilename, True)
        Dim Settings As New ApplicationSettings(NewLog(), Paths)
        If Email IsNot Nothing Then
            Dim Es As New EncryptionServices(Key)
            Settings.UserEmailAddress = Es.EncryptData(Email)
            Settings.AuthenticationToken = Es.EncryptData(Token)
            Settings.RegistrationStatus = Es.EncryptData("Registered")
            Settings.SaveApplicationSettings()
        End If
        Return Settings
    End Function

    ''' <summary>Runs Work while the update stand-in announces a newer version.</summary>
    Public Sub AnnounceNewerVersion(ByVal Work As Action)
        Dim Current As String = Environment.GetEnvironmentVariable("CFD_UPDATE_MANIFEST_URL")
        Environment.SetEnvironmentVariable("CFD_UPDATE_MANIFEST_URL", Current.Replace("/DeploymentManifest.xml", "/next/DeploymentManifest.xml"))
        Try
            Work()
        Finally
            Environment.SetEnvironmentVariable("CFD_UPDATE_MANIFEST_URL", Current)
        End Try
    End Sub

    ''' <summary>What the backend stand-in holds now (its data file).</summary>
    Public Function BackendData() As JObject
        Return JObject.Parse(File.ReadAllText(Environment.GetEnvironmentVariable("CFD_SQL_DATA")))
    End Function

    ''' <summary>How many API syncs (the service's, or its simulation) have imported into the backend.</summary>
    Public Function ApiImports() As Integer
        Return BackendData()("uploads").Count(Function(u) CStr(u("FileName")) = "SERVICE/IG-API")
    End Function

    ''' <summary>A broker transaction export with one line for each reference, in the downloads folder.</summary>
    Public Function WriteTransactionExport(ByVal FileName As String, ParamArray References() As String) As String
        Dim FullPath As String = Path.Combine(New ApplicationPfade().TransactionsDownloadPath, FileName)
        Dim Lines As New List(Of String) From {"Date,Summary,MarketName,Period,ProfitAndLoss,Transaction type,Reference,Open level,Close level,Size,Currency,PL Amount,Cash transaction,DateUtc,OpenDateUtc,CurrencyIsoCode"}
        For Each Reference As String In References
            Lines.Add($"05/03/24,Trade,US 500,-,""CHF12.50"",DEAL,{Reference},5100.2,5101.4,1,CHF,12.50,false,2024-03-05T10:00:00,2024-03-05T09:00:00,CHF")
        Next
        File.WriteAllLines(FullPath, Lines)
        Return FullPath
    End Function

    ''' <summary>A chart export, one candle a line, in the downloads folder.</summary>
    Public Function WriteChartExport(ByVal FileName As String, ByVal Candles As Integer) As String
        Dim FullPath As String = Path.Combine(New ApplicationPfade().TransactionsDownloadPath, FileName)
        Dim Lines As New List(Of String) From {"time,open,high,low,close,Volume"}
        For Candle As Integer = 0 To Candles - 1
            Lines.Add($"{1709629200 + Candle * 300},5100.{Candle},5105.5,5098.25,5102.75,{100 + Candle}")
        Next
        File.WriteAllLines(FullPath, Lines)
        Return FullPath
    End Function

End Module
