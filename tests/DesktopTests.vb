Imports CfdDataLoaderSys.AppController
Imports CfdDataLoaderSys.BusinessLogic
Imports TELLERO
Imports TELLERO.Startup

''' <summary>
''' The desktop's start as Programm.Main runs it (update check against the stand-in, then the
''' application context that picks the form), with the start parameters the updater hands on.
''' </summary>
Public Class DesktopTests

    ''' <summary>
    ''' Runs the desktop in one start mode; Work gets the shown form, then it is closed like a user closes it.
    ''' A form that should close by itself is left alone for 30 seconds, and is returned only if it did not.
    ''' </summary>
    Private Function RunDesktop(ByVal Mode As String, ByVal StartFile As String, Optional ByVal Work As Action(Of Form) = Nothing, Optional ByVal ClosesByItself As Boolean = False) As Form
        ' Same order as the desktop's own start: paths, start parameters, log, then the update
        ' check. The forms read IsUpdateRequired while loading, so the check must finish before
        ' Application.Run.
        Programm.MyAppPathObject = New ApplicationPfade
        ' The arguments are the program name, "DESKTOP", the start mode and the file, as the
        ' updater hands them on.
        Programm.MyStartupParams = New ApplicationStartupParams({"CfdDataLoader.exe", "DESKTOP", Mode, StartFile})
        Programm.MyAppLog = New ApplicationTraceListener(Programm.MyAppPathObject.UserAppSessionLogFilename, "CfdDataLoaderLog")
        Programm.MySoftwareUpdate = New SoftwareUpdateController(Programm.MyAppPathObject, Programm.MyAppLog)
        Programm.MySoftwareUpdate.CheckUpdateReqired()
        Dim Shown As Form = Nothing
        Dim Failure As Exception = Nothing
        ' A Windows Forms timer ticks on the UI thread inside Application.Run's message loop, so
        ' its handler can reach the shown form directly.
        Dim User As New Timer With {.Interval = 200}
        Dim Deadline As Date = Date.Now.AddSeconds(30)
        AddHandler User.Tick, Sub()
                                  ' For a form that should close by itself, ticks do nothing until
                                  ' the deadline passes, giving the form its 30 seconds.
                                  If ClosesByItself AndAlso Date.Now < Deadline Then Exit Sub
                                  ' No open form after the deadline means the form closed but the
                                  ' loop kept running. ExitThread ends Application.Run, and the
                                  ' failure is thrown after it returns.
                                  If Application.OpenForms.Count = 0 AndAlso Date.Now > Deadline Then
                                      Failure = New TimeoutException("The form has closed, but the message loop goes on.")
                                      Application.ExitThread()
                                  End If
                                  ' Before the form is shown there is nothing to do, so the
                                  ' handler waits for a later tick.
                                  If Application.OpenForms.Count = 0 Then Exit Sub
                                  ' The timer stops before Work runs, so Work runs only once.
                                  User.Stop()
                                  Shown = Application.OpenForms(0)
                                  ' An exception thrown inside a tick would go into the message
                                  ' loop. Here it is stored and rethrown after Run returns, with
                                  ' "In the form: " in front of its message.
                                  Try
                                      If Work IsNot Nothing Then Work(Shown)
                                  Catch ex As Exception
                                      Failure = ex
                                  End Try
                                  ' Mono validates every box when a form closes: EditConfig's schedule boxes are filled on the Service tab.
                                  If TypeOf Shown Is EditConfig Then Ctl(Of TabControl)(Shown, "tbMain").SelectedIndex = 1
                                  ' Work may already have closed the form, for example through a
                                  ' button, so it is closed only if it is still undisposed.
                                  If Not Shown.IsDisposed Then Shown.Close()
                              End Sub
        User.Start()
        ' MyApplicationContext picks the form from MyStartupParams, and Run returns once that
        ' context ends.
        Application.Run(New MyApplicationContext)
        User.Dispose()
        If Failure IsNot Nothing Then Throw New Exception("In the form: " & Failure.Message, Failure)
        ' Shown stays Nothing when a self-closing form closed before the deadline and the loop
        ' ended with it, because no tick ever reached the assignment.
        Return Shown
    End Function

    ''' <summary>A control of a form, as the user sees it.</summary>
    Private Function Ctl(Of T)(ByVal Owner As Form, ByVal Name As String) As T
        ' The control is looked up as an instance property by name, public or not. An unknown name
        ' makes GetProperty return Nothing, and GetValue then throws.
        Return CType(Owner.GetType().GetProperty(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(Owner), T)
    End Function

    <Fact>
    Public Sub EachStartModeShowsItsForm()
        StubSettings()
        ' An empty mode shows EditConfig, the same as "EditConfig", and "ApiTesting" shows
        ' PriceDownload.
        Assert.IsType(Of EditConfig)(RunDesktop("", ""))
        Assert.IsType(Of EditConfig)(RunDesktop("EditConfig", ""))
        Assert.IsType(Of PriceDownload)(RunDesktop("ApiTesting", ""))
        ' PrepareTV and View are given a file, because their forms read the start file.
        Assert.IsType(Of PreapareTradingViewChartData)(RunDesktop("PrepareTV", WriteChartExport("FirstRate_ES_1.csv", 2)))
        Assert.IsType(Of ViewTransactions)(RunDesktop("View", WriteTransactionExport("TransactionHistory-ABC12-view.csv", "V1")))
    End Sub

    <Fact>
    Public Sub ViewShowsTheExportOrWhyItCannot()
        StubSettings()
        RunDesktop("View", WriteTransactionExport("TransactionHistory-ABC12-view.csv", "V1", "V2", "V3"),
                   Sub(Form)
                       Dim Grid As DataGridView = Ctl(Of DataGridView)(Form, "dgvTransactions")
                       ' Three references give three rows, and column 6 holds the Reference value
                       ' of each row.
                       Assert.Equal(3, Grid.Rows.Count)
                       Assert.Equal("Reference", Grid.Columns(6).HeaderText)
                       Assert.Equal("V3", Grid.Rows(2).Cells(6).Value)
                   End Sub)
        ' A chart export's name fails the transactions file name check, so the grid stays empty
        ' and the label gives the reason.
        RunDesktop("View", WriteChartExport("IG_DAX_5.csv", 3),
                   Sub(Form)
                       Assert.Equal(0, Ctl(Of DataGridView)(Form, "dgvTransactions").Rows.Count)
                       Assert.StartsWith("This file is not a IG-TransactionHistroy file", Ctl(Of Label)(Form, "lblMessage").Text)
                   End Sub)
        ' "TransactionHistory.csv" has no account part after the prefix, so it is rejected the
        ' same way.
        RunDesktop("View", WriteTransactionExport("TransactionHistory.csv", "V1"),
                   Sub(Form) Assert.StartsWith("This file is not a IG-TransactionHistroy file", Ctl(Of Label)(Form, "lblMessage").Text))
    End Sub

    <Fact>
    Public Sub WindowOfTheFormIsSavedOnExit()
        StubSettings()
        ' The window is changed in Work and saved when the form closes. It is stored under the
        ' form's name, PriceDownload, not under the mode name ApiTesting.
        RunDesktop("ApiTesting", "", Sub(Form)
                                         Form.Location = New Point(210, 220)
                                         Form.Size = New Size(900, 700)
                                     End Sub)
        ' A new settings object reads the file, so equal values here prove the save on exit.
        Dim Saved As New ApplicationSettings(NewLog(), New ApplicationPfade)
        Saved.Context = "PriceDownload"
        Assert.Equal(New Point(210, 220), Saved.MainFormLocation)
        Assert.Equal(New Size(900, 700), Saved.MainFormSize)
    End Sub

    <Fact>
    Public Sub ServiceScheduleIsCheckedThenSaved()
        StubSettings()
        RunDesktop("EditConfig", "", Sub(Form)
                                         Ctl(Of TabControl)(Form, "tbMain").SelectedIndex = 1
                                         ' 400 is rejected, an empty box is rejected, and 45 is
                                         ' accepted. A start of 23:30:00 after the 23:00:00 end is
                                         ' rejected, while 07:15:00 passes.
                                         Ctl(Of TextBox)(Form, "txtIntervall").Text = "400"
                                         Assert.False(Form.ValidateChildren())
                                         Ctl(Of TextBox)(Form, "txtIntervall").Text = ""
                                         Assert.False(Form.ValidateChildren())
                                         Ctl(Of TextBox)(Form, "txtIntervall").Text = "45"
                                         Ctl(Of TextBox)(Form, "txtOperationalFrom").Text = "23:30:00"
                                         Assert.False(Form.ValidateChildren())
                                         Ctl(Of TextBox)(Form, "txtOperationalFrom").Text = "07:15:00"
                                         Assert.True(Form.ValidateChildren())
                                     End Sub)
        ' The checked values are saved when the form closes. The end time was never touched and
        ' keeps its default.
        Dim Saved As New ApplicationSettings(NewLog(), New ApplicationPfade)
        Assert.Equal(45, Saved.ServiceOperationIntervall)
        Assert.Equal("07:15:00", Saved.ServiceOperationStart)
        Assert.Equal("23:00:00", Saved.ServiceOperationEnd)
    End Sub

    <Fact>
    Public Sub LogTabShowsTheApplicationLog()
        StubSettings()
        RunDesktop("EditConfig", "", Sub(Form)
                                         Ctl(Of TabControl)(Form, "tbMain").SelectedIndex = 2
                                         Ctl(Of RadioButton)(Form, "rbShowApplicationLog").Checked = True
                                         ' The log tab shows the session log. Its startup entry
                                         ' holds the address the IP echo service answered for
                                         ' ExternalIpAddress.
                                         Assert.Contains("(StartUp) : External IP-Address: 127.0.0.1", Ctl(Of RichTextBox)(Form, "rtbLogContent").Text)
                                     End Sub)
    End Sub

    ''' <summary>After the sync, the account's history since then is a single page.</summary>
    <Fact>
    Public Sub ServiceSimImportsTheApiAccountsAndTheHistoryReadsItsPages()
        StubSettings("trader@example.test", "TK4Q9ZP2LM")
        ' btnService runs one service pass, which must add exactly one API import on the backend.
        Dim ImportsBefore As Integer = ApiImports()
        RunDesktop("ApiTesting", "", Sub(Form) Ctl(Of Button)(Form, "btnService").PerformClick())
        Assert.Equal(ImportsBefore + 1, ApiImports())
        RunDesktop("ApiTesting", "", Sub(Form)
                                         ' Login must come before the history request. After the
                                         ' sync, the history holds one page.
                                         Ctl(Of Button)(Form, "btnLogin").PerformClick()
                                         Ctl(Of Button)(Form, "btnAccountHistory").PerformClick()
                                         Assert.Contains("page: 1 out of 1 pages", Ctl(Of Label)(Form, "lblAccountHistoryStatus").Text)
                                         Assert.DoesNotContain("page: 2", Ctl(Of Label)(Form, "lblAccountHistoryStatus").Text)
                                     End Sub)
    End Sub

    <Fact>
    Public Sub UploadModeUploadsTheExportAndClosesByItself()
        StubSettings("trader@example.test", "TK4Q9ZP2LM")
        Dim Export As String = WriteTransactionExport("TransactionHistory-XYZ99-desktop.csv", "D1", "D2")
        ' Null means the upload form closed by itself before the deadline. The export is then
        ' deleted, and its two references are in XYZ99.
        Assert.Null(RunDesktop("Upload", Export, ClosesByItself:=True))
        Assert.False(File.Exists(Export))
        Assert.Equal(2, BackendData()("transactions").Count(Function(t) CStr(t("Account")) = "XYZ99" AndAlso CStr(t("Reference")).StartsWith("D")))
    End Sub

    <Fact>
    Public Sub PrepareTVStoresTheMappingAndRenamesTheFile()
        StubSettings()
        Dim Export As String = WriteChartExport("IG_US500_5.csv", 2)
        RunDesktop("PrepareTV", Export, Sub(Form)
                                            ' IG_US500_5 already has a mapping, so the form is
                                            ' ready at once and only the index name is changed.
                                            Assert.Equal("Ready for Prepare. Go ahead.", Ctl(Of Label)(Form, "lblResult").Text)
                                            Ctl(Of TextBox)(Form, "txtIndexName").Text = "SPX"
                                            Ctl(Of Button)(Form, "btnPrepare").PerformClick()
                                        End Sub)
        Assert.False(File.Exists(Export))
        ' The prepared file gets the "TradingView_" prefix in the export's own folder, and the
        ' export is gone.
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(Export), "TradingView_IG_US500_5.csv")))
        Assert.Equal("SPX", CStr(BackendData()("mappings")("IG_US500_5")("IndexName")))
    End Sub

    ''' <summary>
    ''' An unknown instrument, in a folder whose name holds the prefix, next to the prepared file of an
    ''' earlier export: every value is asked for, and the earlier file stays as it is.
    ''' </summary>
    <Fact>
    Public Sub PrepareTVAsksForEveryValueAndKeepsAnEarlierPreparedFile()
        StubSettings()
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(New ApplicationPfade().TransactionsDownloadPath, "TradingView exports")).FullName
        Dim Export As String = Path.Combine(Folder, "FirstRate_YM_5.csv")
        File.Copy(WriteChartExport("FirstRate_YM_5.csv", 2), Export, True)
        Dim Prepared As String = Path.Combine(Folder, "TradingView_FirstRate_YM_5.csv")
        File.WriteAllText(Prepared, "earlier")
        RunDesktop("PrepareTV", Export, Sub(Form)
                                            Assert.Equal("This instrument is not yet known. Please enter its values.", Ctl(Of Label)(Form, "lblResult").Text)
                                            ' The Validated event of each box, as leaving it raises it.
                                            Dim Leave = Sub(Box As TextBox, Value As String)
                                                            Box.Text = Value
                                                            ' OnValidated is protected, so it is called through
                                                            ' reflection. This raises Validated without any
                                                            ' focus change.
                                                            GetType(Control).GetMethod("OnValidated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Box, {EventArgs.Empty})
                                                        End Sub
                                            Leave(Ctl(Of TextBox)(Form, "txtInstrumentName"), "Mini Dow")
                                            ' Prepare stays disabled until all five values are
                                            ' given.
                                            Assert.False(Ctl(Of Button)(Form, "btnPrepare").Enabled)
                                            Leave(Ctl(Of TextBox)(Form, "txtStockExchange"), "CBOT")
                                            Leave(Ctl(Of TextBox)(Form, "txtIndexName"), "YM")
                                            Leave(Ctl(Of TextBox)(Form, "txtRegularTradingStart"), "15:30:00")
                                            Leave(Ctl(Of TextBox)(Form, "txtRegularTradingEnd"), "22:00:00")
                                            Assert.True(Ctl(Of Button)(Form, "btnPrepare").Enabled)
                                            Ctl(Of Button)(Form, "btnPrepare").PerformClick()
                                            Assert.StartsWith("The file could not be renamed.", Ctl(Of Label)(Form, "lblResult").Text)
                                        End Sub)
        Assert.True(File.Exists(Export))
        Assert.Equal("earlier", File.ReadAllText(Prepared))
        Assert.Equal("YM", CStr(BackendData()("mappings")("FirstRate_YM_5")("IndexName")))
    End Sub

    <Fact>
    Public Sub RegistrationByMailedToken()
        StubSettings()
        ' Mails sent by the program are written as .eml files into the folder named by
        ' CFD_MAIL_FOLDER.
        Dim MailFolder As String = Environment.GetEnvironmentVariable("CFD_MAIL_FOLDER")
        ' Every 300 ms this closes each open form other than EditConfig, so the message boxes the
        ' buttons raise do not block Work. It ticks only while a message loop runs.
        Dim MessageBoxCloser As New Timer With {.Interval = 300}
        AddHandler MessageBoxCloser.Tick, Sub()
                                              For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList
                                                  If Not TypeOf Open Is EditConfig Then Open.Close()
                                              Next
                                          End Sub
        MessageBoxCloser.Start()
        RunDesktop("EditConfig", "", Sub(Form)
                                         Ctl(Of TextBox)(Form, "txtUserEmailAddress").Text = "nobody@example.test"
                                         Ctl(Of Button)(Form, "btnRequest").PerformClick()
                                         Assert.Contains("Unknown UserEmailAddress", Ctl(Of Label)(Form, "lblErrorMessage").Text)

                                         Ctl(Of TextBox)(Form, "txtUserEmailAddress").Text = "trader@example.test"
                                         Ctl(Of Button)(Form, "btnRequest").PerformClick()
                                         ' Max takes the greatest path, in string order, among the
                                         ' mails to this address.
                                         Dim Mail As String = File.ReadAllText(Directory.GetFiles(MailFolder, "*trader@example.test.eml").Max)
                                         Assert.Contains("This is your Token: TK4Q9ZP2LM", Mail)
                                         ' After the token is requested, the status stored in the
                                         ' running settings is TokenSent.
                                         Assert.Equal("TokenSent", New EncryptionServices(Key).DecryptData(Programm.MyAppSettings.RegistrationStatus))

                                         Ctl(Of TextBox)(Form, "txtToken").Text = "TK4Q9ZP2LM"
                                         Ctl(Of Button)(Form, "btnRegister").PerformClick()
                                         ' Registering loads the user's two accounts into the
                                         ' grid.
                                         Assert.Equal(2, Ctl(Of DataGridView)(Form, "dgvAccountData").Rows.Count)
                                     End Sub)
        MessageBoxCloser.Dispose()
        ' Read from the file, the status is Registered and the address is stored encrypted with
        ' Key.
        Dim Saved As New ApplicationSettings(NewLog(), New ApplicationPfade)
        Assert.Equal("Registered", New EncryptionServices(Key).DecryptData(Saved.RegistrationStatus))
        Assert.Equal("trader@example.test", New EncryptionServices(Key).DecryptData(Saved.UserEmailAddress))
    End Sub

End Class
