Imports CfdDataLoaderSys.BusinessLogic
Imports TELLERO.Startup

Public Class ViewTransactions

    Private Sub ViewTransactions_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The title reads IsUpdateRequired from a check that must already have run on
        ' Programm.MySoftwareUpdate before the form loads, because this form never starts a check
        ' itself.
        If Programm.MySoftwareUpdate.IsUpdateRequired = True Then
            Me.Text = String.Format("Cfd-Data Loader - Desktop  ({0})  An Update is available!", Programm.CurrentVersion)
        Else
            Me.Text = String.Format("Cfd-Data Loader - Desktop  ({0})", Programm.CurrentVersion)
        End If

        ShowTransactionsData()

    End Sub

    Private Sub ShowTransactionsData()

        ' The file name is checked before any parsing starts. The account name the validator takes
        ' from it is handed on to the parser.
        Dim myTransactionsFileNameValidator As New TransactionsFileNameValidator(Programm.MyAppLog, Programm.MyStartupParams.StartupFileName)
        'Check FileName
        If myTransactionsFileNameValidator.isFileValid = False Then
            Programm.MyAppLog.WriteLine(String.Format("Invalid FileName: {0}", myTransactionsFileNameValidator.ValidationMessage), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            lblMessage.Text = myTransactionsFileNameValidator.ValidationMessage
            ' On a rejected name the grid gets no rows and the label shows the validator's reason,
            ' which is also written to the application log.
            Exit Sub
        End If

        Dim myCsvParser As New CsvParser(Programm.MyStartupParams.StartupFileName, myTransactionsFileNameValidator.AccountName, "", Programm.MyAppLog)
        myCsvParser.ParseIntoDataGridView(dgvTransactions)
        ' A parse failure is not logged here; only the parser's own message is put in the label.
        If myCsvParser.IsParseValid = False Then
            lblMessage.Text = myCsvParser.ParserMessage
        End If

    End Sub

End Class
