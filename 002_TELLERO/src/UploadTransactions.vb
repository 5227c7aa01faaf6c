' Runs a file upload when the form loads and uses the window to report the result. On load it sets
' the title, noting when an update is required. It then checks the startup file name and, if the
' name is valid, imports and uploads that CSV file with ImportAndUploadData. The outcome is kept
' in _HasError, which the Shown handler reads afterwards. On success it plays a sound and the form
' closes itself; on failure the application log is shown in the text box.
Imports System.IO
Imports CfdDataLoaderSys.AppController
Imports CfdDataLoaderSys.BusinessLogic
Imports TELLERO.Startup

Public Class UploadTransactions
    ''' <summary>
    ''' Set by UploadTransactionsData during Load and read by the Shown handler; True keeps the
    ''' window open with the log visible.
    ''' </summary>
    Private _HasError As Boolean = False

    Private Sub UploadTransactions_Load(sender As Object, e As EventArgs) Handles Me.Load

        If Programm.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.Text = String.Format("Cfd-Data Loader - Desktop  ({0})  An Update is available!", Programm.CurrentVersion)
        Else
            Me.Text = String.Format("Cfd-Data Loader - Desktop  ({0})", Programm.CurrentVersion)
        End If

        UploadTransactionsData()

    End Sub
    ''' <summary>
    ''' Shown fires after Load, so _HasError already holds the final upload result here.
    ''' </summary>
    Private Sub UploadTransactions_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Application.DoEvents()

        If _HasError = True Then
            If txtLogContent.Text.Length > 0 Then
                ' Putting the caret at the end and scrolling to it shows the newest log lines,
                ' where the failure was written.
                txtLogContent.SelectionStart = txtLogContent.Text.Length
                txtLogContent.Focus()
                txtLogContent.ScrollToCaret()
            End If
        Else
            Me.Visible = False
            Me.Close()
        End If

    End Sub
    Private Sub ShowLogContent()
        Try

            ' FileShare.ReadWrite lets the log be read even if the application log still has the
            ' file open for writing.
            Using mFileStream As FileStream = New FileStream(Programm.MyAppLog.LogFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As StreamReader = New StreamReader(mFileStream)
                    txtLogContent.Text = reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            ' A read failure is only logged, and the text box keeps whatever it showed before.
            Programm.MyAppLog.WriteLine(String.Format("Failed to read ApplicationLog {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        End Try
    End Sub
    Private Sub UploadTransactionsData()

        Dim myTransactionsFileNameValidator As New CfdDataLoaderSys.BusinessLogic.TransactionsFileNameValidator(Programm.MyAppLog, Programm.MyStartupParams.StartupFileName)
        'Check FileName
        If myTransactionsFileNameValidator.isFileValid = False Then
            Programm.MyAppLog.WriteLine(String.Format("Invalid FileName: {0}", myTransactionsFileNameValidator.ValidationMessage), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            _HasError = True
        Else
            Programm.MyAppLog.WriteLine(String.Format("Successfully validated FileName: {0}", Programm.MyStartupParams.StartupFileName), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            _HasError = False
        End If
        ' The upload is skipped entirely when the file name was rejected.
        If _HasError = False Then
            Programm.MyAppLog.WriteLine(String.Format("Start Uploading Csv-File: {0}", Programm.MyStartupParams.StartupFileName), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)

            Try
                'Start Uploading
                Using uploadData As New ImportAndUploadData(Programm.MyStartupParams.StartupFileName, Programm.MyAppLog, Programm.MyAppSettings)
                    ' The source CSV file is deleted after the upload.
                    uploadData.DeleteFileAfterUpload = True
                    uploadData.DoImportTransactionsCsvFile()
                    ' The result comes from the uploader's own flag, and any exception caught
                    ' below also counts as a failure.
                    _HasError = uploadData.HasError
                End Using
            Catch ex As Exception
                Programm.MyAppLog.WriteLine(String.Format("Failed: {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                _HasError = True
            End Try
        End If

        If _HasError = False Then
            Programm.MyAppLog.WriteLine("Upload completed successfully", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)

            ApplicationSounds.PlaySoundSuccess3(Programm.MyAppSettings.SoundsEnabled)
            Application.DoEvents()

            ' Waits 1.2 seconds on the UI thread so the success sound can play before Shown closes
            ' the form.
            System.Threading.Thread.Sleep(1200)
        Else
            Programm.MyAppLog.WriteLine("Upload completed with Error", System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)

            ' Runs after the error line is written, so that line appears in the text box.
            ShowLogContent()

            ApplicationSounds.PlaySoundFailure(Programm.MyAppSettings.SoundsEnabled)

        End If

    End Sub

End Class
