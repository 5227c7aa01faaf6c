Imports CfdDataLoaderSys.BusinessLogic
Imports CfdDataLoaderSys.BusinessLogic.BO
Imports CfdDataLoaderSys.AppController
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Net.Mail
Imports System.ServiceProcess

''' <summary>
''' Settings window with three tabs: account registration and the account grid, control of a Windows
''' service, and a log viewer. Selecting a tab calls ShowAccounts, ShowServiceController or
''' ShowLogContent, and each of these stops the timer of the other tabs, so only the visible tab
''' polls. Registration moves through the encrypted RegistrationStatus values Unregistered,
''' TokenSent, Registered and RegisterFailed. ShowAccounts reads that value to lay out the controls
''' and, once the user is registered, loads the grid through RetrieveData. Each account or token
''' database call opens its own ConnectionController, checks HasError and logs the outcome, then
''' reloads or patches the grid. The grid's bound and added columns are addressed by the fixed index
''' fields.
''' </summary>
Public Class EditConfig
    ''' <summary>
    ''' Wraps the Windows service shown on the Service tab. ServiceStatusChanged calls
    ''' RefreshServiceInfo on it each poll before reading the status and start type, and the Start
    ''' and Stop buttons call into it.
    ''' </summary>
    Private ReadOnly _svc As New CfdDataServiceController(TELLERO.Startup.Programm.MyAppLog)
    ''' <summary>
    ''' Countdown for the bold highlight on the service labels. -1 applies the next change without
    ''' bolding, 1 is set after any detected change and is decremented once per poll, and at 0 or
    ''' below the fonts go back to regular.
    ''' </summary>
    Private _KeepStatusChangeVisible As Integer
    ''' <summary>
    ''' Created in Load. ShowAccounts decrypts the stored registration values with it, and the
    ''' button handlers encrypt new values with it, so both sides rely on this one instance pairing
    ''' EncryptData with DecryptData.
    ''' </summary>
    Private _es As EncryptionServices
    ''' <summary>
    ''' Decrypted registration state that picks the layout branch in ShowAccounts.
    ''' </summary>
    Private _registrationStatus As String
    ''' <summary>
    ''' True once the grid holds the current account list. RetrieveData skips the database while it
    ''' is set, so each action that changes accounts clears it before asking for a reload.
    ''' </summary>
    Private _DataLoaded As Boolean = False
    ''' <summary>
    ''' Whether the add-account panel is shown. ShowAccounts re-applies it after each layout pass,
    ''' so the panel keeps its state across tab switches.
    ''' </summary>
    Private _ShowDataEntryPanel As Boolean
    ''' <summary>
    ''' Description text captured when editing starts. CellEndEdit compares against it to decide
    ''' whether to save, and writes it back when the save fails.
    ''' </summary>
    Private _OriginalAccountDescription As String
    ''' <summary>
    ''' Row and header heights applied in ConfigureDataGridViewStyle, which also disables resizing
    ''' for both.
    ''' </summary>
    Private ReadOnly _RowTemplateHeight = 45
    Private ReadOnly _ColumnsHeaderHight = 40
    ''' <summary>
    ''' Gate for the CellBeginEdit and CellEndEdit handlers. RetrieveData holds it False while it
    ''' clears, rebinds and restyles the grid, so edit events raised during the rebuild neither
    ''' recolour cells nor save anything.
    ''' </summary>
    Private _HandleCellBeginEdit As Boolean = False
    ''' <summary>
    ''' Default cell colours, and the selection colours that are swapped onto the description cell
    ''' while it is being edited.
    ''' </summary>
    Private ReadOnly _CellBackColor As Color = Color.PaleTurquoise
    Private ReadOnly _CellForeColor As Color = SystemColors.ControlText
    Private ReadOnly _CellSelectedBackColor As Color = SystemColors.Highlight
    Private ReadOnly _CellSelectedForeColor As Color = SystemColors.HighlightText
    ''' <summary>
    ''' Indexes 0 to 10 are the bound columns of AccountDataTable. Indexes 11 to 16 are the image
    ''' columns that ConfigureDataGridViewStyle adds in the order Trash, Edit, MoveUp, MoveDown,
    ''' Api, Toggle. If the table's columns or the Add order change, every handler that reads a cell
    ''' by these indexes hits the wrong column.
    ''' </summary>
    Private ReadOnly _colAccountID As Integer = 0
    Private ReadOnly _colAccount As Integer = 1
    Private ReadOnly _colDescription As Integer = 2
    Private ReadOnly _colIsDemoAccount As Integer = 3
    Private ReadOnly _colCurrency As Integer = 4
    Private ReadOnly _colApiKey As Integer = 5
    Private ReadOnly _colApiUser As Integer = 6
    Private ReadOnly _colApiPassword As Integer = 7
    Private ReadOnly _colApiServiceActive As Integer = 8
    Private ReadOnly _colApiLastSyncronized As Integer = 9
    Private ReadOnly _colDeleteButtonText As Integer = 10
    Private ReadOnly _colTrashImage As Integer = 11
    Private ReadOnly _colEditImage As Integer = 12
    Private ReadOnly _colMoveUp As Integer = 13
    Private ReadOnly _colMoveDown As Integer = 14
    Private ReadOnly _colApiImage As Integer = 15
    Private ReadOnly _colApiToggle As Integer = 16
    ''' <summary>
    ''' Account last moved up or down. It is kept so SelectDgvRowFromAccountID can re-select that
    ''' account after RetrieveData rebuilds every row.
    ''' </summary>
    Private _AccountID As Integer
    ''' <summary>
    ''' Service-tab poller and log-tab poller, both created in Load. The tab methods start one and
    ''' stop the other.
    ''' </summary>
    Private _svcStatusTimer As Timer
    Private _logRefreshTimer As Timer
    ''' <summary>
    ''' Display label for the checked log radio button. With neither button checked, this property
    ''' and the other CurrentLogType properties return the literal NONE.
    ''' </summary>
    Private ReadOnly Property CurrentLogTypeDisplayName As String
        Get
            If rbShowApplicationLog.Checked Then
                Return "Application Log"
            ElseIf rbShowServiceLog.Checked Then
                Return "Service Log"
            Else
                Return "NONE"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Current session log file for the chosen log type. ShowLogContent reads it directly when it
    ''' exists, and LogRefreshLoader checks its last write time.
    ''' </summary>
    Private ReadOnly Property CurrentLogTypePath As String
        Get
            If rbShowApplicationLog.Checked Then
                Return TELLERO.Startup.Programm.MyAppPathObject.UserAppSessionLogFilename
            ElseIf rbShowServiceLog.Checked Then
                Return TELLERO.Startup.Programm.MyAppPathObject.ServiceAppSessionLogFilename
            Else
                Return "NONE"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Text shown when neither the session file nor any file in the log directory yields content.
    ''' </summary>
    Private ReadOnly Property CurrentLogTypeEmptyMessage As String
        Get
            If rbShowApplicationLog.Checked Then
                Return "Application-Log is empty"
            ElseIf rbShowServiceLog.Checked Then
                Return "Service-Log is empty"
            Else
                Return "NONE"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Directory holding the log files of the chosen type. CurrentLogTypeAllLogfiles scans it when
    ''' the session file is absent.
    ''' </summary>
    Private ReadOnly Property CurrentLogTypeLogPath As String
        Get
            If rbShowApplicationLog.Checked Then
                Return TELLERO.Startup.Programm.MyAppPathObject.UserAppLogPath
            ElseIf rbShowServiceLog.Checked Then
                Return TELLERO.Startup.Programm.MyAppPathObject.ServiceAppLogPath
            Else
                Return "NONE"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Every .txt file in the log directory, oldest creation time first, so ShowLogContent can join
    ''' them in time order. A missing directory gives an empty list instead of an exception.
    ''' </summary>
    Private ReadOnly Property CurrentLogTypeAllLogfiles As List(Of String)
        Get
            Dim sourceDirectory = CurrentLogTypeLogPath
            Dim filter As String = "*.txt"
            If Directory.Exists(sourceDirectory) Then
                Dim files = Directory.GetFiles(sourceDirectory, filter)
                Dim sortedFiles = (From file In files
                                   Order By New FileInfo(file).CreationTime).ToArray()
                Return sortedFiles.ToList()
            Else
                ' Verzeichnis existiert nicht. Leere Liste zurückgeben.
                Return New List(Of String)()
            End If
        End Get
    End Property
    ''' <summary>
    ''' Read-only access to the timers. They stay Nothing until Load creates them, so the tab
    ''' methods that call Stop and Start need Load to have run first.
    ''' </summary>
    Private ReadOnly Property SvcStatusTimer As Timer
        Get
            Return _svcStatusTimer
        End Get
    End Property
    Private ReadOnly Property LogRefreshTimer As Timer
        Get
            Return _logRefreshTimer
        End Get
    End Property
    ''' <summary>
    ''' Creates both timers without starting them, because each tab method decides which one runs.
    ''' Load also sets the window title and creates the encryption instance.
    ''' </summary>
    Private Sub EditConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _svcStatusTimer = New Timer()
        ' At 2000 ms a bold service label stays bold for two ticks, about 4 seconds (see
        ' ServiceStatusChanged).
        _svcStatusTimer.Interval = 2000
        AddHandler _svcStatusTimer.Tick, AddressOf ServiceStatusChanged
        _logRefreshTimer = New Timer()
        ' 5000 ms matches the 5-second write window in LogRefreshLoader, so a file written since
        ' the previous tick is reloaded.
        _logRefreshTimer.Interval = 5000
        AddHandler _logRefreshTimer.Tick, AddressOf LogRefreshLoader
        rbShowServiceLog.Select()
        ' The title shows the running version and adds an update notice when the update check
        ' reports one is required.
        If TELLERO.Startup.Programm.MySoftwareUpdate.IsUpdateRequired Then
            Me.Text = String.Format("Cfd-Data Loader - Desktop  ({0})  An Update is available!", TELLERO.Startup.Programm.CurrentVersion)
        Else
            Me.Text = String.Format("Cfd-Data Loader - Desktop  ({0})", TELLERO.Startup.Programm.CurrentVersion)
        End If

        _es = New EncryptionServices("ENCRYPTION_KEY_PLACEHOLDER")
        _ShowDataEntryPanel = False
        ' The firewall button is shown only when the Windows user domain equals one fixed domain
        ' name.
        btnAddFirewallRule.Visible = Environment.UserDomainName = "EXAMPLEDOM1"
        ' Stays hidden until a schedule field is saved, and is hidden again when the service is
        ' started.
        lblRestartRequired.Visible = False
    End Sub

    ''' <summary>
    ''' Tab captions are set here, and the account tab is laid out once the form is visible, using
    ''' _es and the timers made in Load.
    ''' </summary>
    Private Sub EditConfig_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        tbMain.TabPages(0).Text = "Accounts"
        tbMain.TabPages(1).Text = "Service"
        tbMain.TabPages(2).Text = "   Log"
        lblRefreshLog.Visible = False
        ShowAccounts()
    End Sub

    ''' <summary>
    ''' Each tab switch refreshes that tab. Accounts are re-laid out from the stored state, the
    ''' service tab takes a status reading and starts polling, and the log tab reloads and starts
    ''' its refresh timer.
    ''' </summary>
    Private Sub tbMain_Selected(sender As Object, e As TabControlEventArgs) Handles tbMain.Selected
        Select Case e.TabPageIndex
            Case 0 'login
                ShowAccounts()
            Case 1 'service
                ShowServiceController()
            Case 2 'logerror
                ShowLogContent()
        End Select
    End Sub
    ''' <summary>
    ''' Stops both timers, since the account tab needs no polling. The decrypted status picks one of
    ''' four layouts. A status matching no case leaves the controls unchanged before the data-entry
    ''' panel is re-applied.
    ''' </summary>
    Private Sub ShowAccounts()
        SvcStatusTimer.Stop()
        LogRefreshTimer.Stop()
        _registrationStatus = _es.DecryptData(TELLERO.Startup.Programm.MyAppSettings.RegistrationStatus)
        Select Case _registrationStatus
            Case "Unregistered"

                ' Unregistered: only the e-mail box and the Request button are shown. Request
                ' stays disabled until txtUserEmailAddress_TextChanged sees non-empty text.
                txtUserEmailAddress.Text = ""
                txtToken.Text = ""
                txtUserEmailAddress.Enabled = True
                txtToken.Visible = False
                btnRequest.Visible = True
                btnRequest.Enabled = False
                btnRegister.Visible = False
                btnReset.Visible = False
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"User-Registration is pending", Reflection.MethodBase.GetCurrentMethod().Name.ToString)

            Case "TokenSent"

                ' TokenSent: the stored e-mail is shown read-only, and the user types the token
                ' received by mail.
                txtUserEmailAddress.Text = _es.DecryptData(TELLERO.Startup.Programm.MyAppSettings.UserEmailAddress)
                txtToken.Text = ""
                txtUserEmailAddress.Enabled = False
                txtToken.Visible = True
                txtToken.Enabled = True
                btnRequest.Visible = False
                ' Register takes the Request button's place, and Reset sits 10 pixels to its
                ' right. For example, with Request at x=20 and width 120, Register lands at x=20
                ' and Reset at x=150.
                btnRegister.Size = btnRequest.Size
                btnRegister.Location = btnRequest.Location
                btnRegister.Visible = True
                ' Register and Reset are disabled after the token box is cleared.
                ' txtToken_TextChanged enables them once text is typed.
                btnRegister.Enabled = False
                btnReset.Size = btnRequest.Size
                btnReset.Location = New Drawing.Point(btnRegister.Location.X + btnRegister.Size.Width + 10, btnRegister.Location.Y)
                btnReset.Visible = True
                btnReset.Enabled = False
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Registration Token is sent by Email to {txtUserEmailAddress.Text}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)

            Case "Registered"

                ' Registered: both stored values are shown read-only. Filling the token box raises
                ' txtToken_TextChanged when the text changes to a non-empty value, and that
                ' handler enables Reset. RetrieveData then loads the grid unless it is already
                ' loaded.
                txtUserEmailAddress.Text = _es.DecryptData(TELLERO.Startup.Programm.MyAppSettings.UserEmailAddress)
                txtToken.Text = _es.DecryptData(TELLERO.Startup.Programm.MyAppSettings.AuthenticationToken)
                txtUserEmailAddress.Enabled = False
                txtToken.Visible = True
                txtToken.Enabled = False
                btnRequest.Visible = False
                btnRegister.Visible = False
                btnReset.Size = btnRequest.Size
                btnReset.Location = btnRequest.Location
                btnReset.Visible = True
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Registration is established successfully", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                RetrieveData()
            Case "RegisterFailed"

                ' RegisterFailed: the same read-only layout with Reset enabled and an error shown
                ' in place of the grid, so Reset is the only way forward.
                txtUserEmailAddress.Text = _es.DecryptData(TELLERO.Startup.Programm.MyAppSettings.UserEmailAddress)
                txtToken.Text = _es.DecryptData(TELLERO.Startup.Programm.MyAppSettings.AuthenticationToken)
                txtUserEmailAddress.Enabled = False
                txtToken.Visible = True
                txtToken.Enabled = False
                btnRequest.Visible = False
                btnRegister.Visible = False
                btnReset.Location = btnRequest.Location
                btnReset.Visible = True
                btnReset.Enabled = True
                DisplayErrorMessage("Registration failed. Please Reset and Restart.")
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Registration failed", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
        End Select
        ' Re-applied after every layout, so the add-account panel keeps its shown or hidden state.
        ConfigureDataEntryPanel(_ShowDataEntryPanel)
    End Sub


    ''' <summary>
    ''' Stops log polling, then forces one status read with the counter at -1, so the initial values
    ''' appear without bolding. It fills the three schedule boxes from settings and then starts the
    ''' 2-second poll.
    ''' </summary>
    Private Sub ShowServiceController()
        LogRefreshTimer.Stop()
        _KeepStatusChangeVisible = -1
        ServiceStatusChanged(Nothing, Nothing)
        txtIntervall.Text = TELLERO.Startup.Programm.MyAppSettings.ServiceOperationIntervall
        txtOperationalFrom.Text = TELLERO.Startup.Programm.MyAppSettings.ServiceOperationStart
        txtOperationalUntil.Text = TELLERO.Startup.Programm.MyAppSettings.ServiceOperationEnd
        SvcStatusTimer.Start()
    End Sub
    ''' <summary>
    ''' Stops service polling. It reads the current session log if that file exists. Otherwise it
    ''' joins all .txt files of the log directory in creation order and shows the empty-log message
    ''' if that yields nothing.
    ''' </summary>
    Private Sub ShowLogContent()
        Dim LogFilePath As String

        SvcStatusTimer.Stop()
        LogFilePath = CurrentLogTypePath
        If IO.File.Exists(LogFilePath) Then
            Try
                ' FileShare.ReadWrite lets the file be read while the logger still holds it open
                ' for writing. A read failure is shown in a message box, and the previous text
                ' stays in the box.
                Using fs As New FileStream(LogFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using sr As New StreamReader(fs)
                        rtbLogContent.Text = sr.ReadToEnd()
                    End Using
                End Using

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        Else
            rtbLogContent.Text = ""
            For Each FilePath In CurrentLogTypeAllLogfiles
                Using fs As New FileStream(FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using sr As New StreamReader(fs)
                        rtbLogContent.Text = rtbLogContent.Text & sr.ReadToEnd()
                    End Using
                End Using
            Next
            ' Covers both a missing directory and files that are all empty.
            If rtbLogContent.Text = "" Then
                rtbLogContent.Text = CurrentLogTypeEmptyMessage
            End If
        End If
        ' Moves the caret to the end so the newest lines are in view after each reload.
        rtbLogContent.SelectionStart = rtbLogContent.Text.Length
        rtbLogContent.ScrollToCaret()
        Me.Refresh()
        ' Each call leaves the log refresh timer running, whether the call came from a tab switch,
        ' a radio button or LogRefreshLoader.
        LogRefreshTimer.Start()
    End Sub

    ''' <summary>
    ''' Runs on each 2-second tick and once directly from ShowServiceController. A tick that sees a
    ''' change bolds the changed label and sets the counter to 1, the next tick only decrements it
    ''' to 0, and the tick after that resets the font, so the highlight lasts two intervals.
    ''' Buttons, icon and warning are updated only when the status or start-type text differs from
    ''' what the labels show.
    ''' </summary>
    Private Sub ServiceStatusChanged(sender As Object, e As EventArgs)
        If _KeepStatusChangeVisible <= 0 Then
            lblServiceStatus.Font = New Drawing.Font(lblServiceStatus.Font, FontStyle.Regular)
            lblStartType.Font = New Drawing.Font(lblStartType.Font, FontStyle.Regular)
        Else
            _KeepStatusChangeVisible = _KeepStatusChangeVisible - 1
        End If
        _svc.RefreshServiceInfo()
        If _svc.ServiceStatus <> lblServiceStatus.Text Or _svc.ServiceStartType <> lblStartType.Text Then
            If _KeepStatusChangeVisible <> -1 Then
                ' Only the label whose text actually changed is bolded. The other keeps its
                ' current font.
                If _svc.ServiceStatus <> lblServiceStatus.Text Then
                    lblServiceStatus.Font = New Drawing.Font(lblServiceStatus.Font, FontStyle.Bold)
                End If
                If _svc.ServiceStartType <> lblStartType.Text Then
                    lblStartType.Font = New Drawing.Font(lblStartType.Font, FontStyle.Bold)
                End If
            End If
            ' Set after any detected change, including the unbolded first reading, so later ticks
            ' run the countdown.
            _KeepStatusChangeVisible = 1
            lblServiceStatus.Text = _svc.ServiceStatus
            lblStartType.Text = _svc.ServiceStartType
            ' The status is compared as text with the enum name. Running enables Stop and shows
            ' the start icon, and any other status enables Start.
            If _svc.ServiceStatus = ServiceControllerStatus.Running.ToString Then
                btnStopService.Enabled = True
                btnStartService.Enabled = False
                imgServiceStatusImage.Image = New Bitmap(My.Resources.StartIcon)
            Else
                btnStopService.Enabled = False
                btnStartService.Enabled = True
                imgServiceStatusImage.Image = New Bitmap(My.Resources.StopIcon)
            End If
            ' Both buttons end up disabled when the service is not installed, or when its start
            ' type is not Automatic (that case also shows a warning). This overrides the choice
            ' made just above.
            If _svc.IsServiceInstalled Then
                If lblStartType.Text <> ServiceStartMode.Automatic.ToString Then
                    lblStartTypeWarning.Visible = True
                    btnStartService.Enabled = False
                    btnStopService.Enabled = False
                Else
                    lblStartTypeWarning.Visible = False
                End If
            Else
                btnStartService.Enabled = False
                btnStopService.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' On each 5-second tick it shows the refresh label and reloads the log only if the current
    ''' file was written in the last 5 seconds. The label then stays visible for half a second.
    ''' Thread.Sleep blocks the form for those 500 ms, and the DoEvents calls let the label's
    ''' visibility changes paint before and after.
    ''' </summary>
    Private Sub LogRefreshLoader(sender As Object, e As EventArgs)
        Dim fInfo As FileInfo
        lblRefreshLog.Visible = True
        Application.DoEvents()
        ' FileInfo does not throw for a missing file. Its LastWriteTime is then an early default
        ' time, so no reload happens.
        fInfo = New FileInfo(CurrentLogTypePath)
        If fInfo.LastWriteTime >= Now.AddSeconds(-5) Then
            ShowLogContent()
        End If
        Application.DoEvents()
        Threading.Thread.Sleep(500)
        lblRefreshLog.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Starting the service hides the restart notice set when a schedule field was saved. Stopping
    ''' it leaves the notice as it is.
    ''' </summary>
    Private Sub btnStartService_Click(sender As Object, e As EventArgs) Handles btnStartService.Click
        _svc.StartService()
        lblRestartRequired.Visible = False
    End Sub
    Private Sub btnServiceStop_Click(sender As Object, e As EventArgs) Handles btnStopService.Click
        _svc.StopService()
    End Sub

    ''' <summary>
    ''' Shared by both radio buttons. Switching the log type raises CheckedChanged on the button
    ''' losing the check and on the one gaining it, and each call relabels and reloads from the
    ''' now-checked type.
    ''' </summary>
    Private Sub rb_CheckedChanged(sender As Object, e As EventArgs) Handles rbShowApplicationLog.CheckedChanged, rbShowServiceLog.CheckedChanged
        lblTypeOfLog.Text = CurrentLogTypeDisplayName
        ShowLogContent()
    End Sub


    ''' <summary>
    ''' Request is offered only once some e-mail text is present. No format check is made here.
    ''' </summary>
    Private Sub txtUserEmailAddress_TextChanged(sender As Object, e As EventArgs) Handles txtUserEmailAddress.TextChanged
        If txtUserEmailAddress.Text <> "" Then
            btnRequest.Enabled = True
        Else
            btnRequest.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Register and Reset follow the token box together: both are enabled for any non-empty text
    ''' and both are disabled when it is empty.
    ''' </summary>
    Private Sub txtToken_TextChanged(sender As Object, e As EventArgs) Handles txtToken.TextChanged
        If txtToken.Text <> "" Then
            btnRegister.Enabled = True
            btnReset.Enabled = True
        Else
            btnRegister.Enabled = False
            btnReset.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Only a successful request moves the state to TokenSent and stores the encrypted e-mail.
    ''' Settings are saved and then reloaded so ShowAccounts reads the stored values. On failure the
    ''' layout is redrawn with the state unchanged.
    ''' </summary>
    Private Sub btnRequest_Click(sender As Object, e As EventArgs) Handles btnRequest.Click
        If RequestToken() Then
            TELLERO.Startup.Programm.MyAppSettings.RegistrationStatus = _es.EncryptData("TokenSent")
            TELLERO.Startup.Programm.MyAppSettings.UserEmailAddress = _es.EncryptData(txtUserEmailAddress.Text)
            TELLERO.Startup.Programm.MyAppSettings.SaveApplicationSettings()
            TELLERO.Startup.Programm.MyAppSettings.LoadApplicationSettings()
        End If
        ShowAccounts()
    End Sub

    ''' <summary>
    ''' Fetches the token for the entered e-mail from the database and mails it to that same
    ''' address. It returns False without sending when the lookup reports an error, or when building
    ''' or sending the mail throws. It returns True after the mail is sent and the user has been
    ''' told.
    ''' </summary>
    Private Function RequestToken() As Boolean
        Dim AuthenticationToken As String = ""

        Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
            MyConnection.ConnectToSqlServer()
            AuthenticationToken = MyConnection.GetAuthenticationToken(txtUserEmailAddress.Text)
            ' A lookup error ends the request before any mail is built. The error panel takes the
            ' grid's place with the connection's message.
            If MyConnection.HasError Then
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Registration failed. EmailAdress not registered {txtUserEmailAddress.Text}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                DisplayErrorMessage(MyConnection.ErrorMessage)
                Return False
            End If
            TELLERO.Startup.Programm.MyAppLog.WriteLine($"Registration in progress. Token received.", Reflection.MethodBase.GetCurrentMethod().Name.ToString)

        End Using
        Try
            Dim fromMailAddress As String = "registration@mail.example"
            Dim toMailAddress As String = txtUserEmailAddress.Text
            Using message As New MailMessage(fromMailAddress, toMailAddress)

                message.IsBodyHtml = True
                message.Subject = "CFD-DataLoader Registration Token"
                ' The token is placed in the HTML body as it was returned by the lookup.
                message.Body = "
                <!DOCTYPE html>
                <head>
                    <meta charset=""UTF-8"">
                    <meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">
                    <title>Nachricht</title>
                </head>
                <body>
                    <h1 style=""color: blue;"">This is your Token: " & AuthenticationToken & "</h1>
                </body>
                </html>"

                ' Host and port come from ApplicationConstants, and SSL is switched on for the
                ' connection.
                Using smtp As New SmtpClient(ApplicationConstants.SmtpHost)
                    smtp.Port = ApplicationConstants.SmtpPort
                    smtp.EnableSsl = True
                    smtp.Send(message)
                End Using
            End Using
            MessageBox.Show($"An Email with your Login-Token has been sent to {txtUserEmailAddress.Text}. Please proceed with entering your Login-Token.")
            TELLERO.Startup.Programm.MyAppLog.WriteLine($"Registration in progress. Email is on its way.", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Return True
        Catch ex As Exception
            TELLERO.Startup.Programm.MyAppLog.WriteLine($"Registration in progress. Send Email failed: {ex.Message}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            MessageBox.Show($"Error sending email: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The typed token is stored before the check. RetrieveData then queries accounts with the
    ''' e-mail and token boxes, and its result decides between Registered and RegisterFailed.
    ''' Settings are reloaded before ShowAccounts redraws from them.
    ''' </summary>
    Private Sub btnRegister_Click(sender As Object, e As EventArgs) Handles btnRegister.Click
        TELLERO.Startup.Programm.MyAppSettings.AuthenticationToken = _es.EncryptData(txtToken.Text)
        TELLERO.Startup.Programm.MyAppSettings.SaveApplicationSettings()
        If RetrieveData() Then
            TELLERO.Startup.Programm.MyAppSettings.RegistrationStatus = _es.EncryptData("Registered")
            TELLERO.Startup.Programm.MyAppSettings.SaveApplicationSettings()
        Else
            TELLERO.Startup.Programm.MyAppSettings.RegistrationStatus = _es.EncryptData("RegisterFailed")
            TELLERO.Startup.Programm.MyAppSettings.SaveApplicationSettings()
        End If
        TELLERO.Startup.Programm.MyAppSettings.LoadApplicationSettings()
        ShowAccounts()
    End Sub

    ''' <summary>
    ''' Returns to Unregistered and overwrites the e-mail and token with the encrypted text unknown.
    ''' It drops the grid's data source and any error message, then redraws the Unregistered layout.
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        TELLERO.Startup.Programm.MyAppSettings.RegistrationStatus = _es.EncryptData("Unregistered")
        TELLERO.Startup.Programm.MyAppSettings.UserEmailAddress = _es.EncryptData("unknown")
        TELLERO.Startup.Programm.MyAppSettings.AuthenticationToken = _es.EncryptData("unknown")
        TELLERO.Startup.Programm.MyAppSettings.SaveApplicationSettings()
        TELLERO.Startup.Programm.MyAppSettings.LoadApplicationSettings()
        _DataLoaded = False
        dgvAccountData.DataSource = Nothing
        ResetErrorMessage()
        ShowAccounts()
    End Sub

    ''' <summary>
    ''' Clears the entry fields, resets the demo flag and shows the panel. The flag is kept so later
    ''' ShowAccounts calls keep the panel open.
    ''' </summary>
    Private Sub btnAddNewAccount_Click(sender As Object, e As EventArgs) Handles btnAddNewAccount.Click
        _ShowDataEntryPanel = True
        txtAccountReference.Text = ""
        txtAccountName.Text = ""
        cbxDemo.Checked = False
        ConfigureDataEntryPanel(_ShowDataEntryPanel)
    End Sub


    ''' <summary>
    ''' Every child control of the panel follows the flag. Focus moves to the reference box ready
    ''' for typing.
    ''' </summary>
    Private Sub ConfigureDataEntryPanel(ShowDataEntry As Boolean)
        For Each ctrl As Control In pnlAddAccount.Controls
            ctrl.Visible = ShowDataEntry
        Next
        txtAccountReference.Select()
    End Sub

    ''' <summary>
    ''' Adds the account under the registered e-mail and token. On error the failure is logged and
    ''' the panel stays open with the entered values. On success the panel flag is cleared and
    ''' _DataLoaded reset, so ShowAccounts reloads the grid through RetrieveData.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
            Dim demoAccount As Integer

            MyConnection.ConnectToSqlServer()
            ' The demo checkbox is sent to the database as 1 or 0.
            If cbxDemo.Checked Then
                demoAccount = 1
            Else
                demoAccount = 0
            End If
            MyConnection.AddAccount(txtUserEmailAddress.Text, txtToken.Text, txtAccountReference.Text, txtAccountName.Text, demoAccount)
            If MyConnection.HasError Then
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Add Account failed. {MyConnection.ErrorMessage}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                Exit Sub
            End If
            TELLERO.Startup.Programm.MyAppLog.WriteLine($"Add Account completed successfully", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            _DataLoaded = False
            _ShowDataEntryPanel = False
            ShowAccounts()
        End Using
    End Sub


    ''' <summary>
    ''' Handles clicks on the image columns. Each column test is a separate If, and header clicks
    ''' (RowIndex -1) match no branch. A branch whose database call fails logs it, reports it and
    ''' exits without changing that row.
    ''' </summary>
    Private Sub dgvAccountData_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvAccountData.CellClick
        ' The Edit image starts editing the row's description cell with its text selected, which
        ' triggers CellBeginEdit to record the original text.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = _colEditImage Then
            dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).Selected = True
            dgvAccountData.CurrentCell = dgvAccountData.Rows(e.RowIndex).Cells(_colDescription)
            dgvAccountData.BeginEdit(True)
        End If
        ' Delete is offered only for rows whose hidden DeleteButtonText cell reads Delete. Other
        ' rows show a blank image and fall through here. EndEdit first commits any open
        ' description edit, so its CellEndEdit save runs before the row is removed.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = _colTrashImage AndAlso dgvAccountData.Rows(e.RowIndex).Cells(_colDeleteButtonText).Value = "Delete" Then
            dgvAccountData.EndEdit()
            Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Delete Account started. AccountID={dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).Value}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                MyConnection.ConnectToSqlServer()
                MyConnection.DeleteAccount(txtUserEmailAddress.Text, txtToken.Text, CInt(dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).Value))
                If MyConnection.HasError Then
                    TELLERO.Startup.Programm.MyAppLog.WriteLine($"Delete Account failed. {MyConnection.ErrorMessage}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                    DisplayErrorMessage(MyConnection.ErrorMessage)
                    Exit Sub
                End If
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Delete Account successfull", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                _DataLoaded = False
                ' The deleted row disappears through a full reload rather than a local row
                ' removal.
                RetrieveData()
            End Using
        End If
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = _colApiImage Then
            dgvAccountData.EndEdit()
            TELLERO.Startup.Programm.MyAppLog.WriteLine($"Edit Api-Settings. AccountID={dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).Value}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            ' Row values travel to EditApiSettings through the shared DlgInterface object with
            ' RequestedAction SHOW. After the modal dialog closes, a RequestedAction of SAVE means
            ' the key, user and password now held in that object are to be stored.
            TELLERO.Startup.Programm.DlgInterface = Nothing
            TELLERO.Startup.Programm.DlgInterface = New AccountData() With {.AccountID = dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).Value,
                                                                           .AccountName = dgvAccountData.Rows(e.RowIndex).Cells(_colAccount).Value,
                                                                           .AccountDescription = dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).Value,
                                                                           .AccountType = dgvAccountData.Rows(e.RowIndex).Cells(_colIsDemoAccount).Value,
                                                                           .ApiKey = dgvAccountData.Rows(e.RowIndex).Cells(_colApiKey).Value.ToString,
                                                                           .ApiUser = dgvAccountData.Rows(e.RowIndex).Cells(_colApiUser).Value.ToString,
                                                                           .ApiPassword = dgvAccountData.Rows(e.RowIndex).Cells(_colApiPassword).Value.ToString,
                                                                           .RequestedAction = "SHOW"}
            Dim ApiSettingsForm As New EditApiSettings
            ApiSettingsForm.ShowDialog()
            If TELLERO.Startup.Programm.DlgInterface.RequestedAction = "SAVE" Then
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Save API-data changes to Account-Table started.", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
                    MyConnection.ConnectToSqlServer()
                    MyConnection.UpdateAccountApiData(CInt(dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).FormattedValue), TELLERO.Startup.Programm.DlgInterface.ApiKey, TELLERO.Startup.Programm.DlgInterface.ApiUser, TELLERO.Startup.Programm.DlgInterface.ApiPassword)
                    If MyConnection.HasError Then
                        TELLERO.Startup.Programm.MyAppLog.WriteLine($"Save API-data changes to Account-Table failed. {MyConnection.ErrorMessage}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                        MessageBox.Show($"Save API-Settings failed. See Application-Log for details.{vbCrLf}{MyConnection.ErrorMessage}", "API-Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    ' On success the three cells are patched in place instead of reloading, so the
                    ' row order and selection stay as they were.
                    dgvAccountData.Rows(e.RowIndex).Cells(_colApiKey).Value = TELLERO.Startup.Programm.DlgInterface.ApiKey
                    dgvAccountData.Rows(e.RowIndex).Cells(_colApiUser).Value = TELLERO.Startup.Programm.DlgInterface.ApiUser
                    dgvAccountData.Rows(e.RowIndex).Cells(_colApiPassword).Value = TELLERO.Startup.Programm.DlgInterface.ApiPassword
                    TELLERO.Startup.Programm.MyAppLog.WriteLine($"Save API-data changes to Account-Table succeded.", Reflection.MethodBase.GetCurrentMethod().Name.ToString)

                End Using
            End If
        End If
        ' Flips the hidden ServiceActive flag: a stored 1 becomes 0, and any other value becomes
        ' 1. The database is written first, and only then are the hidden cell and the ON/OFF image
        ' updated, so a failed save leaves the row showing its old state.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = _colApiToggle Then
            TELLERO.Startup.Programm.MyAppLog.WriteLine($"Save API-ServiceActive changes to Account-Table started.", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
                Dim ToggleActive As Integer
                If CInt(dgvAccountData.Rows(e.RowIndex).Cells(_colApiServiceActive).Value) = 1 Then
                    ToggleActive = 0
                Else
                    ToggleActive = 1
                End If
                MyConnection.ConnectToSqlServer()
                MyConnection.UpdateAccountApiServiceActive(CInt(dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).FormattedValue), ToggleActive)
                If MyConnection.HasError Then
                    TELLERO.Startup.Programm.MyAppLog.WriteLine($"Save API-ServiceActive changes to Account-Table failed. {MyConnection.ErrorMessage}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                    MessageBox.Show($"Save API-ServiceActive failed. See Application-Log for details.{vbCrLf}{MyConnection.ErrorMessage}", "API-ServiceActive", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                dgvAccountData.Rows(e.RowIndex).Cells(_colApiServiceActive).Value = ToggleActive
                If ToggleActive = 0 Then
                    dgvAccountData.Rows(e.RowIndex).Cells(_colApiToggle).Value = New Bitmap(My.Resources.ToggleOFF)
                Else
                    dgvAccountData.Rows(e.RowIndex).Cells(_colApiToggle).Value = New Bitmap(My.Resources.ToggleON)
                End If
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Save API-ServiceActive changes to Account-Table succeded.", Reflection.MethodBase.GetCurrentMethod().Name.ToString)

            End Using
        End If

        ' Move up passes direction 1 to ReorderAccount, and move down passes 2. The account ID is
        ' kept in _AccountID because the reload rebuilds every row; SelectDgvRowFromAccountID then
        ' highlights the moved account at its new position.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = _colMoveUp Then
            dgvAccountData.EndEdit()
            _AccountID = CInt(dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).Value)
            Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
                MyConnection.ConnectToSqlServer()
                MyConnection.ReorderAccount(txtUserEmailAddress.Text, txtToken.Text, _AccountID, 1)
                If MyConnection.HasError Then
                    TELLERO.Startup.Programm.MyAppLog.WriteLine($"Reorder Account failed. {MyConnection.ErrorMessage}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                    DisplayErrorMessage(MyConnection.ErrorMessage)
                    Exit Sub
                End If
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Reorder Account successfull", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                ' Clearing _DataLoaded is what makes RetrieveData query again instead of returning
                ' at once.
                _DataLoaded = False
                RetrieveData()
                SelectDgvRowFromAccountID()

            End Using
        End If
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = _colMoveDown Then
            dgvAccountData.EndEdit()
            _AccountID = CInt(dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).Value)
            Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
                MyConnection.ConnectToSqlServer()
                MyConnection.ReorderAccount(txtUserEmailAddress.Text, txtToken.Text, _AccountID, 2)
                If MyConnection.HasError Then
                    TELLERO.Startup.Programm.MyAppLog.WriteLine($"Reorder Account failed. {MyConnection.ErrorMessage}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                    DisplayErrorMessage(MyConnection.ErrorMessage)
                    Exit Sub
                End If
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Reorder Account successfull", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                _DataLoaded = False
                RetrieveData()
                SelectDgvRowFromAccountID()

            End Using
        End If
    End Sub

    ''' <summary>
    ''' Loads accounts for the e-mail and token in the text boxes, only while _DataLoaded is False.
    ''' Columns are cleared before rebinding so the image columns added by
    ''' ConfigureDataGridViewStyle don't pile up across reloads. It returns True when the query
    ''' reports no error, and shows the error panel and returns False otherwise.
    ''' </summary>
    Private Function RetrieveData() As Boolean
        If Not _DataLoaded Then
            Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
                MyConnection.ConnectToSqlServer()
                MyConnection.GetAccountData(txtUserEmailAddress.Text, txtToken.Text)
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"GetAccountData completed. {MyConnection.AccountDataTable.Rows.Count} Rows retrieved. {MyConnection.ErrorMessage} ", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                If Not MyConnection.HasError Then
                    If Not IsNothing(MyConnection.AccountDataTable) Then
                        _HandleCellBeginEdit = False
                        ResetErrorMessage()
                        dgvAccountData.Columns.Clear()
                        ' Binding recreates the bound columns 0 to 10, and
                        ' ConfigureDataGridViewStyle then appends the image columns after them.
                        dgvAccountData.DataSource = MyConnection.AccountDataTable
                        ConfigureDataGridViewStyle()
                        _HandleCellBeginEdit = True
                        _DataLoaded = True
                    End If
                    Return True
                End If
                DisplayErrorMessage(MyConnection.ErrorMessage)
                Return False
            End Using
        End If
    End Function
    ''' <summary>
    ''' Moves the error label into column 1, row 2 of TableLayoutPanel1, fills that cell with it and
    ''' hides the grid so the message takes its place. ResetErrorMessage undoes this.
    ''' </summary>
    Private Sub DisplayErrorMessage(ErrorMessage As String)
        TableLayoutPanel1.SetColumn(lblErrorMessage, 1)
        TableLayoutPanel1.SetRow(lblErrorMessage, 2)
        lblErrorMessage.Dock = DockStyle.Fill
        lblErrorMessage.TextAlign = ContentAlignment.TopLeft
        lblErrorMessage.Padding = New Padding(35)
        lblErrorMessage.Text = ErrorMessage
        lblErrorMessage.Visible = True
        dgvAccountData.Visible = False
    End Sub
    ''' <summary>
    ''' The grid is shown only when it has rows, so an empty account list shows neither grid nor
    ''' message.
    ''' </summary>
    Private Sub ResetErrorMessage()
        lblErrorMessage.Visible = False
        If dgvAccountData.RowCount = 0 Then
            dgvAccountData.Visible = False
        Else
            dgvAccountData.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Styles the freshly bound grid and hides internal columns. It then adds the six image columns
    ''' at indexes 11 to 16, sets per-row images from hidden data, and fixes the on-screen order.
    ''' DisplayIndex only changes where a column is drawn; the handlers still address columns by the
    ''' index fields.
    ''' </summary>
    Private Sub ConfigureDataGridViewStyle()
        dgvAccountData.Visible = True
        dgvAccountData.DefaultCellStyle.BackColor = _CellBackColor
        dgvAccountData.DefaultCellStyle.ForeColor = _CellForeColor
        dgvAccountData.DefaultCellStyle.SelectionBackColor = _CellSelectedBackColor
        dgvAccountData.DefaultCellStyle.SelectionForeColor = _CellSelectedForeColor
        dgvAccountData.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvAccountData.ReadOnly = False
        dgvAccountData.EditMode = DataGridViewEditMode.EditOnEnter
        dgvAccountData.RowTemplate.Height = _RowTemplateHeight
        dgvAccountData.RowTemplate.Resizable = DataGridViewTriState.False
        dgvAccountData.ColumnHeadersHeight = _ColumnsHeaderHight
        dgvAccountData.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        ' Of the bound columns, only the description is left editable. Account, type, currency,
        ' key and user end up read-only, and the ID and password are hidden.
        dgvAccountData.Columns(_colAccountID).Visible = False
        dgvAccountData.Columns(_colAccount).Width = 130
        dgvAccountData.Columns(_colAccount).ReadOnly = True
        dgvAccountData.Columns(_colDescription).Width = 200
        dgvAccountData.Columns(_colDescription).ReadOnly = False
        dgvAccountData.Columns(_colIsDemoAccount).Width = 80
        dgvAccountData.Columns(_colIsDemoAccount).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvAccountData.Columns(_colIsDemoAccount).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvAccountData.Columns(_colIsDemoAccount).ReadOnly = True
        dgvAccountData.Columns(_colCurrency).Width = 100
        dgvAccountData.Columns(_colCurrency).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvAccountData.Columns(_colCurrency).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvAccountData.Columns(_colCurrency).ReadOnly = True
        dgvAccountData.Columns(_colApiKey).Width = 360
        dgvAccountData.Columns(_colApiKey).ReadOnly = False
        dgvAccountData.Columns(_colApiKey).HeaderText = "API-Key"
        dgvAccountData.Columns(_colApiKey).ReadOnly = True
        dgvAccountData.Columns(_colApiUser).Width = 140
        dgvAccountData.Columns(_colApiUser).ReadOnly = False
        dgvAccountData.Columns(_colApiUser).HeaderText = "API-User"
        dgvAccountData.Columns(_colApiUser).ReadOnly = True
        dgvAccountData.Columns(_colApiPassword).Visible = False
        dgvAccountData.Columns(_colDeleteButtonText).Visible = False

        ' Trash has no column-wide image, because each row gets Trash or NoImage in the loop
        ' below. Edit, MoveUp, MoveDown and Api set a column Image shown in their rows, while
        ' Toggle gets its image per row.
        Dim TrashColumn As New DataGridViewImageColumn
        TrashColumn.Name = "TrashColumn"
        TrashColumn.Width = 60
        TrashColumn.HeaderText = "Delete"
        TrashColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        TrashColumn.ValuesAreIcons = False
        dgvAccountData.Columns.Add(TrashColumn)


        Dim EditCommand As New DataGridViewImageColumn
        EditCommand.HeaderText = "Edit"
        EditCommand.Name = "EditButton"
        EditCommand.Width = 60
        EditCommand.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        EditCommand.ValuesAreIcons = False
        EditCommand.Image = New Bitmap(My.Resources.Edit)
        dgvAccountData.Columns.Add(EditCommand)

        Dim MoveUp As New DataGridViewImageColumn
        MoveUp.Width = 50
        MoveUp.Name = "MoveUp"
        MoveUp.HeaderText = ""
        MoveUp.ValuesAreIcons = False
        MoveUp.Image = New Bitmap(My.Resources.MoveUp)
        dgvAccountData.Columns.Add(MoveUp)

        Dim MoveDown As New DataGridViewImageColumn
        MoveDown.Width = 50
        MoveDown.Name = "MoveDown"
        MoveDown.HeaderText = ""
        MoveDown.ValuesAreIcons = False
        MoveDown.Image = New Bitmap(My.Resources.MoveDown)
        dgvAccountData.Columns.Add(MoveDown)

        Dim ApiColumn As New DataGridViewImageColumn
        ApiColumn.Name = "ApiColumn"
        ApiColumn.Width = 60
        ApiColumn.HeaderText = "API"
        ApiColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        ApiColumn.ValuesAreIcons = False
        ApiColumn.Image = New Bitmap(My.Resources.ApiKey)
        dgvAccountData.Columns.Add(ApiColumn)

        Dim ToggleColumn As New DataGridViewImageColumn
        ToggleColumn.Name = "ApiServiceToggle"
        ToggleColumn.Width = 80
        ToggleColumn.HeaderText = "Auto-Load"
        ToggleColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        ToggleColumn.ValuesAreIcons = False
        dgvAccountData.Columns.Add(ToggleColumn)

        dgvAccountData.Columns(_colApiServiceActive).Visible = False
        dgvAccountData.Columns(_colApiLastSyncronized).Visible = False

        ' Per-row images: rows whose hidden text is Delete get the trash icon and others NoImage,
        ' which matches the rows CellClick lets through for deletion. A ServiceActive value of 0
        ' shows OFF, and any other value shows ON.
        For Each Row As DataGridViewRow In dgvAccountData.Rows
            If dgvAccountData.Rows(Row.Index).Cells(_colDeleteButtonText).Value = "Delete" Then
                dgvAccountData.Rows(Row.Index).Cells(_colTrashImage).Value = New Bitmap(My.Resources.Trash)
            Else
                dgvAccountData.Rows(Row.Index).Cells(_colTrashImage).Value = New Bitmap(My.Resources.NoImage)
            End If
            If dgvAccountData.Rows(Row.Index).Cells(_colApiServiceActive).Value = 0 Then
                dgvAccountData.Rows(Row.Index).Cells(_colApiToggle).Value = New Bitmap(My.Resources.ToggleOFF)
            Else
                dgvAccountData.Rows(Row.Index).Cells(_colApiToggle).Value = New Bitmap(My.Resources.ToggleON)
            End If
        Next
        ' The first row's MoveUp and the last row's MoveDown show a blank image. With a single
        ' row, both blanks fall on that same row.
        If dgvAccountData.RowCount > 0 Then
            dgvAccountData.Rows(0).Cells(_colMoveUp).Value = New Bitmap(My.Resources.NoImage)
            dgvAccountData.Rows(dgvAccountData.Rows.Count - 1).Cells(_colMoveDown).Value = New Bitmap(My.Resources.NoImage)
        End If
        ' Visual order: move arrows first, then ID, name, description with its edit icon, type,
        ' currency, delete, API data and the toggle.
        With dgvAccountData
            .Columns(_colMoveUp).DisplayIndex = 0
            .Columns(_colMoveDown).DisplayIndex = 1
            .Columns(_colAccountID).DisplayIndex = 2
            .Columns(_colAccount).DisplayIndex = 3
            .Columns(_colDescription).DisplayIndex = 4
            .Columns(_colEditImage).DisplayIndex = 5
            .Columns(_colIsDemoAccount).DisplayIndex = 6
            .Columns(_colCurrency).DisplayIndex = 7
            .Columns(_colDeleteButtonText).DisplayIndex = 8
            .Columns(_colTrashImage).DisplayIndex = 9
            .Columns(_colApiKey).DisplayIndex = 10
            .Columns(_colApiUser).DisplayIndex = 11
            .Columns(_colApiImage).DisplayIndex = 12
            .Columns(_colApiToggle).DisplayIndex = 13
        End With


        ' Header visual styles are switched off so the light blue back colour is actually drawn.
        dgvAccountData.EnableHeadersVisualStyles = False
        dgvAccountData.ColumnHeadersDefaultCellStyle.BackColor = Color.LightBlue
        dgvAccountData.RowHeadersDefaultCellStyle.BackColor = Color.LightBlue
    End Sub
    ''' <summary>
    ''' Selects the row whose ID equals _AccountID and clears the selection on every other row.
    ''' </summary>
    Private Sub SelectDgvRowFromAccountID()
        For Each Row As DataGridViewRow In dgvAccountData.Rows
            If Row.Cells(_colAccountID).Value = _AccountID Then
                Row.Selected = True
            Else
                Row.Selected = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Skipped while RetrieveData rebuilds the grid. It highlights the description cell of the row
    ''' being edited and keeps that cell's current text for CellEndEdit.
    ''' </summary>
    Private Sub dgvAccountData_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles dgvAccountData.CellBeginEdit
        If _HandleCellBeginEdit Then
            dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).Style.BackColor = _CellSelectedBackColor
            dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).Style.ForeColor = _CellSelectedForeColor
            _OriginalAccountDescription = dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).FormattedValue
        End If
    End Sub
    ''' <summary>
    ''' Restores the colours and saves only when the description differs from the text kept at
    ''' begin-edit. On a failed save the cell is set back; for example, renaming Main to Test with
    ''' the database rejecting it returns the cell to Main.
    ''' </summary>
    Private Sub dgvAccountData_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvAccountData.CellEndEdit
        If _HandleCellBeginEdit Then
            dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).Style.BackColor = _CellBackColor
            dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).Style.ForeColor = _CellForeColor
            If dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).FormattedValue <> _OriginalAccountDescription Then
                TELLERO.Startup.Programm.MyAppLog.WriteLine($"Save changes from Cell ({e.RowIndex}/{e.ColumnIndex}) to Account-Table.  ID: {dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).FormattedValue} Value: {dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).FormattedValue}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                Using MyConnection As New ConnectionController(TELLERO.Startup.Programm.MyAppLog, TELLERO.Startup.Programm.MyAppSettings)
                    MyConnection.ConnectToSqlServer()
                    MyConnection.UpdateAccountName(CInt(dgvAccountData.Rows(e.RowIndex).Cells(_colAccountID).FormattedValue), dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).FormattedValue)
                    If MyConnection.HasError Then
                        TELLERO.Startup.Programm.MyAppLog.WriteLine($"Save changes to Account-Table failed. {MyConnection.ErrorMessage}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
                        MessageBox.Show($"Save Description failed. See Application-Log for details.{vbCrLf}{MyConnection.ErrorMessage}", "Description", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dgvAccountData.Rows(e.RowIndex).Cells(_colDescription).Value = _OriginalAccountDescription
                    End If
                End Using
            End If
        End If
    End Sub

    Private Sub btnAddFirewallRule_Click(sender As Object, e As EventArgs) Handles btnAddFirewallRule.Click
        Dim ipAddress As String = ApplicationConstants.ExternalIpAddress
        Dim connectionString = "Server=tcp:sql-server.example,1433;Initial Catalog=master;Persist Security Info=False;" &
                               "User ID=<DB-USER>;Password=<DB-PASSWORD>;MultipleActiveResultSets=False;Encrypt=True;TrustServerCertificate=False;Connection Timeout=30;"

        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()

                Dim ruleName As String = "ClientIPAddress_" & Replace(ipAddress, ".", "_")

                Dim commandText As String = "EXEC sp_set_firewall_rule @name, @start_ip_address, @end_ip_address;"

                Using command As New SqlCommand(commandText, connection)
                    command.Parameters.AddWithValue("@name", ruleName)
                    command.Parameters.AddWithValue("@start_ip_address", ipAddress)
                    command.Parameters.AddWithValue("@end_ip_address", ipAddress)
                    command.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            TELLERO.Startup.Programm.MyAppLog.WriteLine($"Add Firewall Rule failed: {ex.Message}", Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            MessageBox.Show($"Error adding the firewall rule: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Validated runs only after Validating passed, so the text is all digits and at most 360. A
    ''' differing value is saved at once, and the restart notice is shown because the new value is
    ''' not yet in effect.
    ''' </summary>
    Private Sub txtIntervall_Validated(sender As Object, e As EventArgs) Handles txtIntervall.Validated
        If CDbl(txtIntervall.Text) <> TELLERO.Startup.Programm.MyAppSettings.ServiceOperationIntervall Then
            TELLERO.Startup.Programm.MyAppSettings.ServiceOperationIntervall = CInt(txtIntervall.Text)
            TELLERO.Startup.Programm.MyAppSettings.SaveApplicationSettings()
            lblRestartRequired.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' The time text is stored exactly as typed, already checked to be HH:mm:ss and before the
    ''' Until value.
    ''' </summary>
    Private Sub txtOperationalFrom_Validated(sender As Object, e As EventArgs) Handles txtOperationalFrom.Validated
        If txtOperationalFrom.Text <> TELLERO.Startup.Programm.MyAppSettings.ServiceOperationStart Then
            TELLERO.Startup.Programm.MyAppSettings.ServiceOperationStart = txtOperationalFrom.Text
            TELLERO.Startup.Programm.MyAppSettings.SaveApplicationSettings()
            lblRestartRequired.Visible = True
        End If
    End Sub
    Private Sub txtOperationalUntil_Validated(sender As Object, e As EventArgs) Handles txtOperationalUntil.Validated
        If txtOperationalUntil.Text <> TELLERO.Startup.Programm.MyAppSettings.ServiceOperationEnd Then
            TELLERO.Startup.Programm.MyAppSettings.ServiceOperationEnd = txtOperationalUntil.Text
            TELLERO.Startup.Programm.MyAppSettings.SaveApplicationSettings()
            lblRestartRequired.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Accepts digits only, up to 360, and an empty box fails isValid. Cancelling keeps focus in
    ''' the box, and the red colour and error icon stay until the value is valid. Clear removes the
    ''' errors of every control on erpSyncValues, not only this one.
    ''' </summary>
    Private Sub txtIntervall_Validating(sender As Object, e As CancelEventArgs) Handles txtIntervall.Validating
        If Not isValid(CType(sender, TextBox).Text, "Number") Then
            e.Cancel = True
            CType(sender, TextBox).BackColor = Color.Red
            erpSyncValues.SetError(CType(sender, TextBox), "Intervall must be numeric")
        ElseIf CInt(CType(sender, TextBox).Text) > 360 Then
            e.Cancel = True
            CType(sender, TextBox).BackColor = Color.Red
            erpSyncValues.SetError(CType(sender, TextBox), "Intervall must be less or equal than 360")
        Else
            CType(sender, TextBox).BackColor = SystemColors.Window
            erpSyncValues.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Three checks run in order: digits and colons only, then exact 24-hour HH:mm:ss, then From
    ''' earlier than Until. For example, 8:00 passes the character check but fails the exact parse,
    ''' and From 18:00:00 with Until 08:00:00 fails the order check.
    ''' </summary>
    Private Sub txtOperationalFrom_Validating(sender As Object, e As CancelEventArgs) Handles txtOperationalFrom.Validating
        Dim testValue As DateTime
        If Not isValid(CType(sender, TextBox).Text, "Time") Then
            e.Cancel = True
            CType(sender, TextBox).BackColor = Color.Red
            erpSyncValues.SetError(CType(sender, TextBox), "Operation From must be a time-value.")
        ElseIf Not DateTime.TryParseExact(CType(sender, TextBox).Text, "HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, testValue) Then
            e.Cancel = True
            CType(sender, TextBox).BackColor = Color.Red
            erpSyncValues.SetError(CType(sender, TextBox), "Operation From must be a time-value.")
        ElseIf DateTime.ParseExact(txtOperationalFrom.Text, "HH:mm:ss", CultureInfo.InvariantCulture) >= DateTime.ParseExact(txtOperationalUntil.Text, "HH:mm:ss", CultureInfo.InvariantCulture) Then
            e.Cancel = True
            CType(sender, TextBox).BackColor = Color.Red
            erpSyncValues.SetError(CType(sender, TextBox), "Operation From time must be before Operation Until time.")
        Else
            CType(sender, TextBox).BackColor = SystemColors.Window
            erpSyncValues.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the From check, run on the Until box with the same three steps and the same
    ''' From-before-Until comparison.
    ''' </summary>
    Private Sub txtOperationalUntil_Validating(sender As Object, e As CancelEventArgs) Handles txtOperationalUntil.Validating
        Dim testValue As DateTime
        If Not isValid(CType(sender, TextBox).Text, "Time") Then
            e.Cancel = True
            CType(sender, TextBox).BackColor = Color.Red
            erpSyncValues.SetError(CType(sender, TextBox), "Operation Until must be a time-value.")
        ElseIf Not DateTime.TryParseExact(CType(sender, TextBox).Text, "HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, testValue) Then
            e.Cancel = True
            CType(sender, TextBox).BackColor = Color.Red
            erpSyncValues.SetError(CType(sender, TextBox), "Operation Until must be a time-value.")
        ElseIf DateTime.ParseExact(txtOperationalFrom.Text, "HH:mm:ss", CultureInfo.InvariantCulture) >= DateTime.ParseExact(txtOperationalUntil.Text, "HH:mm:ss", CultureInfo.InvariantCulture) Then
            e.Cancel = True
            CType(sender, TextBox).BackColor = Color.Red
            erpSyncValues.SetError(CType(sender, TextBox), "Operation Until time must be after Operation From time.")
        Else
            CType(sender, TextBox).BackColor = SystemColors.Window
            erpSyncValues.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Empty input starts out invalid. Number accepts only character codes 48 to 57, the digits 0
    ''' to 9, and Time also allows 58, the colon. Any other CheckType returns False, so 12:30:00
    ''' passes Time but fails Number.
    ''' </summary>
    Private Function isValid(InputValue As String, CheckType As String) As Boolean
        Dim isValidErr As Boolean = InputValue = ""
        Select Case CheckType
            Case "Number"
                For i = 1 To InputValue.Length
                    If Asc(Mid(InputValue, i, 1)) < 48 OrElse Asc(Mid(InputValue, i, 1)) > 57 Then
                        isValidErr = True
                        Exit For
                    End If
                Next
                Return Not isValidErr
            Case "Time"
                For i = 1 To InputValue.Length
                    If Asc(Mid(InputValue, i, 1)) < 48 OrElse Asc(Mid(InputValue, i, 1)) > 58 Then
                        isValidErr = True
                        Exit For
                    End If
                Next
                Return Not isValidErr
            Case Else
                Return False
        End Select
    End Function


    ''' <summary>
    ''' Masks the password column: a blank or whitespace value displays as empty, and anything else
    ''' displays as ***. Only the displayed text changes; the cell value passed to EditApiSettings
    ''' keeps the real password.
    ''' </summary>
    Private Sub dgvAccountData_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvAccountData.CellFormatting
        If e.ColumnIndex = _colApiPassword Then
            If String.IsNullOrEmpty(e.Value.trim) Then
                e.Value = ""
            Else
                e.Value = "***"
            End If
        End If
    End Sub
End Class
