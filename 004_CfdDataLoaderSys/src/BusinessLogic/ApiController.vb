' Talks to a trading REST API over HttpWebRequest: it opens a session, pages through transaction
' history and price candles, and closes the session. Account rows come from SQL Server through
' ConnectionController instead. DoLogin has to run first, because it sets the current account and
' stores the CST and X-SECURITY-TOKEN headers that the logout and download requests send. Download
' options (date range, resolution, epic) are set through properties and read when request URLs are
' built. Each paging call records the returned page number and total so a caller such as
' DownloadTransactions can loop until they match, and results collect in instance lists while
' outcomes are reported through HasError, ErrorMessage and status strings rather than thrown
' exceptions.
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports CfdDataLoaderSys.BusinessLogic.BO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization
Imports Newtonsoft.Json.Linq
Imports CfdDataLoaderSys.AppController

Namespace BusinessLogic

    ''' <summary>
    ''' Holds one API session at a time: tokens, chosen account, download options and accumulated
    ''' results are instance fields shared by all methods, so a second DoLogin replaces the tokens
    ''' the earlier session used.
    ''' </summary>
    Public Class ApiController
        Implements IDisposable

        ''' <summary>
        ''' Trace output target; DownloadTransactions writes its start and end messages here and
        ''' GetAccounts hands it on to ConnectionController.
        ''' </summary>
        Private _MyAppLog As ApplicationTraceListener
        Private _MyAppSettings As ApplicationSettings
      
        ' Security-Stuff
        Private _es As EncryptionServices

        Private _PricesSmiCashURL As String
        
        ''' <summary>
        ''' Session headers taken from the login response. Both start empty, so a request made
        ''' before a successful DoLogin sends empty CST and token headers.
        ''' </summary>
        Private _CST As String = ""
        Private _SECURITYTOKEN As String = ""
        ''' <summary>
        ''' Candles from GetSmiCashPrices. Each page appends and nothing in this class clears it, so
        ''' the count keeps growing across calls.
        ''' </summary>
        Private _AllPrices As New List(Of Candle)

        ' User-Login Information
        Private _EmailAddress As String
        Private _Token As String

        ' ApiRequest related information
        Private _ApiRequestURL As String
        ''' <summary>
        ''' The last paging response is kept in a field so Dispose can close it.
        ''' </summary>
        Private _httpResponse As HttpWebResponse
        Private _httpRequest As HttpWebRequest
        Private _httpResult As String

        ' Error Handling Information
        Private _HasError As Boolean
        Private _ErrorMessage As String

        ' Paging related information
        Private _DownloadedPage As Integer
        ''' <summary>
        ''' Page number and total from the last page response's metadata; a failed request leaves
        ''' the previous values in place.
        ''' </summary>
        Private _TotalPages As Integer

        ' Download Options
        Private _DateFrom As String
        Private _DateUpto As String
        Private _TimeFrame As String
        Private _Epic As String

        ' Public Properties    
        Default ReadOnly Property [ApiBaseUrl](ByVal isDemoAccount As Integer) As String
            Get
                ' Only 0 selects the live base URL; any other value, not just 1, selects the demo
                ' URL.
                If isDemoAccount = 0 Then Return ApplicationConstants.IgLiveURL Else Return ApplicationConstants.IgDemoURL
            End Get
        End Property


        ReadOnly Property HasError As Boolean
            Get
                Return _HasError
            End Get
        End Property

        ReadOnly Property ErrorMessage As String
            Get
                Return _ErrorMessage
            End Get
        End Property

        ReadOnly Property DownloadedPage As Integer
            Get
                Return _DownloadedPage
            End Get
        End Property

        ReadOnly Property TotalPages As Integer
            Get
                Return _TotalPages
            End Get
        End Property

        ReadOnly Property DownloadedPricesCount As Integer
            Get
                If IsNothing(_AllPrices) Then Return 0 Else Return _AllPrices.Count
            End Get
        End Property

        Property DownloadFromDate As String
            Get
                Return _DateFrom
            End Get
            Set(ByVal value As String)
                ' Colons are percent-encoded because the value goes straight into a query string,
                ' so "T14:05:09" is stored as "T14%3A05%3A09". The getter returns the encoded
                ' form, and a Nothing value makes Replace throw.
                _DateFrom = value.Replace(":", "%3A")
            End Set
        End Property

        Property DownloadUptoDate As String
            Get
                Return _DateUpto
            End Get
            Set(ByVal value As String)
                _DateUpto = value.Replace(":", "%3A")
            End Set
        End Property

        Property DownloadTimeFrame As String
            Get
                Return _TimeFrame
            End Get
            Set(ByVal value As String)
                ' Maps short codes to the API's resolution names, e.g. "4H" becomes "HOUR_4" and
                ' "30" becomes "MINUTE_30". Any unlisted value passes through unchanged, and the
                ' getter always returns the stored result, not the code that was set.
                Select Case value
                    Case "1M" : _TimeFrame = "MONTH"
                    Case "1W" : _TimeFrame = "WEEK"
                    Case "1D" : _TimeFrame = "DAY"
                    Case "4H" : _TimeFrame = "HOUR_4"
                    Case "3H" : _TimeFrame = "HOUR_3"
                    Case "2H" : _TimeFrame = "HOUR_2"
                    Case "1H" : _TimeFrame = "HOUR"
                    Case "30" : _TimeFrame = "MINUTE_30"
                    Case "10" : _TimeFrame = "MINUTE_10"
                    Case "5" : _TimeFrame = "MINUTE_5"
                    Case "1" : _TimeFrame = "MINUTE"
                    Case Else : _TimeFrame = value
                End Select
            End Set
        End Property

        Property DownloadEpic As String
            Get
                Return _Epic
            End Get
            Set(ByVal value As String)
                _Epic = value
            End Set
        End Property


        ' Status-MEssages
        Private _LoginStatus As String
        Private _LogoutStatus As String
        Private _DownloadStatus As String
        Private _IG_Transactions As List(Of IG_Transaction)
        ''' <summary>
        ''' Table last loaded by GetAccounts; it stays Nothing until a load succeeds.
        ''' </summary>
        Private _AccountDataTable As DataTable

        ReadOnly Property LoginStatus As String
            Get
                Return _LoginStatus
            End Get
        End Property

        ReadOnly Property LogoutStatus As String
            Get
                Return _LogoutStatus
            End Get
        End Property

        ReadOnly Property DownloadStatus As String
            Get
                Return _DownloadStatus
            End Get
        End Property

        ReadOnly Property IG_Transactions As List(Of IG_Transaction)
            Get
                ' Recreated if Nothing, although the constructor already creates it, so callers
                ' never receive Nothing.
                If IsNothing(_IG_Transactions) Then _IG_Transactions = New List(Of IG_Transaction)
                Return _IG_Transactions
            End Get
        End Property


        ReadOnly Property AccountDataTable As DataTable
            Get
                Return _AccountDataTable
            End Get
        End Property


        Private _Accounts As List(Of AccountData)
        ReadOnly Property Accounts As List(Of AccountData)
            Get
                If IsNothing(_Accounts) Then _Accounts = New List(Of AccountData)
                Return _Accounts
            End Get
        End Property

        Private _CurrentAccount As AccountData
        ''' <summary>
        ''' Set by DoLogin once the API-access check passes, even if the login request then fails.
        ''' It is Nothing before that, so DoLogout and the download methods fail inside their Try
        ''' blocks and report the error if called first.
        ''' </summary>
        ReadOnly Property CurrentAccount As AccountData
            Get
                Return _CurrentAccount
            End Get
        End Property


        ' Constructor
        Sub New(ByVal AppTraceListener As ApplicationTraceListener, ByVal AppSettings As ApplicationSettings)
            ' --- Assign Parameters to current Instance
            _MyAppLog = AppTraceListener
            _MyAppSettings = AppSettings
            ' Built once here; DoLogin and GetAccounts use it to decrypt stored values before
            ' sending them.
            _es = New EncryptionServices("ENCRYPTION_KEY_PLACEHOLDER")
            Me._EmailAddress = _MyAppSettings.UserEmailAddress
            Me._Token = _MyAppSettings.AuthenticationToken

            _HasError = False
            _IG_Transactions = New List(Of IG_Transaction)
            _Accounts = New List(Of AccountData)
        End Sub

        ''' <summary>
        ''' Opens an API session for the given account by posting the credentials to /session. It
        ''' keeps the CST and X-SECURITY-TOKEN response headers for later calls and builds a
        ''' multi-line LoginStatus from the session and balance data. Request and parsing failures
        ''' do not reach the caller; they set HasError and put the exception message in LoginStatus
        ''' and ErrorMessage.
        ''' </summary>
        Sub DoLogin(ByVal LoginToAccount As AccountData)

            ' All three credentials must be non-blank. A Nothing value makes Trim throw before the
            ' Try, so that case does reach the caller.
            If LoginToAccount.ApiKey.Trim = "" OrElse LoginToAccount.ApiUser.Trim = "" OrElse LoginToAccount.ApiPassword.Trim = "" Then
                _LoginStatus = "This Account is not setup for API-Access"
                _ErrorMessage = "This Account is not setup for API-Access"
                _HasError = True
                Exit Sub
            End If

            Dim httpResponse As HttpWebResponse = Nothing
            Try
                ' Assigned before the request, so CurrentAccount points at this account even when
                ' the login then fails.
                _CurrentAccount = LoginToAccount

                ' With demo flag 0 this is the live base URL followed by "/session"; any other
                ' flag gives the demo base URL.
                _ApiRequestURL = String.Format("{0}{1}", Me.ApiBaseUrl(_CurrentAccount.IsDemoAccount), "/session")

                Dim httpRequest As HttpWebRequest = WebRequest.Create(_ApiRequestURL)
                httpRequest.Method = "POST"
                httpRequest.ContentType = "application/json; charset=UTF-8"
                httpRequest.Headers.Add("Version", "2")
                httpRequest.Headers.Add("X-IG-API-KEY", _CurrentAccount.ApiKey)

                ' The stored password is decrypted only for this compact JSON body; ApiUser and
                ' ApiKey are sent as they are stored.
                Dim requestBody As String = New JObject(New JProperty("identifier", _CurrentAccount.ApiUser), New JProperty("password", _es.DecryptData(_CurrentAccount.ApiPassword))).ToString(Formatting.None)
                Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(requestBody)
                ' ContentLength counts UTF-8 bytes, not characters, so a non-ASCII password still
                ' matches the written body.
                httpRequest.ContentLength = bytes.Length

                Dim stream As Stream = httpRequest.GetRequestStream
                stream.Write(bytes, 0, bytes.Length)
                stream.Close()

                ' GetResponse throws WebException on an error status, which lands in the Catch. A
                ' missing CST or X-SECURITY-TOKEN header yields Nothing, and ToString then throws
                ' and ends there too.
                httpResponse = httpRequest.GetResponse
                _CST = httpResponse.Headers("CST").ToString
                _SECURITYTOKEN = httpResponse.Headers("X-SECURITY-TOKEN").ToString

                Dim strJson As String

                Using reader As StreamReader = New StreamReader(httpResponse.GetResponseStream)
                    strJson = reader.ReadToEnd
                End Using

                ' Nested values such as accounts and accountInfo come back as JSON tokens. Their
                ' ToString yields JSON text, which is parsed again below.
                Dim values As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strJson)
                ' A missing key throws KeyNotFoundException, which the Catch reports as a login
                ' error.
                Dim currentAccountId As String = values("currentAccountId").ToString()
                Dim currencyIsoCode As String = values("currencyIsoCode").ToString()
                Dim clientId As String = values("clientId").ToString()
                Dim accounts As String = values("accounts").ToString()
                ' The client may hold several accounts; the session's current one is read.
                Dim accountValues As JObject = JArray.Parse(accounts).Children(Of JObject).First(Function(a) a("accountId").ToString() = currentAccountId)
                Dim accountName As String = accountValues("accountName").ToString()

                Dim accountInfo As String = values("accountInfo").ToString()
                ' accountInfo is one object; brackets are stripped from it as well. Reassigning
                ' values drops the session-level keys, so they must all be read above this line.
                values = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(accountInfo.Replace("[", "").Replace("]", "").Replace(vbNewLine, ""))
                Dim accountBalance As String = values("balance").ToString()
                Dim accountDeposit As String = values("deposit").ToString()
                Dim accountProfitLoss As String = values("profitLoss").ToString()
                Dim accountAvailable As String = values("available").ToString()

                ' One entry per line with padded labels so the colons line up.
                Dim s As New StringBuilder()
                s.AppendLine(String.Format("CST              : {0}", _CST))
                s.AppendLine(String.Format("X-SECURITY-TOKEN : {0}", _SECURITYTOKEN))
                s.AppendLine(String.Format("AccountID        : {0}", currentAccountId))
                s.AppendLine(String.Format("CurrencyIsoCode  : {0}", currencyIsoCode))
                s.AppendLine(String.Format("ClientID         : {0}", clientId))
                s.AppendLine(String.Format("Balance          : {0}", accountBalance))
                s.AppendLine(String.Format("Deposit          : {0}", accountDeposit))
                s.AppendLine(String.Format("ProfitLoss       : {0}", accountProfitLoss))
                s.AppendLine(String.Format("Available        : {0}", accountAvailable))
                _LoginStatus = s.ToString
                ' Success clears an error left by an earlier call, so HasError reflects only this
                ' login.
                _ErrorMessage = ""
                _HasError = False

            Catch ex As Exception
                _LoginStatus = ex.Message
                _ErrorMessage = ex.Message
                _HasError = True
            Finally
                ' The response is closed on every path, also when it could not be read to the end.
                If httpResponse IsNot Nothing Then httpResponse.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Ends the session with DELETE /session using the stored tokens. The raw response body, or
        ''' the exception message, goes into LogoutStatus. HasError, ErrorMessage and the stored
        ''' tokens are not changed.
        ''' </summary>
        Sub DoLogout()
            Try
                _ApiRequestURL = String.Format("{0}{1}", Me.ApiBaseUrl(_CurrentAccount.IsDemoAccount), "/session")
                Dim httpRequest As HttpWebRequest = WebRequest.Create(_ApiRequestURL)
                httpRequest.Method = "DELETE"
                httpRequest.ContentType = "application/json; charset=UTF-8"
                ' This endpoint is called with version 1, while the login uses version 2.
                httpRequest.Headers.Add("Version", "1")
                httpRequest.Headers.Add("X-IG-API-KEY", _CurrentAccount.ApiKey)
                httpRequest.Headers.Add("CST", _CST)
                httpRequest.Headers.Add("X-SECURITY-TOKEN", _SECURITYTOKEN)

                Dim httpResponse As HttpWebResponse = httpRequest.GetResponse
                Dim strJson As String

                Using reader As StreamReader = New StreamReader(httpResponse.GetResponseStream)
                    strJson = reader.ReadToEnd
                End Using
                httpResponse.Close()
                _LogoutStatus = strJson
            Catch ex As Exception
                _LogoutStatus = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Loads the user's account rows from SQL Server, not from the API, and rebuilds Accounts
        ''' from them after decrypting the e-mail address and token from the settings. On a database
        ''' error or a Nothing table, Accounts and AccountDataTable keep their previous contents.
        ''' The Using block disposes the connection on every path.
        ''' </summary>
        Sub GetAccounts()
            Using Connection As New ConnectionController(_MyAppLog, _MyAppSettings)
                Connection.ConnectToSqlServer()
                Connection.GetAccountData(_es.DecryptData(_MyAppSettings.UserEmailAddress), _es.DecryptData(_MyAppSettings.AuthenticationToken))

                If Connection.HasError = False AndAlso Not IsNothing(Connection.AccountDataTable) Then
                    _AccountDataTable = Connection.AccountDataTable
                    ' fill list of Accounts
                    _Accounts.Clear()
                    ' Each row becomes one AccountData in table order. The list was cleared first,
                    ' so repeated calls do not duplicate entries.
                    For Each drw As DataRow In Connection.AccountDataTable.Rows
                        _Accounts.Add(New AccountData(drw))
                    Next
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Fetches one page of up to 200 candles for DownloadEpic at DownloadTimeFrame between the
        ''' two download dates, appends them to the candle list and updates DownloadedPage and
        ''' TotalPages from the metadata. Exceptions are caught and only their message is stored in
        ''' DownloadStatus; HasError and ErrorMessage are left unchanged.
        ''' </summary>
        Sub GetSmiCashPrices(NextPageNbr As Integer)

            Try
                ' The dates are already colon-encoded by their setters, while epic and resolution
                ' are inserted as they are, so they must be URL-safe. For page 3 the URL ends with
                ' "&pageSize=200&pageNumber=3".
                _ApiRequestURL = String.Format("{0}/prices/{1}?resolution={2}&from={3}&to={4}&pageSize=200&pageNumber={5}", Me.ApiBaseUrl(_CurrentAccount.IsDemoAccount), DownloadEpic, DownloadTimeFrame, DownloadFromDate, DownloadUptoDate, NextPageNbr.ToString)
                _httpRequest = WebRequest.Create(_ApiRequestURL)
                _httpRequest.Method = "GET"
                _httpRequest.ContentType = "application/json; charset=UTF-8"
                ' Prices are requested with version 3 of the endpoint.
                _httpRequest.Headers.Add("Version", "3")
                _httpRequest.Headers.Add("X-IG-API-KEY", Me.CurrentAccount.ApiKey)
                _httpRequest.Headers.Add("CST", _CST)
                _httpRequest.Headers.Add("X-SECURITY-TOKEN", _SECURITYTOKEN)

                _httpResponse = _httpRequest.GetResponse

                Using reader As StreamReader = New StreamReader(_httpResponse.GetResponseStream)
                    _httpResult = reader.ReadToEnd
                End Using

                Dim JsonData As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(_httpResult)

                Dim prices As String = JsonData("prices").ToString()
                Dim PriceArray As Newtonsoft.Json.Linq.JArray = JArray.Parse(prices)

                For Each Quote As Newtonsoft.Json.Linq.JObject In PriceArray.Children()
                    _AllPrices.Add(New Candle(Quote, "5M"))
                Next

                Dim instrumentType As String = JsonData("instrumentType").ToString()
                Dim metadata As String = JsonData("metadata").ToString()

                ' Square brackets and CR LF pairs are removed from the metadata text before it is
                ' parsed as a dictionary. pageData is then parsed on its own to reach the paging
                ' numbers.
                Dim MetaData_Stufen1 As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(metadata.Replace("[", "").Replace("]", "").Replace(vbNewLine, ""))
                Dim pageData As String = MetaData_Stufen1("pageData").ToString()

                Dim MetaData_Stufen2 As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(pageData)

                Dim strPageSize As String = MetaData_Stufen2("pageSize").ToString()
                Dim strPageNumber As String = MetaData_Stufen2("pageNumber").ToString()
                Dim strTotalPages As String = MetaData_Stufen2("totalPages").ToString()
                ' These two values drive the caller's paging loop over the prices. If either field
                ' is missing or not numeric, CInt or the lookup throws, and the Catch below
                ' handles it.
                _DownloadedPage = CInt(strPageNumber)
                _TotalPages = CInt(strTotalPages)

                _httpResponse.Close()

            Catch ex As Exception
                _DownloadStatus = ex.Message
            End Try

        End Sub

        ''' <summary>
        ''' Fetches one page of up to 50 transactions of every type in the download date range,
        ''' appends them to IG_Transactions and records the page number and total from the metadata.
        ''' Unlike the price download it sets HasError and ErrorMessage, which DownloadTransactions
        ''' checks after each page.
        ''' </summary>
        Sub GetTransactionHistory(NextPageNbr As Integer)

            Try
                ' Type=ALL and pageSize=50 are fixed. The date strings come from the download
                ' properties, already encoded.
                _ApiRequestURL = String.Format("{0}/history/transactions?Type=ALL&from={1}&to={2}&pageSize=50&pageNumber={3}", Me.ApiBaseUrl(_CurrentAccount.IsDemoAccount), DownloadFromDate, DownloadUptoDate, NextPageNbr.ToString)
                _httpRequest = WebRequest.Create(_ApiRequestURL)
                _httpRequest.Method = "GET"
                _httpRequest.ContentType = "application/json; charset=UTF-8"
                _httpRequest.Headers.Add("Version", "2")
                _httpRequest.Headers.Add("X-IG-API-KEY", Me.CurrentAccount.ApiKey)
                _httpRequest.Headers.Add("CST", _CST)
                _httpRequest.Headers.Add("X-SECURITY-TOKEN", _SECURITYTOKEN)

                _httpResponse = _httpRequest.GetResponse

                Using reader As StreamReader = New StreamReader(_httpResponse.GetResponseStream)
                    _httpResult = reader.ReadToEnd
                End Using

                Dim JsonData As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(_httpResult)

                Dim transactions As String = JsonData("transactions").ToString()
                Dim TransactionArray As Newtonsoft.Json.Linq.JArray = JArray.Parse(transactions)

                For Each transactionItem As Newtonsoft.Json.Linq.JObject In TransactionArray.Children()
                    ' Each page appends to the same list. Only DownloadTransactions clears it.
                    _IG_Transactions.Add(New IG_Transaction(transactionItem))
                Next

                Dim metadata As String = JsonData("metadata").ToString()
                Dim MetaData_Stufen1 As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(metadata.Replace("[", "").Replace("]", "").Replace(vbNewLine, ""))
                Dim pageData As String = MetaData_Stufen1("pageData").ToString()

                Dim MetaData_Stufen2 As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(pageData)
                Dim strPageSize As String = MetaData_Stufen2("pageSize").ToString()
                Dim strPageNumber As String = MetaData_Stufen2("pageNumber").ToString()
                Dim strTotalPages As String = MetaData_Stufen2("totalPages").ToString()
                ' DownloadTransactions compares these two: pageNumber 2 with totalPages 3 makes it
                ' request page 3.
                _DownloadedPage = CInt(strPageNumber)
                _TotalPages = CInt(strTotalPages)
                _httpResponse.Close()
                ' Success resets the error state, so a stale error from an earlier login or page
                ' does not stop the loop.
                _DownloadStatus = "Transactions downloaded."
                _ErrorMessage = ""
                _HasError = False
            Catch ex As Exception
                _DownloadStatus = ex.Message
                _ErrorMessage = ex.Message
                _HasError = True
            End Try
        End Sub

        ''' <summary>
        ''' Downloads every transaction from the account's last synchronisation up to now into
        ''' IG_Transactions, page by page, and logs the start and end. The session tokens, base URL
        ''' and API key come from the account set by the earlier DoLogin; the parameter supplies
        ''' only the start date and log text. Inside this method CurrentAccount names the parameter,
        ''' which hides the property of the same name.
        ''' </summary>
        Sub DownloadTransactions(ByVal CurrentAccount As AccountData)
            _MyAppLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) Download from IG started.", CurrentAccount.AccountName, CurrentAccount.AccountDescription), System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)

            ' Cleared once here; each later page appends to the list.
            IG_Transactions.Clear()
            ' The value goes through ConvertSqlDatetimeToIgDatetime and then the setter, so a time
            ' of 14:05:09 reaches the query as "T14%3A05%3A09".
            DownloadFromDate = ConvertSqlDatetimeToIgDatetime(CurrentAccount.ApiLastSynchronized)
            ' Now is local time and is formatted without an offset.
            DownloadUptoDate = ConvertSqlDatetimeToIgDatetime(Now)

            Dim PageNo As Integer = 1
            GetTransactionHistory(PageNo)
            ' On a page error the method returns without the completion log entry, and the pages
            ' fetched so far stay in the list.
            If HasError Then Exit Sub
            ' With totalPages 3, pages 1, 2 and 3 are fetched and the loop stops once
            ' DownloadedPage reaches 3. With totalPages 1 or 0 the loop body never runs.
            Do While DownloadedPage < TotalPages
                PageNo += 1
                GetTransactionHistory(PageNo)
                If HasError Then Exit Sub
            Loop

            _MyAppLog.WriteLine(String.Format("API-Synchronzation Account {0} ({1}) Download from IG completed.", CurrentAccount.AccountName, CurrentAccount.AccountDescription), System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)

        End Sub

        ''' <summary>
        ''' The date and time parts are fixed as yyyy-MM-dd and HH:mm:ss under every culture, so
        ''' 14:05:09 gives "yyyy-MM-ddT14:05:09".
        ''' </summary>
        Function ConvertSqlDatetimeToIgDatetime(SqlDatetime As DateTime) As String
            Dim DateString As String = SqlDatetime.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            Dim TimeString As String = SqlDatetime.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            ' Fractions of a second and any time zone are dropped, because neither format includes
            ' them.
            Return String.Format("{0}T{1}", DateString, TimeString)
        End Function


#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Only the last paging response held in the field is closed. Login and logout close
            ' their own responses, and the API session itself is not ended here, so DoLogout has
            ' to be called separately.
            If Not Me.disposedValue Then
                If disposing Then
                    If _httpResponse IsNot Nothing Then _httpResponse.Close()
                End If

            End If
            ' Set even when disposing is False, so later calls do nothing.
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
#End Region

    End Class

End Namespace
