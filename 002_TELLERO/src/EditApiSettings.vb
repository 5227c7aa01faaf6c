''' <summary>
''' A dialog that edits the API key, user and password held on Startup.Programm.DlgInterface, which
''' acts as the exchange object with whoever opened the form. Load copies trimmed values from it
''' into the text boxes, passing a non-empty password through DecryptData. Save writes the values
''' back, passing a non-empty password through EncryptData, and sets RequestedAction to "SAVE";
''' Cancel sets "CANCEL", so the caller can read RequestedAction after the form closes. The test
''' button writes the current inputs into the same object before handing it to
''' ApiController.DoLogin. A borderless button inside the password box unmasks the text only while
''' the mouse is held down.
''' </summary>
Public Class EditApiSettings
    Private ReadOnly _es As New CfdDataLoaderSys.AppController.EncryptionServices("ENCRYPTION_KEY_PLACEHOLDER")
    Private WithEvents BtnShowPassword As New Button

    Private Sub EditApiSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblAccountInfo.Text = $"Account: {Startup.Programm.DlgInterface.AccountName} ({Startup.Programm.DlgInterface.AccountDescription})"
        txtApiKey.Text = Startup.Programm.DlgInterface.ApiKey.Trim
        txtApiUser.Text = Startup.Programm.DlgInterface.ApiUser.Trim

        ' The eye button takes the box's client height plus 2 and sits at x = client width − 25 −
        ' 1, y = −1, so it covers the box's right edge; a client width of 200 puts it at x 174.
        BtnShowPassword.Size = New Size(25, txtApiPassword.ClientSize.Height + 2)
        BtnShowPassword.Location = New Point(txtApiPassword.ClientSize.Width - BtnShowPassword.Width - 1, -1)
        BtnShowPassword.FlatStyle = FlatStyle.Flat
        BtnShowPassword.Cursor = Cursors.Default
        BtnShowPassword.Image = New Bitmap(My.Resources.PasswordEye)
        BtnShowPassword.FlatAppearance.BorderSize = 0
        ' Removing before adding keeps each mouse handler attached at most once, even if this code
        ' runs more than once.
        RemoveHandler BtnShowPassword.MouseDown, AddressOf BtnShowPassword_MouseDown
        AddHandler BtnShowPassword.MouseDown, AddressOf BtnShowPassword_MouseDown
        RemoveHandler BtnShowPassword.MouseUp, AddressOf BtnShowPassword_MouseUp
        AddHandler BtnShowPassword.MouseUp, AddressOf BtnShowPassword_MouseUp
        txtApiPassword.Controls.Add(BtnShowPassword)

        ' An empty or whitespace-only stored password skips DecryptData, so the box simply stays
        ' blank.
        If String.IsNullOrEmpty(Startup.Programm.DlgInterface.ApiPassword.Trim) Then
            txtApiPassword.Text = ""
        Else
            txtApiPassword.Text = _es.DecryptData(Startup.Programm.DlgInterface.ApiPassword.Trim)
        End If

        ' Test API-Connection Result Label
        lblTestLoginResult.Text = ""
        btnSave.Enabled = True
        ' Test login needs all three trimmed fields filled; a field holding only spaces counts as
        ' empty.
        btnApiTestLogin.Enabled = (txtApiKey.Text.Trim <> "" AndAlso txtApiUser.Text.Trim <> "" AndAlso txtApiPassword.Text.Trim <> "")
    End Sub

    Private Sub EditApiSettings_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Validation runs once the form is visible, so required fields that start empty are
        ' flagged without waiting for a focus change.
        ValidateTextInput()
    End Sub

    ' Enter/Return key pressed while in a TextBox => process like tab:
    Private Sub TextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtApiKey.KeyPress, txtApiUser.KeyPress, txtApiPassword.KeyPress
        ' Enter pressed?
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            ' Mark event as handled, so that the beep sound is not generated anymore.
            e.Handled = True
            ' Focus moves forward through tab stops, including nested controls, and wraps from the
            ' last control to the first.
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Startup.Programm.DlgInterface.ApiKey = txtApiKey.Text.Trim
        Startup.Programm.DlgInterface.ApiUser = txtApiUser.Text.Trim
        ' A blank password is stored as an empty string instead of being encrypted, which matches
        ' the blank check in Load.
        If String.IsNullOrEmpty(txtApiPassword.Text.Trim) Then
            Startup.Programm.DlgInterface.ApiPassword = ""
        Else
            Startup.Programm.DlgInterface.ApiPassword = _es.EncryptData(txtApiPassword.Text.Trim)
        End If
        ' The caller distinguishes saving from cancelling only through this value.
        Startup.Programm.DlgInterface.RequestedAction = "SAVE"
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Startup.Programm.DlgInterface.RequestedAction = "CANCEL"
        Me.Close()
    End Sub

    Private Sub btnApiTestLogin_Click(sender As Object, e As EventArgs) Handles btnApiTestLogin.Click
        lblTestLoginResult.Text = ""
        Using apic As New CfdDataLoaderSys.BusinessLogic.ApiController(Startup.Programm.MyAppLog, Startup.Programm.MyAppSettings)
            Startup.Programm.DlgInterface.ApiKey = txtApiKey.Text.Trim
            Startup.Programm.DlgInterface.ApiUser = txtApiUser.Text.Trim
            ' DoLogin receives its credentials through the shared object, so the current inputs,
            ' with the password encrypted, are written there first.
            Startup.Programm.DlgInterface.ApiPassword = _es.EncryptData(txtApiPassword.Text.Trim)
            apic.DoLogin(Startup.Programm.DlgInterface)
            ' The outcome is reported in the label, red with the ApiController's message on
            ' failure and green on success.
            If apic.HasError Then
                lblTestLoginResult.Text = "API-Connection failed. " & apic.ErrorMessage
                lblTestLoginResult.ForeColor = Color.Red
            Else
                lblTestLoginResult.Text = "API-Connection successfully tested."
                lblTestLoginResult.ForeColor = Color.Green
            End If
        End Using
    End Sub

    Private Sub BtnShowPassword_MouseDown(sender As Object, e As MouseEventArgs)
        txtApiPassword.BackColor = Color.Gainsboro
        ' A PasswordChar of ChrW(0) shows the plain text while the button is held, and the grey
        ' background marks that state.
        txtApiPassword.PasswordChar = Microsoft.VisualBasic.ChrW(0)
    End Sub

    Private Sub BtnShowPassword_MouseUp(sender As Object, e As MouseEventArgs)
        txtApiPassword.BackColor = SystemColors.Window
        ' Releasing the button restores the mask and the normal background.
        txtApiPassword.PasswordChar = Microsoft.VisualBasic.ChrW(42)
    End Sub

    Private Sub txtAll_TextChanged(sender As Object, e As EventArgs) Handles txtApiKey.TextChanged, txtApiPassword.TextChanged, txtApiUser.TextChanged
        ' Save stays enabled after any edit; only the test button depends on all three fields
        ' being filled.
        btnSave.Enabled = True
        btnApiTestLogin.Enabled = (txtApiKey.Text.Trim <> "" AndAlso txtApiUser.Text.Trim <> "" AndAlso txtApiPassword.Text.Trim <> "")
    End Sub

    Private Sub txtApiKey_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtApiKey.Validating
        ValidateTextInput()
    End Sub

    Private Sub txtApiUser_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtApiUser.Validating
        ValidateTextInput()
    End Sub

    Private Sub txtApiPassword_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtApiPassword.Validating
        ValidateTextInput()
    End Sub

    ''' <summary>
    ''' Each field is checked on its own, so several can be marked at once: an empty or
    ''' whitespace-only field gets a red background and an error-provider message, and a filled one
    ''' has both cleared.
    ''' </summary>
    Private Function ValidateTextInput() As Boolean
        If String.IsNullOrEmpty(txtApiKey.Text.Trim) Then
            txtApiKey.BackColor = Color.Red
            erpApiKey.SetError(txtApiKey, "API-KEY is required.")
        Else
            txtApiKey.BackColor = SystemColors.Window
            erpApiKey.Clear()
        End If

        If String.IsNullOrEmpty(txtApiUser.Text.Trim) Then
            txtApiUser.BackColor = Color.Red
            erpApiUser.SetError(txtApiUser, "API-Username is required.")
        Else
            txtApiUser.BackColor = SystemColors.Window
            erpApiUser.Clear()
        End If

        If String.IsNullOrEmpty(txtApiPassword.Text.Trim) Then
            txtApiPassword.BackColor = Color.Red
            erpApiPassword.SetError(txtApiPassword, "API-Password is required.")
        Else
            txtApiPassword.BackColor = SystemColors.Window
            erpApiPassword.Clear()
        End If

        Return False
    End Function
End Class
