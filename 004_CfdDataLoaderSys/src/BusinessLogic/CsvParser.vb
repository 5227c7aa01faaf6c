' Reads broker transaction exports and chart-data CSV files, checks their file names and turns
' their records into grid rows or insert-statement strings. The two validator classes check a path
' each time it is assigned: it must not be empty, the file must exist, the extension must be csv
' and the name must have a known prefix. They then take an account or instrument name from the
' file name and count the data lines. CsvParser is given a path plus account and instrument names.
' It either fills a 16-column grid or builds one insert statement per record through
' IG_Transaction or ChartData, collected in InsertStatements. Malformed lines are counted and
' skipped rather than thrown, and reported through IsParseValid, SkipCount and ParserMessage.
Imports System.IO
Imports System.Reflection
Imports Microsoft.VisualBasic.FileIO
Imports CfdDataLoaderSys.BusinessLogic.BO
Imports CfdDataLoaderSys.AppController

Namespace BusinessLogic

  ''' <summary>
  ''' One instance is tied to one file, and results live in instance state rather than return
  ''' values. SkipCount and InsertStatements are never cleared by the parse methods, so a second
  ''' call on the same instance adds to the earlier counts and statements. ParserMessage keeps its
  ''' old text when a later call skips nothing.
  ''' </summary>
  Public Class CsvParser

    Private _DownloadedFileName As String
    Private _MyAppLog As ApplicationTraceListener
    Private _AccountName As String
    Private _InstrumentName As String
    Private _ParserMessage As String
    Private _IsParseValid As Boolean
    Private _SkipCount As Integer
    ''' <summary>
    ''' The database methods add one entry per accepted record. The property hands out this same
    ''' list, so a caller can read or change it.
    ''' </summary>
    Private _InsertStatements As New List(Of String)

    Public ReadOnly Property AccountName As String
      Get
        Return _AccountName
      End Get
    End Property

    Public ReadOnly Property InstrumentName As String
      Get
        Return _InstrumentName
      End Get
    End Property

    Public ReadOnly Property ParserMessage As String
      Get
        Return _ParserMessage
      End Get
    End Property

    Public ReadOnly Property IsParseValid As Boolean
      Get
        Return _IsParseValid
      End Get
    End Property

    Public ReadOnly Property SkipCount As Integer
      Get
        Return _SkipCount
      End Get
    End Property

    Public ReadOnly Property InsertStatements As List(Of String)
      Get
        Return _InsertStatements
      End Get
    End Property

    ''' <summary>
    ''' Only stores its arguments; the file is not opened until a parse method runs, so a missing
    ''' file shows up there as an exception from TextFieldParser.
    ''' </summary>
    Public Sub New(NewDownloadedFileName As String, AccountName As String, InstrumentName As String, AppTraceListener As ApplicationTraceListener)
      _DownloadedFileName = NewDownloadedFileName
      _AccountName = AccountName
      _InstrumentName = InstrumentName
      _MyAppLog = AppTraceListener
      _ParserMessage = ""
      _SkipCount = 0
    End Sub

    ''' <summary>
    ''' The grid must already have at least 16 columns and every record at least 16 fields, because
    ''' indexes 0 to 15 are used directly. An index error from either leaves the method, since only
    ''' MalformedLineException is caught. The first good record labels and sizes the columns, and
    ''' each later one becomes a row.
    ''' </summary>
    Public Sub ParseIntoDataGridView(TargetDataGridView As DataGridView)

      Dim IsHeaderRow As Boolean = True
      Dim CurrentRow As Integer

      ' Reset per call so the flag describes this file only; SkipCount is not reset.
      _IsParseValid = True

      Using MyReader As TextFieldParser = New TextFieldParser(_DownloadedFileName)
        MyReader.TextFieldType = FieldType.Delimited
        MyReader.Delimiters = New String() {","}
        ' Quoted fields may hold commas and the quotes are stripped, so a field written as "1,5"
        ' stays one value.
        MyReader.HasFieldsEnclosedInQuotes = True

        ' Old rows are dropped so repeated loads do not stack up; column labels and widths are
        ' overwritten by the header record below.
        If TargetDataGridView.Rows.Count > 0 Then
          TargetDataGridView.Rows.Clear()
        End If

        Dim currentRecord As String()

        While Not MyReader.EndOfData
          Try
            currentRecord = MyReader.ReadFields()
            ' The first record that parses becomes the header. If the first line is malformed, it
            ' is skipped and the next good line is used as the header.
            If IsHeaderRow Then
              IsHeaderRow = False
              TargetDataGridView.Columns(0).HeaderText = currentRecord(0)
              TargetDataGridView.Columns(0).Width = 60
              TargetDataGridView.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
              TargetDataGridView.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
              TargetDataGridView.Columns(1).HeaderText = currentRecord(1)
              TargetDataGridView.Columns(1).Width = 140
              TargetDataGridView.Columns(2).HeaderText = currentRecord(2)
              TargetDataGridView.Columns(2).Width = 250
              TargetDataGridView.Columns(3).HeaderText = currentRecord(3)
              TargetDataGridView.Columns(3).Width = 40
              TargetDataGridView.Columns(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
              TargetDataGridView.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
              TargetDataGridView.Columns(4).HeaderText = currentRecord(4)
              TargetDataGridView.Columns(4).Width = 90
              TargetDataGridView.Columns(5).HeaderText = currentRecord(5)
              TargetDataGridView.Columns(5).Width = 70
              TargetDataGridView.Columns(6).HeaderText = currentRecord(6)
              TargetDataGridView.Columns(6).Width = 90
              TargetDataGridView.Columns(7).HeaderText = currentRecord(7)
              TargetDataGridView.Columns(7).Width = 70
              TargetDataGridView.Columns(8).HeaderText = currentRecord(8)
              TargetDataGridView.Columns(8).Width = 70
              TargetDataGridView.Columns(9).HeaderText = currentRecord(9)
              TargetDataGridView.Columns(9).Width = 50
              TargetDataGridView.Columns(10).HeaderText = currentRecord(10)
              TargetDataGridView.Columns(10).Width = 55
              TargetDataGridView.Columns(11).HeaderText = currentRecord(11)
              TargetDataGridView.Columns(11).Width = 80
              TargetDataGridView.Columns(12).HeaderText = currentRecord(12)
              TargetDataGridView.Columns(12).Width = 60
              TargetDataGridView.Columns(13).HeaderText = currentRecord(13)
              TargetDataGridView.Columns(13).Width = 120
              TargetDataGridView.Columns(13).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
              TargetDataGridView.Columns(13).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
              TargetDataGridView.Columns(14).HeaderText = currentRecord(14)
              TargetDataGridView.Columns(14).Width = 120
              TargetDataGridView.Columns(14).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
              TargetDataGridView.Columns(14).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
              ' Puts a space after every "Currency" in the header text, so "CurrencyCode" is shown
              ' as "Currency Code".
              TargetDataGridView.Columns(15).HeaderText = Replace(currentRecord(15), "Currency", "Currency ")
              TargetDataGridView.Columns(15).Width = 60
              TargetDataGridView.Columns(15).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
              TargetDataGridView.Columns(15).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Else
              ' Rows.Add with no arguments appends an empty row and returns its index, which the
              ' cell assignments below use.
              CurrentRow = TargetDataGridView.Rows.Add
              TargetDataGridView.Rows(CurrentRow).Cells(0).Value = currentRecord(0)
              TargetDataGridView.Rows(CurrentRow).Cells(1).Value = currentRecord(1)
              TargetDataGridView.Rows(CurrentRow).Cells(2).Value = currentRecord(2)
              TargetDataGridView.Rows(CurrentRow).Cells(3).Value = currentRecord(3)
              TargetDataGridView.Rows(CurrentRow).Cells(4).Value = currentRecord(4)
              TargetDataGridView.Rows(CurrentRow).Cells(5).Value = currentRecord(5)
              TargetDataGridView.Rows(CurrentRow).Cells(6).Value = currentRecord(6)
              TargetDataGridView.Rows(CurrentRow).Cells(7).Value = currentRecord(7)
              TargetDataGridView.Rows(CurrentRow).Cells(8).Value = currentRecord(8)
              TargetDataGridView.Rows(CurrentRow).Cells(9).Value = currentRecord(9)
              TargetDataGridView.Rows(CurrentRow).Cells(10).Value = currentRecord(10)
              TargetDataGridView.Rows(CurrentRow).Cells(11).Value = currentRecord(11)
              TargetDataGridView.Rows(CurrentRow).Cells(12).Value = currentRecord(12)
              TargetDataGridView.Rows(CurrentRow).Cells(13).Value = currentRecord(13)
              TargetDataGridView.Rows(CurrentRow).Cells(14).Value = currentRecord(14)
              TargetDataGridView.Rows(CurrentRow).Cells(15).Value = currentRecord(15)
            End If
          Catch ex As MalformedLineException
            ' A line TextFieldParser cannot split, such as one with an unclosed quote, is counted
            ' and passed over, and the loop goes on with the next line. The per-line text set here
            ' is always replaced by the summary after the loop.
            _IsParseValid = False
            _SkipCount += 1
            _ParserMessage = "Line " & ex.Message & " is invalid.  Line skipped."
          End Try
        End While
        ' Example: two bad lines give "Error: 2 Lines from CSV-File were skipped.", or a higher
        ' number if an earlier call on this instance already skipped lines.
        If Not _IsParseValid Then
          _ParserMessage = String.Format("Error: {0} Lines from CSV-File were skipped.", _SkipCount)
        End If
      End Using

    End Sub

    ''' <summary>
    ''' Turns each data record into one insert statement built by IG_Transaction, tagged with the
    ''' queue id and this instance's account name. Exceptions other than MalformedLineException,
    ''' including any raised by IG_Transaction, leave the method.
    ''' </summary>
    Public Sub ParseTransactionsIntoDatabase(ActivityQueueID As Integer)
      Dim currentRecord As String()
      Dim IsHeaderRow As Boolean = True

      _IsParseValid = True

      Using MyReader As TextFieldParser = New TextFieldParser(_DownloadedFileName)
        MyReader.TextFieldType = FieldType.Delimited
        MyReader.Delimiters = New String() {","}
        MyReader.HasFieldsEnclosedInQuotes = True

        ' Skip HeaderLine
        MyReader.ReadLine()

        While Not MyReader.EndOfData
          Try
            ' The header line was already consumed by ReadLine above, so the first pass only
            ' clears this flag and reads nothing. The second pass reads the first data record, so
            ' no data line is lost. A file holding only the header gives no statements.
            If IsHeaderRow Then
              IsHeaderRow = False
            Else
              currentRecord = MyReader.ReadFields()
              ' The object is disposed right after its statement text is taken, so only the string
              ' is kept.
              Using dao As New IG_Transaction(currentRecord)
                InsertStatements.Add(dao.InsertStatement(ActivityQueueID, AccountName))
              End Using
            End If
          Catch ex As MalformedLineException
            _IsParseValid = False
            _SkipCount += 1
            _ParserMessage = "Line " & ex.Message & " is invalid.  Line skipped."
          End Try
        End While
      End Using

      ' Unlike the grid method, the summary is also written to the application log under the
      ' method name.
      If Not _IsParseValid Then
        _ParserMessage = String.Format("Error: {0} Lines from CSV-File were skipped.", _SkipCount)
        _MyAppLog.WriteLine(String.Format("Error: {0} Lines from CSV-File were skipped.", _SkipCount), MethodBase.GetCurrentMethod.Name.ToString)
      End If

    End Sub

    ''' <summary>
    ''' Works like the transactions method, but the header fields are kept and handed to ChartData
    ''' with every record, and ChartData can mark a row to be left out. Rows left out that way are
    ''' not counted in SkipCount and do not change IsParseValid.
    ''' </summary>
    Public Sub ParseChartDataIntoDatabase(ActivityQueueID As Integer)

      Dim currentRecord As String() = New String() {}
      Dim ColumnHeaders As String() = New String() {}
      Dim IsHeaderRow As Boolean = True

      _IsParseValid = True

      _MyAppLog.WriteLine(String.Format("Start Reading CSV-File: {0}", _DownloadedFileName), MethodBase.GetCurrentMethod.Name.ToString)

      Using MyReader As TextFieldParser = New TextFieldParser(_DownloadedFileName)
        MyReader.TextFieldType = FieldType.Delimited
        MyReader.Delimiters = New String() {","}
        MyReader.HasFieldsEnclosedInQuotes = True

        ' The header is read outside the Try, so a malformed first line throws out of the method
        ' instead of being skipped. On an empty file the loop below does not run.
        ColumnHeaders = MyReader.ReadFields()

        While Not MyReader.EndOfData
          Try
            currentRecord = MyReader.ReadFields()
            Using DataObject As New ChartData(currentRecord, ColumnHeaders)
              If Not DataObject.Chrt_IgnoreThisRow Then
                ' Uses the instrument name given to the constructor, not the account name.
                InsertStatements.Add(DataObject.InsertStatement(ActivityQueueID, _InstrumentName))
              End If
            End Using
          Catch ex As MalformedLineException
            _IsParseValid = False
            _SkipCount += 1
            _ParserMessage = "Line " & ex.Message & " is invalid.  Line skipped."
          End Try
        End While

      End Using

      If Not _IsParseValid Then
        _ParserMessage = String.Format("Error: {0} Lines from CSV-File were skipped.", _SkipCount)
        _MyAppLog.WriteLine(String.Format("Error: {0} Lines from CSV-File were skipped.", _SkipCount), MethodBase.GetCurrentMethod.Name.ToString)
      End If

      ' The logged count covers the whole list, including statements from earlier calls on this
      ' instance.
      _MyAppLog.WriteLine(String.Format("Completed Reading CSV-File: Insert-StatementCount: {0}", _InsertStatements.Count), MethodBase.GetCurrentMethod.Name.ToString)

    End Sub

  End Class

  ''' <summary>
  ''' Assigning FileFullPath reruns the name checks each time, but the row count is only computed in
  ''' the constructor. A later assignment therefore leaves ParsedRowCount at its old value, and
  ''' AccountName only changes when a later path passes.
  ''' </summary>
  Public Class TransactionsFileNameValidator

    Private _MyAppLog As ApplicationTraceListener

    Public ReadOnly Property isFileValid As Boolean
      Get
        Return _IsFileValid
      End Get
    End Property
    Public ReadOnly Property ValidationMessage As String
      Get
        Return _ValidationMessage
      End Get
    End Property
    Public ReadOnly Property AccountName As String
      Get
        Return _AccountName
      End Get
    End Property
    Public Property FileFullPath As String
      Set(value As String)
        _FileFullPath = value
        ValidateFileName()
      End Set
      Get
        Return _FileFullPath
      End Get
    End Property
    Public ReadOnly Property ParsedRowCount As Integer
      Get
        Return _ParsedRowCount
      End Get
    End Property

    Private _IsFileValid As Boolean = False
    Private _ValidationMessage As String
    Private _AccountName As String
    Private _FileFullPath As String
    Private _ParsedRowCount As Integer

    Public Sub New(AppTraceListener As ApplicationTraceListener, NewFileFullPath As String)
      _IsFileValid = False
      _MyAppLog = AppTraceListener
      _ValidationMessage = ""
      _AccountName = ""
      _ParsedRowCount = 0
      ' The fields are set first because the setter's validation overwrites them. EvaluateRowCount
      ' must come after it, since it reads the validity flag that validation sets.
      FileFullPath = NewFileFullPath
      EvaluateRowCount()
    End Sub

    Private Sub ValidateFileName()

      ' A VB string comparison with "" is also true for Nothing, so a null path gets this message
      ' too.
      If _FileFullPath = "" Then
        _ValidationMessage = "No File specified."
        _IsFileValid = False
        Exit Sub
      End If

      ' This check and the empty-path check return without writing to the log; the later
      ' rejections are logged.
      If Not File.Exists(_FileFullPath) Then
        _ValidationMessage = String.Format("This file does not exist: {0}", _FileFullPath)
        _IsFileValid = False
        Exit Sub
      End If


      ' The extension is upper-cased, so .csv, .CSV and .Csv all pass. A name without an extension
      ' gives an empty string and is rejected.
      If Path.GetExtension(_FileFullPath).ToUpper <> ".CSV" Then
        _ValidationMessage = String.Format("This file is not a csv-file: {0}", _FileFullPath)
        _MyAppLog.WriteLine(_ValidationMessage, "ValidateFileName")
        _IsFileValid = False
        Exit Sub
      End If

      ' "TransactionHistory-ABC-2" splits into {"TransactionHistory", "ABC", "2"}, and AccountName
      ' becomes "ABC". A name without a "-" after the prefix has no account part and is rejected.
      Dim FileNameParts As String() = Split(Path.GetFileNameWithoutExtension(_FileFullPath), "-")

      ' Split always returns at least one element, so part 0 exists even for a name with no "-".
      ' The prefix must equal "TransactionHistory" as a whole.
      If FileNameParts(0) <> "TransactionHistory" OrElse FileNameParts.Length < 2 Then
        _ValidationMessage = String.Format("This file is not a IG-TransactionHistroy file: {0}", _FileFullPath)
        _MyAppLog.WriteLine(_ValidationMessage, "ValidateFileName")
        _IsFileValid = False
        Exit Sub
      End If

      ' Only the second part is kept; anything after a further "-" is dropped.
      _AccountName = FileNameParts(1)

      _IsFileValid = True

    End Sub

    ''' <summary>
    ''' Counts raw text lines after the first: a header plus three lines gives 3, and a header-only
    ''' or empty file gives 0. Blank lines, and the extra lines of a quoted field that spans lines,
    ''' are counted too, so the figure can differ from the number of records TextFieldParser
    ''' returns. A read error sets the count to -1 and replaces ValidationMessage, but isFileValid
    ''' stays true.
    ''' </summary>
    Private Sub EvaluateRowCount()

      If isFileValid Then
        Dim IsHeaderRow As Boolean = True
        _ParsedRowCount = 0

        Try
          Using TransactionReader As StreamReader = New StreamReader(FileFullPath)
            While TransactionReader.ReadLine() IsNot Nothing
              If IsHeaderRow Then
                IsHeaderRow = False
              Else
                _ParsedRowCount += 1
              End If
            End While
          End Using
        Catch ex As Exception
          _ValidationMessage = String.Format("An error occurred: {0}", ex.Message)
          _ParsedRowCount = -1
        End Try

      End If

    End Sub

  End Class

  ''' <summary>
  ''' Follows the same flow as TransactionsFileNameValidator, but splits the file name on "_",
  ''' accepts five source prefixes and derives an instrument name instead of an account name.
  ''' </summary>
  Public Class ChartDataFileNameValidator

    Private _MyAppLog As ApplicationTraceListener

    Public ReadOnly Property isFileValid As Boolean
      Get
        Return _IsFileValid
      End Get
    End Property
    Public ReadOnly Property ValidationMessage As String
      Get
        Return _ValidationMessage
      End Get
    End Property
    Public ReadOnly Property InstrumentName As String
      Get
        Return _InstrumentName
      End Get
    End Property
    Public Property FileFullPath As String
      Set(value As String)
        _FileFullPath = value
        ValidateFileName()
      End Set
      Get
        Return _FileFullPath
      End Get
    End Property
    Public ReadOnly Property ParsedRowCount As Integer
      Get
        Return _ParsedRowCount
      End Get
    End Property
    Public ReadOnly Property TradingviewFilename As String
      Get
        Return _TradingViewFilename
      End Get
    End Property


    Private _IsFileValid As Boolean = False
    Private _ValidationMessage As String
    Private _InstrumentName As String
    Private _FileFullPath As String
    Private _ParsedRowCount As Integer
    Private _TradingViewFilename As String

    Public Sub New(AppTraceListener As ApplicationTraceListener, NewFileFullPath As String)
      _IsFileValid = False
      _MyAppLog = AppTraceListener
      _ValidationMessage = ""
      _InstrumentName = ""
      _ParsedRowCount = 0
      ' Same ordering as the transactions validator: defaults first, then validation through the
      ' setter, then the row count, which depends on the validation result.
      FileFullPath = NewFileFullPath
      EvaluateRowCount()
    End Sub

    Private Sub ValidateFileName()

      If _FileFullPath = "" Then
        _ValidationMessage = "No File specified."
        _IsFileValid = False
        Exit Sub
      End If

      If Not File.Exists(_FileFullPath) Then
        _ValidationMessage = String.Format("This file does not exist: {0}", _FileFullPath)
        _IsFileValid = False
        Exit Sub
      End If


      If Path.GetExtension(_FileFullPath).ToUpper <> ".CSV" Then
        _ValidationMessage = String.Format("This file is not a csv-file: {0}", _FileFullPath)
        _MyAppLog.WriteLine(_ValidationMessage, "ValidateFileName")
        _IsFileValid = False
        Exit Sub
      End If

      Dim FileNameParts As String() = Split(Path.GetFileNameWithoutExtension(_FileFullPath), "_")

      ' And evaluates every comparison, so a name is rejected only when part 0 equals none of the
      ' five prefixes. The whole first part must match, so "IGX_ABC" fails.
      If FileNameParts(0) <> "TradingView" And
        FileNameParts(0) <> "IG" And
        FileNameParts(0) <> "FirstRate" And
        FileNameParts(0) <> "CBOE" And
        FileNameParts(0) <> "CME" Then
        _ValidationMessage = String.Format("This file is not a ChartData file: {0}", _FileFullPath)
        _MyAppLog.WriteLine(_ValidationMessage, "ValidateFileName")
        _IsFileValid = False
        Exit Sub
      End If

      ' Removes every "TradingView_" from the base name and leaves other prefixes in place. For
      ' example, "TradingView_ABC_1D.csv" gives "ABC_1D", while "IG_ABC.csv" gives "IG_ABC".
      _InstrumentName = Replace(Path.GetFileNameWithoutExtension(_FileFullPath), "TradingView_", "")

      _IsFileValid = True

    End Sub

    ''' <summary>
    ''' Same counting as the transactions validator: lines after the first are counted, a read error
    ''' gives -1 with a message, and an invalid file keeps 0.
    ''' </summary>
    Private Sub EvaluateRowCount()

      If isFileValid Then
        Dim IsHeaderRow As Boolean = True
        _ParsedRowCount = 0

        Try
          Using TransactionReader As StreamReader = New StreamReader(FileFullPath)
            While TransactionReader.ReadLine() IsNot Nothing
              If IsHeaderRow Then
                IsHeaderRow = False
              Else
                _ParsedRowCount += 1
              End If
            End While
          End Using
        Catch ex As Exception
          _ValidationMessage = String.Format("An error occurred: {0}", ex.Message)
          _ParsedRowCount = -1
        End Try

      End If

    End Sub

  End Class

End Namespace
