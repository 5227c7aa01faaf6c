' A dialog that checks a chart-data CSV named at program start, shows or collects its instrument
' mapping, and on confirmation stores the mapping and renames the file with a "TradingView_"
' prefix. On Load, ValidateInputFullPath sets isInputFullPathValid; when that is true, the mapping
' is read into five text boxes. The Validated handlers and PrepareButtonEnabler keep btnPrepare
' enabled only while all five per-field flags are true. btnPrepare_Click reads
' isInputFullPathValid again, so the button either prepares the file or, after a failed check,
' only closes the form.
Imports System.IO
Imports System.Reflection
Imports TELLERO.Startup
Imports CfdDataLoaderSys.AppController

Public Class PreapareTradingViewChartData
    ''' <summary>
    ''' One flag per text box. PrepareButtonEnabler enables btnPrepare only when all five are true.
    ''' </summary>
    Private txtInstrumentNameIsValid As Boolean = False
    Private txtStockExchangeIsValid As Boolean = False
    Private txtIndexNameIsValid As Boolean = False
    Private txtRegularTradingStartIsValid As Boolean = False
    Private txtRegularTradingEndIsValid As Boolean = False
    ''' <summary>
    ''' Written by ValidateInputFullPath and read by btnPrepare_Click to choose between preparing
    ''' the file and just closing.
    ''' </summary>
    Private isInputFullPathValid As Boolean
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
    Private _InsertStatements As New List(Of String)
    ''' <summary>
    ''' Returns the form's own list, not a copy, so changes a caller makes to it also appear in
    ''' _InsertStatements.
    ''' </summary>
    Public ReadOnly Property InsertStatements() As List(Of String)
        Get
            Return _InsertStatements
        End Get
    End Property

    Private Sub PreapareTradingViewChartData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' display filename to the screen
        lblFilename.Text = Programm.MyStartupParams.StartupFileName
        ' validate exists, content and condition
        isInputFullPathValid = ValidateInputFullPath(Programm.MyStartupParams.StartupFileName)
        ' When the checks fail, DisplayError has already hidden the mapping panel and turned the
        ' button into "Exit", so nothing is loaded.
        If isInputFullPathValid Then
            ' first check my mapping's known values
            Try
                ' The Using block disposes this loader before the form continues. Its values are
                ' read from TradingViewMappingBo after GetTradingViewMapping has run.
                Using impTablData As New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(Programm.MyStartupParams.StartupFileName,
                                                                                            Programm.MyAppLog,
                                                                                            Programm.MyAppSettings)
                    impTablData.GetTradingViewMapping()
                    lblTradingViewKey.Text = Trim(impTablData.TradingViewMappingBo.TradingViewMappingKey)
                    lblMappingID.Text = impTablData.TradingViewMappingBo.TradingViewMappingID
                    txtInstrumentName.Text = Trim(impTablData.TradingViewMappingBo.TradingViewInstrumentName)
                    ' A loaded value counts as valid when it is not empty, until the field's
                    ' Validated event checks it again.
                    txtInstrumentNameIsValid = txtInstrumentName.Text <> ""
                    txtStockExchange.Text = Trim(impTablData.TradingViewMappingBo.TradingViewStockExchange)
                    txtStockExchangeIsValid = txtStockExchange.Text <> ""
                    txtIndexName.Text = Trim(impTablData.TradingViewMappingBo.TradingViewIndexName)
                    txtIndexNameIsValid = txtIndexName.Text <> ""
                    txtRegularTradingStart.Text = Trim(impTablData.TradingViewMappingBo.TradingViewRegularTimeStart)
                    txtRegularTradingStartIsValid = txtRegularTradingStart.Text <> ""
                    txtRegularTradingEnd.Text = Trim(impTablData.TradingViewMappingBo.TradingViewRegularTimeEnd)
                    txtRegularTradingEndIsValid = txtRegularTradingEnd.Text <> ""
                End Using
            Catch ex As Exception
                ' Errors are only logged. The check below still runs on whatever lblMappingID
                ' holds, so a failed load is not reported separately on the form.
                Programm.MyAppLog.WriteLine(String.Format("Failed: {0}", ex.Message), MethodBase.GetCurrentMethod.Name.ToString)
            End Try
            ' A mapping ID of "0" marks an unknown instrument: the user must fill the fields, and
            ' the button stays disabled until PrepareButtonEnabler finds all five filled. Any
            ' other ID counts as known.
            If lblMappingID.Text = "0" Then
                lblResult.Text = "This instrument is not yet known. Please enter its values."
                lblResult.ForeColor = Color.Red
                btnPrepare.Enabled = False
                txtInstrumentName.Select()
            Else
                lblResult.Text = "Ready for Prepare. Go ahead."
                lblResult.ForeColor = Color.Green
                btnPrepare.Enabled = True
                btnPrepare.Select()
            End If
        End If

    End Sub

    Private Sub btnPrepare_Click(sender As Object, e As EventArgs) Handles btnPrepare.Click
        If isInputFullPathValid Then
            ' This is a separate loader from the one used in Load. The only values it takes from
            ' the form are the five trimmed texts set below.
            Using impTablData As New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(Programm.MyStartupParams.StartupFileName,
                                                                                            Programm.MyAppLog,
                                                                                            Programm.MyAppSettings)
                impTablData.TradingViewMappingBo.TradingViewInstrumentName = Trim(txtInstrumentName.Text)
                impTablData.TradingViewMappingBo.TradingViewStockExchange = Trim(txtStockExchange.Text)
                impTablData.TradingViewMappingBo.TradingViewIndexName = Trim(txtIndexName.Text)
                impTablData.TradingViewMappingBo.TradingViewRegularTimeStart = Trim(txtRegularTradingStart.Text)
                impTablData.TradingViewMappingBo.TradingViewRegularTimeEnd = Trim(txtRegularTradingEnd.Text)
                ' The mapping is stored before the rename. If File.Move fails, for example
                ' because the target name already exists, the mapping stays stored, the file
                ' keeps its old name and the form shows why.
                impTablData.InsertOrUpdateTradingViewMapping()
            End Using
            ' rename filename
            Dim startupFileNameFullPath As String = Path.GetFullPath(Programm.MyStartupParams.StartupFileName)
            Dim filename As String = Path.GetFileName(Programm.MyStartupParams.StartupFileName)
            ' Removing the file name from the full path leaves the directory, ending in its
            ' separator, which Path.Combine joins with the new name.
            Dim filepath As String = Replace(startupFileNameFullPath, filename, "")
            ' The prefix is what marks a file as done: ValidateInputFullPath rejects any file name
            ' containing "TradingView", so a renamed file reports "already prepared" if opened
            ' again. Example: "ES_5M.csv" becomes "TradingView_ES_5M.csv".
            filename = String.Format("TradingView_{0}", filename)
            Dim NewFileName As String = Path.Combine(filepath, filename)
            Try
                ' Only IOException is handled here. Other exceptions from File.Move are not caught
                ' in this method.
                File.Move(Programm.MyStartupParams.StartupFileName, NewFileName)
            Catch ex As IOException
                Programm.MyAppLog.WriteLine(String.Format("Failed: {0}", ex.Message), MethodBase.GetCurrentMethod.Name.ToString)
                lblResult.Text = String.Format("The file could not be renamed. {0}", ex.Message)
                lblResult.ForeColor = Color.Red
                Exit Sub
            End Try
            ApplicationSounds.PlaySoundSuccess3(Programm.MyAppSettings.SoundsEnabled)
            ' DoEvents processes pending window messages so the form updates before the UI thread
            ' blocks. The form then stays open for 1.2 seconds after the sound starts, and then
            ' closes.
            Application.DoEvents()
            System.Threading.Thread.Sleep(1200)
        End If

        ' Also reached when the path checks failed; in that case the button reads "Exit" and
        ' closing is all it does.
        Me.Close()
    End Sub
    ''' <summary>
    ''' All three name checks run, even when an earlier one has already failed, so the last failing
    ''' check decides the message. Example: a missing file named "TradingView_ES.csv" shows "already
    ''' prepared", not "does not exist". Contains is case-sensitive. The content check runs only
    ''' while the flag is still true, so a missing file is never opened.
    ''' </summary>
    Private Function ValidateInputFullPath(InputFullPath As String) As Boolean
        isInputFullPathValid = True
        Dim CsvRowString As String = Nothing
        If Not File.Exists(InputFullPath) Then
            isInputFullPathValid = False
            lblResult.Text = "This file does not exist any more."
            DisplayError()
        End If
        If Path.GetFileName(InputFullPath).Contains("TransactionHistory") Then
            isInputFullPathValid = False
            lblResult.Text = "This is not a TradingView ChartData File."
            DisplayError()
        End If
        If Path.GetFileName(InputFullPath).Contains("TradingView") Then
            isInputFullPathValid = False
            lblResult.Text = "This file is allready prepared. No action required."
            DisplayError()
        End If
        If isInputFullPathValid Then
            ' validate FileContent and Condition
            Using FileStr As New StreamReader(InputFullPath)
                CsvRowString = FileStr.ReadLine
                ' Only the start of the header is compared, so "time,open,high,low,close,Volume"
                ' passes. An empty file makes ReadLine return Nothing, which also fails.
                If CsvRowString Is Nothing OrElse Not CsvRowString.StartsWith("time,open,high,low,close") Then
                    isInputFullPathValid = False
                    lblResult.Text = "This CSV-File does not have the required structure."
                    DisplayError()
                End If
            End Using
        End If

        Return isInputFullPathValid
    End Function
    ''' <summary>
    ''' Used by every failed check. The Enabled button labelled "Exit" lets the user close the form,
    ''' because btnPrepare_Click skips all work while isInputFullPathValid is False.
    ''' </summary>
    Private Sub DisplayError()
        pnlInstrumentMapping.Visible = False
        lblResult.ForeColor = Color.Red
        btnPrepare.Text = "Exit"
        btnPrepare.Enabled = True
        btnPrepare.Select()
    End Sub
    ''' <summary>
    ''' Validated fires when focus leaves the box, including through the Enter-key jumps in
    ''' txtBox_KeyDown. Text made only of spaces counts as empty, matching the Trim applied when the
    ''' value is stored.
    ''' </summary>
    Private Sub txtInstrumentName_Validated(sender As Object, e As EventArgs) Handles txtInstrumentName.Validated
        If Trim(txtInstrumentName.Text) = "" Then
            txtInstrumentNameIsValid = False
        Else
            txtInstrumentNameIsValid = True
        End If
        PrepareButtonEnabler()
    End Sub
    Private Sub txtStockExchange_Validated(sender As Object, e As EventArgs) Handles txtStockExchange.Validated
        If Trim(txtStockExchange.Text) = "" Then
            txtStockExchangeIsValid = False
        Else
            txtStockExchangeIsValid = True
        End If
        PrepareButtonEnabler()
    End Sub
    Private Sub txtIndexName_Validated(sender As Object, e As EventArgs) Handles txtIndexName.Validated
        If Trim(txtIndexName.Text) = "" Then
            txtIndexNameIsValid = False
        Else
            txtIndexNameIsValid = True
        End If
        PrepareButtonEnabler()
    End Sub
    Private Sub txtRegularTradingStart_Validated(sender As Object, e As EventArgs) Handles txtRegularTradingStart.Validated
        If Trim(txtRegularTradingStart.Text) = "" Then
            txtRegularTradingStartIsValid = False
        Else
            txtRegularTradingStartIsValid = True
        End If
        PrepareButtonEnabler()
    End Sub
    Private Sub txtRegularTradingEnd_Validated(sender As Object, e As EventArgs) Handles txtRegularTradingEnd.Validated
        If Trim(txtRegularTradingEnd.Text) = "" Then
            txtRegularTradingEndIsValid = False
        Else
            txtRegularTradingEndIsValid = True
        End If
        PrepareButtonEnabler()
    End Sub
    ''' <summary>
    ''' The five flags are combined with And, which evaluates all of them. When any flag is false,
    ''' the message depends on the mapping ID: an unknown instrument asks for its values, and a
    ''' known one whose field was cleared is told that empty fields are not allowed.
    ''' </summary>
    Private Sub PrepareButtonEnabler()
        If txtInstrumentNameIsValid And
            txtStockExchangeIsValid And
            txtIndexNameIsValid And
            txtRegularTradingStartIsValid And
            txtRegularTradingEndIsValid Then
            ' all fields has been entered
            lblResult.Text = "Ready for Prepare. Go ahead."
            lblResult.ForeColor = Color.Green
            btnPrepare.Enabled = True
        Else
            ' lblMappingID is set only in Load, so this check reflects the mapping as loaded, not
            ' the values being edited.
            If lblMappingID.Text = "0" Then
                lblResult.Text = "This instrument is not yet known. Please input its values."
                lblResult.ForeColor = Color.Red
                btnPrepare.Enabled = False
            Else
                lblResult.Text = "Empty fields are not allowed."
                lblResult.ForeColor = Color.Red
                btnPrepare.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Enter moves focus around a loop of the five boxes: InstrumentName, StockExchange, IndexName,
    ''' RegularTradingStart, RegularTradingEnd, and back to InstrumentName. The sender is matched by
    ''' control name, so renaming a box in the designer breaks its jump.
    ''' </summary>
    Private Sub txtBox_KeyDown(ByVal sender As Object,
                               ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRegularTradingEnd.KeyDown,
                                                                                     txtRegularTradingStart.KeyDown,
                                                                                     txtIndexName.KeyDown,
                                                                                     txtStockExchange.KeyDown,
                                                                                     txtInstrumentName.KeyDown
        If e.KeyCode = Keys.Enter Then
            'move the focus to the desired control
            If CType(sender, TextBox).Name = "txtRegularTradingEnd" Then
                txtInstrumentName.Focus()
            End If
            If CType(sender, TextBox).Name = "txtRegularTradingStart" Then
                txtRegularTradingEnd.Focus()
            End If
            If CType(sender, TextBox).Name = "txtIndexName" Then
                txtRegularTradingStart.Focus()
            End If
            If CType(sender, TextBox).Name = "txtStockExchange" Then
                txtIndexName.Focus()
            End If
            If CType(sender, TextBox).Name = "txtInstrumentName" Then
                txtStockExchange.Focus()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs a full chart-data import of one fixed file through DoImportChartDataCsvFile. It is
    ''' independent of the startup file and of the form's validation state.
    ''' </summary>
    Private Sub btnDebugImportChartData_Click(sender As Object, e As EventArgs) Handles btnDebugImportChartData.Click
        Dim Filename As String = "R:\DEV_CENTER\TELLERO\CFD_DataLoader\FirstRate_ES_AdjAbsolute_5M.csv"
        Using impData As New CfdDataLoaderSys.BusinessLogic.ImportAndUploadData(Filename, Programm.MyAppLog, Programm.MyAppSettings)
            impData.DoImportChartDataCsvFile()
        End Using
    End Sub
End Class
