<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditConfig))
        Me.tbMain = New System.Windows.Forms.TabControl()
        Me.tbPageLogin = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvAccountData = New System.Windows.Forms.DataGridView()
        Me.pnlRegistration = New System.Windows.Forms.Panel()
        Me.btnAddFirewallRule = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnRegister = New System.Windows.Forms.Button()
        Me.btnRequest = New System.Windows.Forms.Button()
        Me.txtToken = New System.Windows.Forms.TextBox()
        Me.lblToken = New System.Windows.Forms.Label()
        Me.txtUserEmailAddress = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlAddAccount = New System.Windows.Forms.Panel()
        Me.cbxDemo = New System.Windows.Forms.CheckBox()
        Me.txtAccountName = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtAccountReference = New System.Windows.Forms.TextBox()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.lblErrorMessage = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnAddNewAccount = New System.Windows.Forms.Button()
        Me.tbPageService = New System.Windows.Forms.TabPage()
        Me.txtOperationalUntil = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOperationalFrom = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtIntervall = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblStartType = New System.Windows.Forms.Label()
        Me.lblStartTypeWarning = New System.Windows.Forms.Label()
        Me.btnStartService = New System.Windows.Forms.Button()
        Me.btnStopService = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.imgServiceStatusImage = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblServiceStatus = New System.Windows.Forms.Label()
        Me.tbPageLog = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lblRefreshLog = New System.Windows.Forms.Label()
        Me.rbShowServiceLog = New System.Windows.Forms.RadioButton()
        Me.rbShowApplicationLog = New System.Windows.Forms.RadioButton()
        Me.lblTypeOfLog = New System.Windows.Forms.Label()
        Me.rtbLogContent = New System.Windows.Forms.RichTextBox()
        Me.erpSyncValues = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.lblRestartRequired = New System.Windows.Forms.Label()
        Me.tbMain.SuspendLayout()
        Me.tbPageLogin.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.dgvAccountData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRegistration.SuspendLayout()
        Me.pnlAddAccount.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tbPageService.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.imgServiceStatusImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbPageLog.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.erpSyncValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbMain
        '
        Me.tbMain.Controls.Add(Me.tbPageLogin)
        Me.tbMain.Controls.Add(Me.tbPageService)
        Me.tbMain.Controls.Add(Me.tbPageLog)
        Me.tbMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMain.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbMain.ItemSize = New System.Drawing.Size(250, 40)
        Me.tbMain.Location = New System.Drawing.Point(0, 0)
        Me.tbMain.Name = "tbMain"
        Me.tbMain.SelectedIndex = 0
        Me.tbMain.Size = New System.Drawing.Size(980, 861)
        Me.tbMain.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tbMain.TabIndex = 1
        '
        'tbPageLogin
        '
        Me.tbPageLogin.BackColor = System.Drawing.Color.White
        Me.tbPageLogin.Controls.Add(Me.TableLayoutPanel1)
        Me.tbPageLogin.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbPageLogin.Location = New System.Drawing.Point(4, 44)
        Me.tbPageLogin.Name = "tbPageLogin"
        Me.tbPageLogin.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPageLogin.Size = New System.Drawing.Size(972, 813)
        Me.tbPageLogin.TabIndex = 0
        Me.tbPageLogin.Text = "Accounts"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 1.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 98.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 1.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.dgvAccountData, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlRegistration, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlAddAccount, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblErrorMessage, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 1, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(966, 807)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'dgvAccountData
        '
        Me.dgvAccountData.AllowUserToAddRows = False
        Me.dgvAccountData.AllowUserToDeleteRows = False
        Me.dgvAccountData.BackgroundColor = System.Drawing.Color.PaleTurquoise
        Me.dgvAccountData.ColumnHeadersHeight = 50
        Me.dgvAccountData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvAccountData.GridColor = System.Drawing.SystemColors.Control
        Me.dgvAccountData.Location = New System.Drawing.Point(12, 123)
        Me.dgvAccountData.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.dgvAccountData.Name = "dgvAccountData"
        Me.dgvAccountData.RowHeadersWidth = 40
        Me.dgvAccountData.RowTemplate.Height = 45
        Me.dgvAccountData.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvAccountData.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvAccountData.Size = New System.Drawing.Size(940, 361)
        Me.dgvAccountData.TabIndex = 5
        '
        'pnlRegistration
        '
        Me.pnlRegistration.BackColor = System.Drawing.Color.LemonChiffon
        Me.pnlRegistration.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRegistration.Controls.Add(Me.btnAddFirewallRule)
        Me.pnlRegistration.Controls.Add(Me.Label7)
        Me.pnlRegistration.Controls.Add(Me.btnReset)
        Me.pnlRegistration.Controls.Add(Me.btnRegister)
        Me.pnlRegistration.Controls.Add(Me.btnRequest)
        Me.pnlRegistration.Controls.Add(Me.txtToken)
        Me.pnlRegistration.Controls.Add(Me.lblToken)
        Me.pnlRegistration.Controls.Add(Me.txtUserEmailAddress)
        Me.pnlRegistration.Controls.Add(Me.Label1)
        Me.pnlRegistration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRegistration.Location = New System.Drawing.Point(12, 23)
        Me.pnlRegistration.Name = "pnlRegistration"
        Me.pnlRegistration.Size = New System.Drawing.Size(940, 94)
        Me.pnlRegistration.TabIndex = 0
        '
        'btnAddFirewallRule
        '
        Me.btnAddFirewallRule.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddFirewallRule.Location = New System.Drawing.Point(389, 52)
        Me.btnAddFirewallRule.Name = "btnAddFirewallRule"
        Me.btnAddFirewallRule.Size = New System.Drawing.Size(218, 32)
        Me.btnAddFirewallRule.TabIndex = 7
        Me.btnAddFirewallRule.Text = "Add Firewall Rule SQL-AZURE"
        Me.btnAddFirewallRule.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(398, 54)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(30, 30)
        Me.Label7.TabIndex = 6
        '
        'btnReset
        '
        Me.btnReset.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.Location = New System.Drawing.Point(778, 52)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(121, 39)
        Me.btnReset.TabIndex = 4
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnRegister
        '
        Me.btnRegister.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegister.Location = New System.Drawing.Point(651, 52)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(121, 39)
        Me.btnRegister.TabIndex = 2
        Me.btnRegister.Text = "Register now"
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'btnRequest
        '
        Me.btnRequest.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRequest.Location = New System.Drawing.Point(651, 10)
        Me.btnRequest.Name = "btnRequest"
        Me.btnRequest.Size = New System.Drawing.Size(121, 39)
        Me.btnRequest.TabIndex = 2
        Me.btnRequest.Text = "Request Token"
        Me.btnRequest.UseVisualStyleBackColor = True
        '
        'txtToken
        '
        Me.txtToken.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtToken.Location = New System.Drawing.Point(171, 54)
        Me.txtToken.Name = "txtToken"
        Me.txtToken.Size = New System.Drawing.Size(127, 25)
        Me.txtToken.TabIndex = 3
        '
        'lblToken
        '
        Me.lblToken.AutoSize = True
        Me.lblToken.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblToken.Location = New System.Drawing.Point(30, 57)
        Me.lblToken.Name = "lblToken"
        Me.lblToken.Size = New System.Drawing.Size(128, 17)
        Me.lblToken.TabIndex = 2
        Me.lblToken.Text = "Authentication Token"
        '
        'txtUserEmailAddress
        '
        Me.txtUserEmailAddress.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserEmailAddress.Location = New System.Drawing.Point(171, 18)
        Me.txtUserEmailAddress.Name = "txtUserEmailAddress"
        Me.txtUserEmailAddress.Size = New System.Drawing.Size(436, 25)
        Me.txtUserEmailAddress.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(36, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(122, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "User Email Address"
        '
        'pnlAddAccount
        '
        Me.pnlAddAccount.BackColor = System.Drawing.Color.LemonChiffon
        Me.pnlAddAccount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlAddAccount.Controls.Add(Me.cbxDemo)
        Me.pnlAddAccount.Controls.Add(Me.txtAccountName)
        Me.pnlAddAccount.Controls.Add(Me.lblDescription)
        Me.pnlAddAccount.Controls.Add(Me.txtAccountReference)
        Me.pnlAddAccount.Controls.Add(Me.lblAccount)
        Me.pnlAddAccount.Controls.Add(Me.btnSave)
        Me.pnlAddAccount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAddAccount.Location = New System.Drawing.Point(12, 547)
        Me.pnlAddAccount.Name = "pnlAddAccount"
        Me.pnlAddAccount.Size = New System.Drawing.Size(940, 236)
        Me.pnlAddAccount.TabIndex = 7
        '
        'cbxDemo
        '
        Me.cbxDemo.AutoSize = True
        Me.cbxDemo.Location = New System.Drawing.Point(130, 116)
        Me.cbxDemo.Name = "cbxDemo"
        Me.cbxDemo.Size = New System.Drawing.Size(133, 25)
        Me.cbxDemo.TabIndex = 8
        Me.cbxDemo.Text = "Demo-Account"
        Me.cbxDemo.UseVisualStyleBackColor = True
        '
        'txtAccountName
        '
        Me.txtAccountName.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccountName.Location = New System.Drawing.Point(130, 72)
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Size = New System.Drawing.Size(220, 25)
        Me.txtAccountName.TabIndex = 7
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(15, 75)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(74, 17)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.Text = "Description"
        '
        'txtAccountReference
        '
        Me.txtAccountReference.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccountReference.Location = New System.Drawing.Point(130, 27)
        Me.txtAccountReference.Name = "txtAccountReference"
        Me.txtAccountReference.Size = New System.Drawing.Size(220, 25)
        Me.txtAccountReference.TabIndex = 6
        '
        'lblAccount
        '
        Me.lblAccount.AutoSize = True
        Me.lblAccount.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccount.Location = New System.Drawing.Point(15, 30)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(54, 17)
        Me.lblAccount.TabIndex = 0
        Me.lblAccount.Text = "Account"
        '
        'btnSave
        '
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.Location = New System.Drawing.Point(12, 170)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(202, 39)
        Me.btnSave.TabIndex = 9
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'lblErrorMessage
        '
        Me.lblErrorMessage.AutoSize = True
        Me.lblErrorMessage.BackColor = System.Drawing.Color.LemonChiffon
        Me.lblErrorMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblErrorMessage.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorMessage.ForeColor = System.Drawing.Color.Red
        Me.lblErrorMessage.Location = New System.Drawing.Point(958, 120)
        Me.lblErrorMessage.Name = "lblErrorMessage"
        Me.lblErrorMessage.Size = New System.Drawing.Size(5, 107)
        Me.lblErrorMessage.TabIndex = 6
        Me.lblErrorMessage.Text = "Error"
        Me.lblErrorMessage.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.LemonChiffon
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnAddNewAccount)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(12, 484)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(940, 57)
        Me.Panel1.TabIndex = 8
        '
        'btnAddNewAccount
        '
        Me.btnAddNewAccount.Image = CType(resources.GetObject("btnAddNewAccount.Image"), System.Drawing.Image)
        Me.btnAddNewAccount.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddNewAccount.Location = New System.Drawing.Point(12, 8)
        Me.btnAddNewAccount.Name = "btnAddNewAccount"
        Me.btnAddNewAccount.Size = New System.Drawing.Size(202, 39)
        Me.btnAddNewAccount.TabIndex = 5
        Me.btnAddNewAccount.Text = "Add new Account"
        Me.btnAddNewAccount.UseVisualStyleBackColor = True
        '
        'tbPageService
        '
        Me.tbPageService.BackColor = System.Drawing.Color.White
        Me.tbPageService.Controls.Add(Me.lblRestartRequired)
        Me.tbPageService.Controls.Add(Me.txtOperationalUntil)
        Me.tbPageService.Controls.Add(Me.Label6)
        Me.tbPageService.Controls.Add(Me.txtOperationalFrom)
        Me.tbPageService.Controls.Add(Me.Label5)
        Me.tbPageService.Controls.Add(Me.txtIntervall)
        Me.tbPageService.Controls.Add(Me.Label2)
        Me.tbPageService.Controls.Add(Me.Panel3)
        Me.tbPageService.Controls.Add(Me.lblStartTypeWarning)
        Me.tbPageService.Controls.Add(Me.btnStartService)
        Me.tbPageService.Controls.Add(Me.btnStopService)
        Me.tbPageService.Controls.Add(Me.Panel2)
        Me.tbPageService.Location = New System.Drawing.Point(4, 44)
        Me.tbPageService.Name = "tbPageService"
        Me.tbPageService.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPageService.Size = New System.Drawing.Size(972, 813)
        Me.tbPageService.TabIndex = 1
        Me.tbPageService.Text = "Service"
        '
        'txtOperationalUntil
        '
        Me.txtOperationalUntil.Location = New System.Drawing.Point(365, 455)
        Me.txtOperationalUntil.Name = "txtOperationalUntil"
        Me.txtOperationalUntil.Size = New System.Drawing.Size(99, 29)
        Me.txtOperationalUntil.TabIndex = 20
        Me.txtOperationalUntil.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(27, 458)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(244, 21)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Operating Hours until: (hh:mm:ss)"
        '
        'txtOperationalFrom
        '
        Me.txtOperationalFrom.Location = New System.Drawing.Point(365, 420)
        Me.txtOperationalFrom.Name = "txtOperationalFrom"
        Me.txtOperationalFrom.Size = New System.Drawing.Size(99, 29)
        Me.txtOperationalFrom.TabIndex = 18
        Me.txtOperationalFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(27, 423)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(247, 21)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Operating Hours from: (hh:mm:ss)"
        '
        'txtIntervall
        '
        Me.txtIntervall.Location = New System.Drawing.Point(365, 357)
        Me.txtIntervall.Name = "txtIntervall"
        Me.txtIntervall.Size = New System.Drawing.Size(99, 29)
        Me.txtIntervall.TabIndex = 16
        Me.txtIntervall.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(27, 360)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(315, 21)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Account Synchronization Intervall (Minutes):"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.lblStartType)
        Me.Panel3.Location = New System.Drawing.Point(24, 88)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(488, 57)
        Me.Panel3.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 21)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Service Start Type:"
        '
        'lblStartType
        '
        Me.lblStartType.AutoSize = True
        Me.lblStartType.Location = New System.Drawing.Point(208, 16)
        Me.lblStartType.Name = "lblStartType"
        Me.lblStartType.Size = New System.Drawing.Size(132, 21)
        Me.lblStartType.TabIndex = 0
        Me.lblStartType.Text = "Service Start Type"
        '
        'lblStartTypeWarning
        '
        Me.lblStartTypeWarning.ForeColor = System.Drawing.Color.Red
        Me.lblStartTypeWarning.Location = New System.Drawing.Point(24, 231)
        Me.lblStartTypeWarning.Name = "lblStartTypeWarning"
        Me.lblStartTypeWarning.Size = New System.Drawing.Size(488, 93)
        Me.lblStartTypeWarning.TabIndex = 12
        Me.lblStartTypeWarning.Text = "Service-StartType needs to be ""Automatic"", in order to immediate and automatic CF" &
    "D-Data uploading. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Regardles of the StartType, a manual CFD-Data upload is ava" &
    "ilable any time." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "."
        '
        'btnStartService
        '
        Me.btnStartService.BackColor = System.Drawing.Color.Transparent
        Me.btnStartService.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnStartService.Image = My.Resources.StartIcon
        Me.btnStartService.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnStartService.Location = New System.Drawing.Point(76, 151)
        Me.btnStartService.Margin = New System.Windows.Forms.Padding(25, 3, 25, 3)
        Me.btnStartService.Name = "btnStartService"
        Me.btnStartService.Padding = New System.Windows.Forms.Padding(40, 0, 0, 0)
        Me.btnStartService.Size = New System.Drawing.Size(150, 55)
        Me.btnStartService.TabIndex = 11
        Me.btnStartService.Text = "Start"
        Me.btnStartService.UseVisualStyleBackColor = False
        '
        'btnStopService
        '
        Me.btnStopService.BackColor = System.Drawing.Color.Transparent
        Me.btnStopService.Image = My.Resources.StopIcon
        Me.btnStopService.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnStopService.Location = New System.Drawing.Point(288, 151)
        Me.btnStopService.Margin = New System.Windows.Forms.Padding(25, 3, 25, 3)
        Me.btnStopService.Name = "btnStopService"
        Me.btnStopService.Padding = New System.Windows.Forms.Padding(40, 0, 0, 0)
        Me.btnStopService.Size = New System.Drawing.Size(150, 55)
        Me.btnStopService.TabIndex = 10
        Me.btnStopService.Text = "Stop"
        Me.btnStopService.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.imgServiceStatusImage)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.lblServiceStatus)
        Me.Panel2.Location = New System.Drawing.Point(24, 25)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(488, 49)
        Me.Panel2.TabIndex = 8
        '
        'imgServiceStatusImage
        '
        Me.imgServiceStatusImage.Location = New System.Drawing.Point(211, 6)
        Me.imgServiceStatusImage.Name = "imgServiceStatusImage"
        Me.imgServiceStatusImage.Padding = New System.Windows.Forms.Padding(5)
        Me.imgServiceStatusImage.Size = New System.Drawing.Size(35, 35)
        Me.imgServiceStatusImage.TabIndex = 15
        Me.imgServiceStatusImage.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(116, 21)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "CfdDataService"
        '
        'lblServiceStatus
        '
        Me.lblServiceStatus.AutoSize = True
        Me.lblServiceStatus.Location = New System.Drawing.Point(257, 12)
        Me.lblServiceStatus.Name = "lblServiceStatus"
        Me.lblServiceStatus.Size = New System.Drawing.Size(163, 21)
        Me.lblServiceStatus.TabIndex = 1
        Me.lblServiceStatus.Text = "Service Current Status"
        '
        'tbPageLog
        '
        Me.tbPageLog.BackColor = System.Drawing.Color.White
        Me.tbPageLog.Controls.Add(Me.TableLayoutPanel2)
        Me.tbPageLog.Location = New System.Drawing.Point(4, 44)
        Me.tbPageLog.Name = "tbPageLog"
        Me.tbPageLog.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPageLog.Size = New System.Drawing.Size(972, 813)
        Me.tbPageLog.TabIndex = 2
        Me.tbPageLog.Text = "Log          "
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Panel4, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.rtbLogContent, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(966, 807)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel4.Controls.Add(Me.lblRefreshLog)
        Me.Panel4.Controls.Add(Me.rbShowServiceLog)
        Me.Panel4.Controls.Add(Me.rbShowApplicationLog)
        Me.Panel4.Controls.Add(Me.lblTypeOfLog)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(3, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(960, 44)
        Me.Panel4.TabIndex = 0
        '
        'lblRefreshLog
        '
        Me.lblRefreshLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRefreshLog.AutoSize = True
        Me.lblRefreshLog.ForeColor = System.Drawing.Color.Green
        Me.lblRefreshLog.Location = New System.Drawing.Point(879, 12)
        Me.lblRefreshLog.Name = "lblRefreshLog"
        Me.lblRefreshLog.Size = New System.Drawing.Size(59, 21)
        Me.lblRefreshLog.TabIndex = 3
        Me.lblRefreshLog.Text = "refresh"
        Me.lblRefreshLog.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblRefreshLog.Visible = False
        '
        'rbShowServiceLog
        '
        Me.rbShowServiceLog.AutoSize = True
        Me.rbShowServiceLog.Location = New System.Drawing.Point(543, 10)
        Me.rbShowServiceLog.Name = "rbShowServiceLog"
        Me.rbShowServiceLog.Size = New System.Drawing.Size(151, 25)
        Me.rbShowServiceLog.TabIndex = 1
        Me.rbShowServiceLog.TabStop = True
        Me.rbShowServiceLog.Tag = "ShowSvcLog"
        Me.rbShowServiceLog.Text = "Show Service Log"
        Me.rbShowServiceLog.UseVisualStyleBackColor = True
        '
        'rbShowApplicationLog
        '
        Me.rbShowApplicationLog.AutoSize = True
        Me.rbShowApplicationLog.Location = New System.Drawing.Point(275, 10)
        Me.rbShowApplicationLog.Name = "rbShowApplicationLog"
        Me.rbShowApplicationLog.Size = New System.Drawing.Size(179, 25)
        Me.rbShowApplicationLog.TabIndex = 0
        Me.rbShowApplicationLog.TabStop = True
        Me.rbShowApplicationLog.Tag = "ShowAppLog"
        Me.rbShowApplicationLog.Text = "Show Application Log"
        Me.rbShowApplicationLog.UseVisualStyleBackColor = True
        '
        'lblTypeOfLog
        '
        Me.lblTypeOfLog.BackColor = System.Drawing.Color.DimGray
        Me.lblTypeOfLog.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTypeOfLog.ForeColor = System.Drawing.Color.LawnGreen
        Me.lblTypeOfLog.Location = New System.Drawing.Point(0, 0)
        Me.lblTypeOfLog.Name = "lblTypeOfLog"
        Me.lblTypeOfLog.Size = New System.Drawing.Size(200, 45)
        Me.lblTypeOfLog.TabIndex = 2
        Me.lblTypeOfLog.Text = "Type of Log shown"
        Me.lblTypeOfLog.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'rtbLogContent
        '
        Me.rtbLogContent.BackColor = System.Drawing.Color.White
        Me.rtbLogContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbLogContent.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbLogContent.HideSelection = False
        Me.rtbLogContent.Location = New System.Drawing.Point(3, 53)
        Me.rtbLogContent.Name = "rtbLogContent"
        Me.rtbLogContent.ReadOnly = True
        Me.rtbLogContent.Size = New System.Drawing.Size(960, 751)
        Me.rtbLogContent.TabIndex = 0
        Me.rtbLogContent.Text = ""
        '
        'erpSyncValues
        '
        Me.erpSyncValues.ContainerControl = Me
        '
        'lblRestartRequired
        '
        Me.lblRestartRequired.ForeColor = System.Drawing.Color.Red
        Me.lblRestartRequired.Location = New System.Drawing.Point(25, 510)
        Me.lblRestartRequired.Name = "lblRestartRequired"
        Me.lblRestartRequired.Size = New System.Drawing.Size(486, 70)
        Me.lblRestartRequired.TabIndex = 21
        Me.lblRestartRequired.Text = "Changes will become active after restarting the Service."
        '
        'EditConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(980, 861)
        Me.Controls.Add(Me.tbMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(820, 490)
        Me.Name = "EditConfig"
        Me.Text = "Cfd-Data Loader - Desktop  ()"
        Me.tbMain.ResumeLayout(False)
        Me.tbPageLogin.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.dgvAccountData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRegistration.ResumeLayout(False)
        Me.pnlRegistration.PerformLayout()
        Me.pnlAddAccount.ResumeLayout(False)
        Me.pnlAddAccount.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.tbPageService.ResumeLayout(False)
        Me.tbPageService.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.imgServiceStatusImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbPageLog.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.erpSyncValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbMain As TabControl
    Friend WithEvents tbPageLogin As TabPage
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents dgvAccountData As DataGridView
    Friend WithEvents pnlRegistration As Panel
    Friend WithEvents btnRequest As Button
    Friend WithEvents txtToken As TextBox
    Friend WithEvents lblToken As Label
    Friend WithEvents txtUserEmailAddress As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents tbPageService As TabPage
    Friend WithEvents tbPageLog As TabPage
    Friend WithEvents rtbLogContent As RichTextBox
    Friend WithEvents lblStartTypeWarning As Label
    Friend WithEvents btnStartService As Button
    Friend WithEvents btnStopService As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents lblServiceStatus As Label
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents rbShowServiceLog As RadioButton
    Friend WithEvents rbShowApplicationLog As RadioButton
    Friend WithEvents lblTypeOfLog As Label
    Friend WithEvents lblRefreshLog As Label
    Friend WithEvents btnReset As Button
    Friend WithEvents btnRegister As Button
    Friend WithEvents lblErrorMessage As Label
    Friend WithEvents pnlAddAccount As Panel
    Friend WithEvents btnSave As Button
    Friend WithEvents btnAddNewAccount As Button
    Friend WithEvents txtAccountName As TextBox
    Friend WithEvents lblDescription As Label
    Friend WithEvents txtAccountReference As TextBox
    Friend WithEvents lblAccount As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents imgServiceStatusImage As PictureBox
    Friend WithEvents cbxDemo As CheckBox
    Friend WithEvents btnAddFirewallRule As Button
    Friend WithEvents txtOperationalUntil As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtOperationalFrom As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtIntervall As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents lblStartType As Label
    Friend WithEvents erpSyncValues As ErrorProvider
    Friend WithEvents lblRestartRequired As Label
End Class
