Imports System.Threading
Imports System.ComponentModel
Imports CfdDataLoaderSys.BusinessLogic.BO

Namespace Startup

    ''' <summary>
    ''' Application context that owns the single start form. The message loop ends only when that
    ''' form closes.
    ''' </summary>
    Public Class MyApplicationContext
        Inherits ApplicationContext
        Sub New()
            ' Handle the ApplicationExit event to know when the application is exiting.
            AddHandler Application.ApplicationExit, AddressOf OnApplicationExit
            ' Add Exception handler Event
            AddHandler Application.ThreadException, AddressOf OnApplicationException
            ' Einstellungen
            Programm.MyAppSettings = New CfdDataLoaderSys.AppController.ApplicationSettings(Programm.MyAppLog, Programm.MyAppPathObject)
            ' HouseKeeping Log Files
            Programm.MyAppLog.Housekeeping(Programm.MyAppPathObject.UserAppLogPath, Programm.MyAppSettings.LogRetentionDays, Programm.MyAppSettings.LogRetentionFiles)
            ' Settings must exist before both housekeeping calls, because they supply the
            ' retention limits for the user and service log folders.
            Programm.MyAppLog.Housekeeping(Programm.MyAppPathObject.ServiceAppLogPath, Programm.MyAppSettings.LogRetentionDays, Programm.MyAppSettings.LogRetentionFiles)
            ' Log External IP-Adress
            Programm.MyAppLog.WriteLine(String.Format("External IP-Address: {0}", CfdDataLoaderSys.AppController.ApplicationConstants.ExternalIpAddress), "StartUp")
            ' ====================================================================================================================================
            '        Startup Formular bestimmen
            Dim frm As Form = New Form
            ' All five forms are built whatever the start mode is. Only the one chosen below is
            ' shown and hooked to the close handlers.
            Dim frmViewTransactions As ViewTransactions = New ViewTransactions
            Dim frmEditConfig As EditConfig = New EditConfig
            Dim frmUploadTransactions As UploadTransactions = New UploadTransactions
            Dim frmPrepareTradingViewChartData As PreapareTradingViewChartData = New PreapareTradingViewChartData
            Dim frmPriceDownload As PriceDownload = New PriceDownload
            ' These checks run in sequence, so the last matching mode wins. A mode that none of
            ' them matches leaves frm as the empty Form created above.
            If Programm.MyStartupParams.StartupMode = "View" Then
                frm = frmViewTransactions
                Programm.MyAppSettings.Context = "ViewTransactions"
            End If
            If Programm.MyStartupParams.StartupMode = "Upload" Then
                frm = frmUploadTransactions
                Programm.MyAppSettings.Context = "UploadTransactions"
            End If
            If Programm.MyStartupParams.StartupMode = "PrepareTV" Then
                frm = frmPrepareTradingViewChartData
                Programm.MyAppSettings.Context = "PrepareTradingViewChartData"
            End If
            ' ApiTesting opens the PriceDownload test form.
            If Programm.MyStartupParams.StartupMode = "ApiTesting" Then
                frm = frmPriceDownload
                Programm.MyAppSettings.Context = "PriceDownload"
            End If

            ' An empty start mode falls back to the configuration editor.
            If Programm.MyStartupParams.StartupMode = "EditConfig" Or Programm.MyStartupParams.StartupMode = "" Then
                frm = frmEditConfig
                Programm.MyAppSettings.Context = "EditConfig"
            End If
            '' Set up the onClose handler
            AddHandler frm.Closing, AddressOf OnFormClosing
            Select Case Programm.MyAppSettings.MainFormWindowState
                Case FormWindowState.Maximized
                    frm.WindowState = FormWindowState.Maximized

                Case FormWindowState.Minimized
                    ' A window saved as minimized is reopened maximized, so it never starts
                    ' hidden.
                    frm.WindowState = FormWindowState.Maximized

                Case FormWindowState.Normal
                    ' Fenster Abmessungen und Positionen ermitteln
                    If Programm.MyAppSettings.MainFormLocation.X <= 0 Or Programm.MyAppSettings.MainFormLocation.Y <= 0 Then
                        ' Ungültige Fensterposition
                        frm.WindowState = FormWindowState.Maximized
                    Else
                        ' Manual start position is needed, otherwise Windows Forms ignores the
                        ' saved Location. A saved X or Y of zero or less, e.g. (0,120), falls to
                        ' the maximized branch above.
                        frm.WindowState = FormWindowState.Normal
                        frm.StartPosition = FormStartPosition.Manual
                        frm.Location = Programm.MyAppSettings.MainFormLocation
                        frm.Size = Programm.MyAppSettings.MainFormSize
                    End If
            End Select

            '' Start Form: as the context's MainForm, Application.Run shows it and ends when it closes. Mono raises
            '' Shown inside Show(), so a form that closes itself there (Upload) must be shown by the running loop.
            Me.MainForm = frm

        End Sub
        Private Sub OnApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
            ' save app settings here...
            Programm.MyAppSettings.SaveApplicationSettings()
        End Sub
        ''' <summary>
        ''' Handle the Closing event of the form.
        ''' </summary>
        Private Sub OnFormClosing(ByVal sender As Object, ByVal e As CancelEventArgs)
            ' Remember the window state, position and size
            Programm.MyAppSettings.MainFormWindowState = CType(sender, Form).WindowState
            ' Only in-memory values change here. They are written to disk in OnApplicationExit.
            Programm.MyAppSettings.MainFormLocation = CType(sender, Form).Location
            Programm.MyAppSettings.MainFormSize = CType(sender, Form).Size
        End Sub
        ''' <summary>
        ''' With this handler, UI-thread exceptions are logged and shown, and the application keeps
        ''' running.
        ''' </summary>
        Private Sub OnApplicationException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
            ' Write Message to Log
            Programm.MyAppLog.WriteApplicationException(e.Exception.Message, e.Exception.ToString)
            ' Show Popup
            MessageBox.Show(String.Format("An Exception occured. See Logfile in {0}", Programm.MyAppLog.LogFileName), "Application Exception", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Sub
    End Class
End Namespace
