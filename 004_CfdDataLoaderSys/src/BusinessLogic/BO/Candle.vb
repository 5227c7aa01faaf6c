' Holds one price bar read from a JSON price snapshot, tagged with the time-frame code the caller
' passes in. The constructor takes the snapshot time and the bid and ask of the open, close, high
' and low prices, each from its own nested object.
Namespace BusinessLogic.BO
Public Class Candle

    Private _CandleTimeFrame As String

    Private _SnapshotTime As DateTime
    Private _BidOpen As Decimal
    Private _BidClose As Decimal
    Private _BidHigh As Decimal
    Private _BidLow As Decimal
    Private _AskOpen As Decimal
    Private _AskClose As Decimal
    Private _AskHigh As Decimal
    Private _AskLow As Decimal
    Private _MidOpen As Decimal
    Private _MidClose As Decimal
    Private _MidHigh As Decimal
    Private _MidLow As Decimal
    Private _BodySize As Decimal
    Private _BodyType As String
    Private _UperWick As Decimal
    Private _LowerWick As Decimal

    Private _BidAsk As Newtonsoft.Json.Linq.JObject

    Sub New(PriceJson As Newtonsoft.Json.Linq.JObject, TimeFrameCode As String)

        _CandleTimeFrame = TimeFrameCode

        ' Slashes become dashes, then the string is converted to DateTime implicitly, as CDate
        ' would, so a time text that does not parse throws here.
        _SnapshotTime = PriceJson("snapshotTime").ToString.Replace("/", "-") 'CDate format for SQL server is 1976-09-20T00:00:00

        ' _BidAsk is reused to point at each of the four nested price objects in turn, and each
        ' must carry both a bid and an ask.
        _BidAsk = PriceJson("openPrice")
        ' A missing or non-numeric bid or ask throws. The JSON prices have a dot as decimal
        ' separator under every culture.
        _BidOpen = Decimal.Parse(_BidAsk("bid"), Globalization.CultureInfo.InvariantCulture)
        _AskOpen = Decimal.Parse(_BidAsk("ask"), Globalization.CultureInfo.InvariantCulture)

        _BidAsk = PriceJson("closePrice")
        _BidClose = Decimal.Parse(_BidAsk("bid"), Globalization.CultureInfo.InvariantCulture)
        _AskClose = Decimal.Parse(_BidAsk("ask"), Globalization.CultureInfo.InvariantCulture)

        _BidAsk = PriceJson("highPrice")
        _BidHigh = Decimal.Parse(_BidAsk("bid"), Globalization.CultureInfo.InvariantCulture)
        _AskHigh = Decimal.Parse(_BidAsk("ask"), Globalization.CultureInfo.InvariantCulture)

        _BidAsk = PriceJson("lowPrice")
        _BidLow = Decimal.Parse(_BidAsk("bid"), Globalization.CultureInfo.InvariantCulture)
        _AskLow = Decimal.Parse(_BidAsk("ask"), Globalization.CultureInfo.InvariantCulture)

    End Sub

End Class
End Namespace
