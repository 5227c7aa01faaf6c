' Turns one row of a chart export into named text fields and then into an SQL INSERT for the chart
' staging table. The row arrives as a value array plus the matching header names. The constructor
' first stores both through AnalyzeColumns, because every lookup by GetColumnValue reads that
' pair. It then normalises the time and sets each "NaN" indicator to 0. A column absent from the
' header gives "0" rather than failing, so exports with fewer indicators still load.
Imports System.Text

Namespace BusinessLogic.BO
Public Class ChartData
    Implements IDisposable

    Public Property Chrt_Time As String
    Public Property Chrt_Open As String
    Public Property Chrt_High As String
    Public Property Chrt_Low As String
    Public Property Chrt_Close As String
    Public Property Chrt_SettlementPrice As String
    Public Property Chrt_IchiCloudUpper As String
    Public Property Chrt_IchiCloudLower As String
    Public Property Chrt_SMA8 As String
    Public Property Chrt_SMA20 As String
    Public Property Chrt_SMA200 As String
    Public Property Chrt_Volume As String
    Public Property Chrt_RSI7 As String
    Public Property Chrt_BolingerUpper As String
    Public Property Chrt_BolingerBasis As String
    Public Property Chrt_BolingerLower As String

    Public Property Chrt_IgnoreThisRow As Boolean = False

    Private ColumnHeaders As List(Of String)
    Private ColumnValues() As String


    Public Sub New(ChartDataValues() As String, HeaderRowColumnNames() As String)

        AnalyzeColumns(ChartDataValues, HeaderRowColumnNames)
        ' With no "time" column GetColumnValue returns "0", which the conversion reads as Unix
        ' second zero, i.e. 1970-01-01 00:00:00 UTC shown in local time.
        Chrt_Time = TransformChartDateToSqlDate(GetColumnValue("time"))
        Chrt_Open = GetColumnValue("open")
        Chrt_High = GetColumnValue("high")
        Chrt_Low = GetColumnValue("low")
        Chrt_Close = GetColumnValue("close")
        ' Header names must match exactly, including case, since List.IndexOf uses ordinal string
        ' equality; this one is capitalised unlike the price columns.
        Chrt_Volume = GetColumnValue("Volume")
        Chrt_SettlementPrice = GetColumnValue("Daily")
        Chrt_IchiCloudUpper = GetColumnValue("Kumo Cloud Upper Line")
        Chrt_IchiCloudLower = GetColumnValue("Kumo Cloud Lower Line")
        Chrt_SMA8 = GetColumnValue("SMA #1")
        Chrt_SMA20 = GetColumnValue("SMA #2")
        Chrt_SMA200 = GetColumnValue("SMA #5")
        Chrt_RSI7 = GetColumnValue("RSI")
        Chrt_BolingerUpper = GetColumnValue("Upper")
        Chrt_BolingerBasis = GetColumnValue("Basis")
        Chrt_BolingerLower = GetColumnValue("Lower")

        'Exceptions for NaN values - see 3M OIL
        If Chrt_IchiCloudUpper = "NaN" Then Chrt_IchiCloudUpper = 0
        ' The Integer 0 becomes the text "0" on assignment; the match is exact, so another
        ' spelling such as "nan" is kept.
        If Chrt_IchiCloudLower = "NaN" Then Chrt_IchiCloudLower = 0
        If Chrt_SMA8 = "NaN" Then Chrt_SMA8 = 0
        If Chrt_SMA20 = "NaN" Then Chrt_SMA20 = 0
        If Chrt_SMA200 = "NaN" Then Chrt_SMA200 = 0
        If Chrt_Volume = "NaN" Then Chrt_Volume = 0
        If Chrt_RSI7 = "NaN" Then Chrt_RSI7 = 0
        If Chrt_BolingerUpper = "NaN" Then Chrt_BolingerUpper = 0
        If Chrt_BolingerBasis = "NaN" Then Chrt_BolingerBasis = 0
        If Chrt_BolingerLower = "NaN" Then Chrt_BolingerLower = 0
        If Chrt_SettlementPrice = "NaN" Then Chrt_SettlementPrice = 0
    End Sub

    ''' <summary>
    ''' Builds one INSERT as plain text: the queue ID goes in bare, every other value as a quoted
    ''' literal, numbers included. The value order must follow the column list; settlement price is
    ''' last in both.
    ''' </summary>
    Public Function InsertStatement(ActivityQueueID As Integer, InstrumentName As String) As String

        Dim sInsert As New StringBuilder

        sInsert.AppendLine("INSERT INTO [STAGE].[ChartDataUpload] ")
        sInsert.AppendLine("    ([FK_ActivityQueue],[Instrument],[CandleTime],[BarOpen],[BarHigh],[BarLow],[BarClose],[IchiCloudUpper],[IchiCloudLower],[SMA8],[SMA20],[SMA200],[Volume],[RSI7],[BolingerUpper],[BolingerBasis],[BolingerLower],[SettlementPrice])")
        sInsert.AppendLine("VALUES ")
        sInsert.Append("    (")
        sInsert.Append(ActivityQueueID.ToString & ",")
        sInsert.Append("'" & SqlText(InstrumentName) & "',")
        sInsert.Append("'" & SqlText(Chrt_Time) & "',")
        sInsert.Append("'" & SqlText(Chrt_Open) & "',")
        sInsert.Append("'" & SqlText(Chrt_High) & "',")
        sInsert.Append("'" & SqlText(Chrt_Low) & "',")
        sInsert.Append("'" & SqlText(Chrt_Close) & "',")
        sInsert.Append("'" & SqlText(Chrt_IchiCloudUpper) & "',")
        sInsert.Append("'" & SqlText(Chrt_IchiCloudLower) & "',")
        sInsert.Append("'" & SqlText(Chrt_SMA8) & "',")
        sInsert.Append("'" & SqlText(Chrt_SMA20) & "',")
        sInsert.Append("'" & SqlText(Chrt_SMA200) & "',")
        sInsert.Append("'" & SqlText(Chrt_Volume) & "',")
        sInsert.Append("'" & SqlText(Chrt_RSI7) & "',")
        sInsert.Append("'" & SqlText(Chrt_BolingerUpper) & "',")
        sInsert.Append("'" & SqlText(Chrt_BolingerBasis) & "',")
        sInsert.Append("'" & SqlText(Chrt_BolingerLower) & "',")
        sInsert.Append("'" & SqlText(Chrt_SettlementPrice) & "'")

        sInsert.Append(")")

        Return sInsert.ToString

    End Function

    ''' <summary>
    ''' Doubles each single quote so the value stays inside its literal, e.g. A'B is written 'A''B'.
    ''' </summary>
    Private Shared Function SqlText(Value As String) As String

        Return Replace(Value, "'", "''")

    End Function

    ''' <summary>
    ''' Headers are copied into a list so IndexOf can find a name; position i of the headers pairs
    ''' with ColumnValues(i), an array kept by reference, not copied.
    ''' </summary>
    Public Sub AnalyzeColumns(ChartDataValues() As String, HeaderRowColumnNames() As String)

        ColumnHeaders = New List(Of String)

        For Each col In HeaderRowColumnNames

            ColumnHeaders.Add(col)

        Next

        ColumnValues = ChartDataValues

    End Sub

    ''' <summary>
    ''' Returns the value under the first header with that name, so a duplicate header hides later
    ''' ones; a values array shorter than the headers throws IndexOutOfRangeException.
    ''' </summary>
    Private Function GetColumnValue(ColName As String) As String

        Dim ColIndex As Integer = ColumnHeaders.IndexOf(ColName)

        If ColIndex <> -1 Then

            Return ColumnValues(ColIndex)

        Else

            Return "0"

        End If

    End Function

    ''' <summary>
    ''' Reads day/month/two-digit-year text, prefixes the year with 20 and pads day and month to two
    ''' digits, e.g. 5/3/21 becomes 2021-03-05; fewer than three parts throws.
    ''' </summary>
    Private Function TransformCsvDateToSqlDate(DatumDDMMYY As String) As String

        Dim sSplitDate() As String = Split(DatumDDMMYY, "/")
        Dim SqlDate As String

        SqlDate = "20" & sSplitDate(2) & "-" & Right("00" & sSplitDate(1), 2) & "-" & Right("00" & sSplitDate(0), 2)

        Return SqlDate

    End Function

    Private Function TransformChartDateToSqlDate(TimestampValue As String) As String

        Dim dt As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

        Dim SqlDateTime As String

        ' ISO text with a plus offset: the T becomes a space and the offset is dropped, not
        ' applied, so 2021-03-05T14:30:00+01:00 gives 2021-03-05 14:30:00.
        If TimestampValue.Contains("-") And TimestampValue.Contains("T") And TimestampValue.Contains(":") And TimestampValue.Contains("+") Then
            Dim sSplitDate() As String = Split(TimestampValue, "T")
            Dim sSpliceTime() As String = Split(sSplitDate(1), "+")
            SqlDateTime = sSplitDate(0) & " " & sSpliceTime(0)
        ElseIf TimestampValue.Contains("-") And TimestampValue.Contains(" ") And TimestampValue.Contains(":") Then
            SqlDateTime = TimestampValue
        ElseIf TimestampValue.Contains("-") Then
            SqlDateTime = TimestampValue
        Else
            Dim dTS As DateTime = dt.AddSeconds(CLng(TimestampValue)).ToLocalTime()
            SqlDateTime = dTS.ToString("yyyy-MM-dd HH:mm:ss")
        End If

        Return SqlDateTime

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
