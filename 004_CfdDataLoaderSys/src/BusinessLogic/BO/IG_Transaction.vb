' Holds one account transaction as text fields, filled either from a JSON object or from a
' positional CSV row, and renders it as an INSERT for the transactions staging table. Both
' constructors fill the same properties, so InsertStatement works whatever the source. The JSON
' path leaves summary and currency ISO code empty and derives the PL amount by stripping the
' formatted profit and loss. The CSV path takes every field by position and only reformats the
' date.
Imports System.Text

Namespace BusinessLogic.BO
Public Class IG_Transaction
    Implements IDisposable

    Public Property Trn_date As String
    Public Property Trn_dateUtc As String
    Public Property Trn_openDateUtc As String
    Public Property Trn_summary As String
    Public Property Trn_instrumentName As String
    Public Property Trn_period As String
    Public Property Trn_profitAndLoss As String
    Public Property Trn_transactionType As String
    Public Property Trn_reference As String
    Public Property Trn_openLevel As String
    Public Property Trn_closeLevel As String
    Public Property Trn_size As String
    Public Property Trn_currency As String
    Public Property Trn_plAmount As String
    Public Property Trn_cashTransaction As String
    Public Property Trn_currencyIsoCode As String

    ''' <summary>
    ''' Every key read here must be present: a missing one yields Nothing from the JObject indexer,
    ''' and ToString on it throws NullReferenceException.
    ''' </summary>
    Public Sub New(TransactionJson As Newtonsoft.Json.Linq.JObject)

        ' The date is stored as the JSON gives it, unlike the CSV path, which reformats it.
        Trn_date = TransactionJson("date").ToString
        Trn_dateUtc = TransactionJson("dateUtc").ToString
        Trn_openDateUtc = TransactionJson("openDateUtc").ToString
        Trn_summary = ""
        Trn_instrumentName = TransactionJson("instrumentName").ToString
        Trn_period = TransactionJson("period").ToString
        Trn_profitAndLoss = TransactionJson("profitAndLoss").ToString
        Trn_transactionType = TransactionJson("transactionType").ToString
        Trn_reference = TransactionJson("reference").ToString
        Trn_openLevel = TransactionJson("openLevel").ToString
        Trn_closeLevel = TransactionJson("closeLevel").ToString
        Trn_size = TransactionJson("size").ToString
        Trn_currency = TransactionJson("currency").ToString
        ' Keeps only digits, dots and signs of the formatted amount, e.g. E-1,234.56 becomes
        ' -1234.56.
        Trn_plAmount = RemoveCurrencyCode(TransactionJson("profitAndLoss"))
        Trn_cashTransaction = TransactionJson("cashTransaction").ToString
        Trn_currencyIsoCode = ""

    End Sub

    ''' <summary>
    ''' Needs at least 16 fields or an index throws IndexOutOfRangeException; apart from the date,
    ''' every field is stored as given, including the UTC dates.
    ''' </summary>
    Public Sub New(TransactionCsv() As String)

        'Array indexes start with zero
        'Position 1 = transaction.date
        'Position 2 = transaction.summary
        'Position 3 = transaction.instrumentName
        'Position 4 = transaction.period
        'Position 5 = transaction.profitAndLoss -- AS FORMATED 'DOLLAR-VALUE EURO' for example
        'Position 6 = transaction.transactionType
        'Position 7 = transaction.reference
        'Position 8 = transaction.openLevel
        'Position 9 = transaction.closeLevel
        'Position 10 = transaction.size
        'Position 11 = transaction.currency
        'Position 12 = transaction.profitAndLoss -- AS NUMERIC VALUE FOR EZXAMPLE -4897.45
        'Position 13 = transaction.cashTransaction
        'Position 14 = transaction.dateUtc
        'Position 15 = transaction.openDateUtc
        'Position 16 = transaction.currencyIsoCode

        Trn_date = TransformCsvDateToSqlDate(TransactionCsv(0))
        Trn_summary = TransactionCsv(1)
        Trn_instrumentName = TransactionCsv(2)
        Trn_period = TransactionCsv(3)
        Trn_profitAndLoss = TransactionCsv(4)
        Trn_transactionType = TransactionCsv(5)
        Trn_reference = TransactionCsv(6)
        Trn_openLevel = TransactionCsv(7)
        Trn_closeLevel = TransactionCsv(8)
        Trn_size = TransactionCsv(9)
        Trn_currency = TransactionCsv(10)
        Trn_plAmount = TransactionCsv(11)
        Trn_cashTransaction = TransactionCsv(12)
        Trn_dateUtc = TransactionCsv(13)
        Trn_openDateUtc = TransactionCsv(14)
        Trn_currencyIsoCode = TransactionCsv(15)

    End Sub

    ''' <summary>
    ''' Builds one INSERT as plain text: the queue ID bare, then the account and the 16 properties
    ''' as quoted literals, in the same order as the 18 listed columns; Trn_instrumentName fills
    ''' [MarketName].
    ''' </summary>
    Public Function InsertStatement(ActivityQueueID As Integer, AccountName As String) As String

        Dim sInsert As New StringBuilder

        sInsert.AppendLine("INSERT INTO [STAGE].[TransactionsUpload] ")
        sInsert.AppendLine("    ([FK_ActivityQueue],[Account],[Date],[Summary],[MarketName],[Period],[ProfitAndLoss],[Transaction type],[Reference],[Open level],[Close level],[Size],[Currency],[PL Amount],[Cash transaction],[DateUtc],[OpenDateUtc],[CurrencyIsoCode]) ")
        sInsert.AppendLine("VALUES ")
        sInsert.Append("    (")
        sInsert.Append(ActivityQueueID.ToString & ",")
        sInsert.Append("'" & SqlText(AccountName) & "',")
        sInsert.Append("'" & SqlText(Trn_date) & "',")
        sInsert.Append("'" & SqlText(Trn_summary) & "',")
        sInsert.Append("'" & SqlText(Trn_instrumentName) & "',")
        sInsert.Append("'" & SqlText(Trn_period) & "',")
        sInsert.Append("'" & SqlText(Trn_profitAndLoss) & "',")
        sInsert.Append("'" & SqlText(Trn_transactionType) & "',")
        sInsert.Append("'" & SqlText(Trn_reference) & "',")
        sInsert.Append("'" & SqlText(Trn_openLevel) & "',")
        sInsert.Append("'" & SqlText(Trn_closeLevel) & "',")
        sInsert.Append("'" & SqlText(Trn_size) & "',")
        sInsert.Append("'" & SqlText(Trn_currency) & "',")
        sInsert.Append("'" & SqlText(Trn_plAmount) & "',")
        sInsert.Append("'" & SqlText(Trn_cashTransaction) & "',")
        sInsert.Append("'" & SqlText(Trn_dateUtc) & "',")
        sInsert.Append("'" & SqlText(Trn_openDateUtc) & "',")
        sInsert.Append("'" & SqlText(Trn_currencyIsoCode) & "'")

        sInsert.Append(")")

        Return sInsert.ToString

    End Function

    ''' <summary>
    ''' Doubles each single quote so the value stays inside its literal, e.g. it's is written
    ''' 'it''s'.
    ''' </summary>
    Private Shared Function SqlText(Value As String) As String

        Return Replace(Value, "'", "''")

    End Function


    ''' <summary>
    ''' Every character other than a digit, dot, plus or minus is dropped, so currency letters and
    ''' thousands commas vanish; a comma used as decimal separator is dropped as well, and text with
    ''' no digits gives an empty string.
    ''' </summary>
    Private Function RemoveCurrencyCode(AmountAttribute As String) As String

        Dim sCleanedText As String = ""

        For Each sChar In AmountAttribute

            If Char.IsDigit(sChar) Then sCleanedText = sCleanedText & sChar
            If sChar = "." Then sCleanedText = sCleanedText & sChar
            If sChar = "+" Then sCleanedText = sCleanedText & sChar
            If sChar = "-" Then sCleanedText = sCleanedText & sChar

        Next

        Return sCleanedText

    End Function

    ''' <summary>
    ''' Expects day/month/two-digit-year text: the year gets a 20 prefix and day and month are
    ''' padded to two digits, so 5/3/21 becomes 2021-03-05; fewer than three parts throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Function TransformCsvDateToSqlDate(DatumDDMMYY As String) As String

        Dim sSplitDate() As String = Split(DatumDDMMYY, "/")
        Dim SqlDate As String

        SqlDate = "20" & sSplitDate(2) & "-" & Right("00" & sSplitDate(1), 2) & "-" & Right("00" & sSplitDate(0), 2)

        Return SqlDate

    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub


    ''' <summary>
    ''' Nothing is held to release; Dispose only sets disposedValue, so calling it again has no
    ''' further effect.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

End Class
End Namespace
