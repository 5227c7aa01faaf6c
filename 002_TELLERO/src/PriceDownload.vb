' A form that drives an ApiController. On load it fills an account combo box, and its buttons log
' the selected account in and out, page through price and transaction-history downloads, and run a
' service-style pass over all accounts. A single controller created at load is shared by every
' handler except the service pass. State left by one click, such as the date window, page counters
' and downloaded transactions, is therefore still there for the next.
Imports CfdDataLoaderSys.BusinessLogic

Public Class PriceDownload
    ''' <summary>
    ''' Page number for the next Get call. Each download resets it to 1, and the paging loop raises
    ''' it by one per request.
    ''' </summary>
    Private _RequestedPage As Integer
    ''' <summary>
    ''' Created in Load, so any handler that runs before Load would find it Nothing.
    ''' </summary>
    Private _ApiCtrl As ApiController

    Private Sub PriceDownload_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        _ApiCtrl = New ApiController(Startup.Programm.MyAppLog, Startup.Programm.MyAppSettings)

        _ApiCtrl.DownloadTimeFrame = "5"
        _ApiCtrl.DownloadEpic = "IX.D.SMI.IFD.IP"

        ' GetAccounts fills Accounts, which is then bound to the combo box. The selected value is
        ' AccountID and the shown text is the property named "DisplayMember".
        _ApiCtrl.GetAccounts()

        cboAccounts.DataSource = _ApiCtrl.Accounts
        cboAccounts.DisplayMember = "DisplayMember"
        cboAccounts.ValueMember = "AccountID"
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        ' Finds the controller's own AccountData whose AccountID matches the selected item. First
        ' throws if no entry matches.
        Dim Account = _ApiCtrl.Accounts.Where(Function(acct) acct.AccountID = DirectCast(cboAccounts.SelectedItem, BO.AccountData).AccountID).First()
        _ApiCtrl.DoLogin(Account)
        ' The status label turns red on error and otherwise goes back to the default control
        ' colour. Either way its text shows LoginStatus.
        If _ApiCtrl.HasError = True Then
            lblAccountAccessStatus.BackColor = Color.Red
        Else
            lblAccountAccessStatus.BackColor = System.Drawing.SystemColors.Control
        End If

        lblAccountAccessStatus.Text = _ApiCtrl.LoginStatus
    End Sub

    Private Sub btnLogout_Click(sender As Object, e As EventArgs) Handles btnLogout.Click
        _ApiCtrl.DoLogout()
        If _ApiCtrl.HasError = True Then
            lblAccountAccessStatus.BackColor = Color.Red
        Else
            lblAccountAccessStatus.BackColor = System.Drawing.SystemColors.Control
        End If

        lblAccountAccessStatus.Text = _ApiCtrl.LogoutStatus
    End Sub

    Private Sub btnDownloadPrices_Click(sender As Object, e As EventArgs) Handles btnDownloadPrices.Click
        ' DownloadFromDate and DownloadUptoDate are shared with the history download, which
        ' overwrites them, so the price window is set for each price download.
        _ApiCtrl.DownloadFromDate = "2024-03-28T08:00:00"   'works only for Amex March
        _ApiCtrl.DownloadUptoDate = "2024-03-28T09:00:00"   'works

        _RequestedPage = 1

        ' Page 1 is fetched first so that TotalPages is known. The loop then requests the
        ' following pages until DownloadedPage equals TotalPages. For example, with TotalPages 3
        ' the requests are pages 1, 2 and 3.
        _ApiCtrl.GetSmiCashPrices(_RequestedPage)

        Do While _ApiCtrl.DownloadedPage <> _ApiCtrl.TotalPages
            _RequestedPage += 1
            _ApiCtrl.GetSmiCashPrices(_RequestedPage)
        Loop

        lblDownloadStatus.Text = $"Status: {_ApiCtrl.DownloadStatus}{vbNewLine}Anzahl importierter Preise: {_ApiCtrl.DownloadedPricesCount}"

    End Sub


    Private Sub btnAccountHistory_Click(sender As Object, e As EventArgs) Handles btnAccountHistory.Click
        Dim Account = _ApiCtrl.Accounts.Where(Function(acct) acct.AccountID = DirectCast(cboAccounts.SelectedItem, BO.AccountData).AccountID).First()
        ' The window runs from the account's ApiLastSynchronized to the current time, with both
        ' converted by ConvertSqlDatetimeToIgDatetime.
        _ApiCtrl.DownloadFromDate = _ApiCtrl.ConvertSqlDatetimeToIgDatetime(Account.ApiLastSynchronized)
        _ApiCtrl.DownloadUptoDate = _ApiCtrl.ConvertSqlDatetimeToIgDatetime(DateTime.Now)

        ' Cleared here so that each page can append one status or error line.
        lblAccountHistoryStatus.Text = ""
        _RequestedPage = 1
        _ApiCtrl.GetTransactionHistory(_RequestedPage)

        If _ApiCtrl.HasError = True Then
            lblAccountHistoryStatus.Text &= $"Error: {_ApiCtrl.ErrorMessage}{vbNewLine}"
        Else
            lblAccountHistoryStatus.Text &= $"Status: {_ApiCtrl.DownloadStatus}  page: {_ApiCtrl.DownloadedPage} out of {_ApiCtrl.TotalPages} pages {vbNewLine}"
        End If

        ' The loop stops at the first error through Exit Do, so no later page is requested. The
        ' completion summary is still appended.
        Do While _ApiCtrl.DownloadedPage < _ApiCtrl.TotalPages
            _RequestedPage += 1
            _ApiCtrl.GetTransactionHistory(_RequestedPage)
            If _ApiCtrl.HasError = True Then
                lblAccountHistoryStatus.Text &= $"Error: {_ApiCtrl.ErrorMessage}{vbNewLine}"
                Exit Do
            Else
                lblAccountHistoryStatus.Text &= $"Status: {_ApiCtrl.DownloadStatus}  page: {_ApiCtrl.DownloadedPage} out of {_ApiCtrl.TotalPages} pages {vbNewLine}"
            End If
        Loop

        lblAccountHistoryStatus.Text &= $"Completed. {_ApiCtrl.IG_Transactions.Count} BusinessObjects loaded."

        ' A fixed account id is passed to InsertStatement. The generated statements are only shown
        ' in the text box.
        Dim TestAccountId As Integer = 999
        txtBusinessObjects.Text = ""
        For Each Trans In _ApiCtrl.IG_Transactions
            txtBusinessObjects.Text &= $"{Trans.InsertStatement(TestAccountId, _ApiCtrl.CurrentAccount.AccountName)} {vbNewLine}"
        Next

    End Sub

    Private Sub cboAccounts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAccounts.SelectedIndexChanged
        Try
            ' The cast fails when SelectedItem is not an AccountData. The exception is swallowed
            ' and the button text stays unchanged.
            btnLogin.Text = $"Login to {DirectCast(cboAccounts.SelectedItem, BO.AccountData).AccountName}"
        Catch ex As Exception
            'Do nothing, It just happens in design mode
        End Try
    End Sub

    Private Sub btnService_Click(sender As Object, e As EventArgs) Handles btnService.Click
        ServiceSimulationMethod()
    End Sub
    Private Sub ServiceSimulationMethod()
        ' Uses its own controller, disposed by Using, so _ApiCtrl and the form's labels are not
        ' touched.
        Using ApiCtrl As New ApiController(Startup.Programm.MyAppLog, Startup.Programm.MyAppSettings)
            ApiCtrl.GetAccounts()
            For Each Account As BO.AccountData In ApiCtrl.Accounts
                ' An account is processed only when its key, user and password are non-blank after
                ' Trim and ApiServiceActive is 1. If login fails, the account is skipped without a
                ' logout. A download error leads to logout without import, and a successful
                ' download is imported before logout.
                If Account.ApiKey.Trim <> "" AndAlso Account.ApiUser.Trim <> "" AndAlso Account.ApiPassword.Trim <> "" AndAlso Account.ApiServiceActive = 1 Then
                    ApiCtrl.DoLogin(Account)
                    If ApiCtrl.HasError = False Then
                        ApiCtrl.DownloadTransactions(Account)
                        If ApiCtrl.HasError = True Then
                            ApiCtrl.DoLogout()
                        Else
                            Using ApiDataImport As New ImportAndUploadData(ApiCtrl, Startup.Programm.MyAppLog, Startup.Programm.MyAppSettings)
                                ApiDataImport.DoImportApiData()
                            End Using
                            ApiCtrl.DoLogout()
                        End If
                    End If
                End If
            Next
        End Using
    End Sub

End Class
