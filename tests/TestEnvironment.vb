Imports CfdDataLoaderSys.AppController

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

End Module
