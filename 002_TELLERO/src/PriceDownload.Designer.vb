<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PriceDownload
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.btnLogout = New System.Windows.Forms.Button()
        Me.lblAccountAccessStatus = New System.Windows.Forms.Label()
        Me.btnDownloadPrices = New System.Windows.Forms.Button()
        Me.lblDownloadStatus = New System.Windows.Forms.Label()
        Me.btnAccountHistory = New System.Windows.Forms.Button()
        Me.lblAccountHistoryStatus = New System.Windows.Forms.Label()
        Me.txtBusinessObjects = New System.Windows.Forms.TextBox()
        Me.cboAccounts = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.btnService = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnLogin
        '
        Me.btnLogin.Location = New System.Drawing.Point(177, 14)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(140, 23)
        Me.btnLogin.TabIndex = 0
        Me.btnLogin.Text = "Login"
        Me.btnLogin.UseVisualStyleBackColor = True
        '
        'btnLogout
        '
        Me.btnLogout.Location = New System.Drawing.Point(324, 12)
        Me.btnLogout.Name = "btnLogout"
        Me.btnLogout.Size = New System.Drawing.Size(103, 23)
        Me.btnLogout.TabIndex = 1
        Me.btnLogout.Text = "Logout"
        Me.btnLogout.UseVisualStyleBackColor = True
        '
        'lblAccountAccessStatus
        '
        Me.lblAccountAccessStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAccountAccessStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAccountAccessStatus.Location = New System.Drawing.Point(23, 70)
        Me.lblAccountAccessStatus.Name = "lblAccountAccessStatus"
        Me.lblAccountAccessStatus.Size = New System.Drawing.Size(406, 130)
        Me.lblAccountAccessStatus.TabIndex = 2
        Me.lblAccountAccessStatus.Text = "lblLoginStatus"
        '
        'btnDownloadPrices
        '
        Me.btnDownloadPrices.Location = New System.Drawing.Point(85, 14)
        Me.btnDownloadPrices.Name = "btnDownloadPrices"
        Me.btnDownloadPrices.Size = New System.Drawing.Size(127, 23)
        Me.btnDownloadPrices.TabIndex = 4
        Me.btnDownloadPrices.Text = "SMI Cash Prices"
        Me.btnDownloadPrices.UseVisualStyleBackColor = True
        '
        'lblDownloadStatus
        '
        Me.lblDownloadStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDownloadStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDownloadStatus.Location = New System.Drawing.Point(744, 70)
        Me.lblDownloadStatus.Name = "lblDownloadStatus"
        Me.lblDownloadStatus.Size = New System.Drawing.Size(303, 130)
        Me.lblDownloadStatus.TabIndex = 5
        Me.lblDownloadStatus.Text = "DownloadStatus"
        '
        'btnAccountHistory
        '
        Me.btnAccountHistory.Location = New System.Drawing.Point(12, 14)
        Me.btnAccountHistory.Name = "btnAccountHistory"
        Me.btnAccountHistory.Size = New System.Drawing.Size(103, 23)
        Me.btnAccountHistory.TabIndex = 6
        Me.btnAccountHistory.Text = "Account History"
        Me.btnAccountHistory.UseVisualStyleBackColor = True
        '
        'lblAccountHistoryStatus
        '
        Me.lblAccountHistoryStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAccountHistoryStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAccountHistoryStatus.Location = New System.Drawing.Point(435, 70)
        Me.lblAccountHistoryStatus.Name = "lblAccountHistoryStatus"
        Me.lblAccountHistoryStatus.Size = New System.Drawing.Size(303, 130)
        Me.lblAccountHistoryStatus.TabIndex = 7
        Me.lblAccountHistoryStatus.Text = "AccountHistroyStatus"
        '
        'txtBusinessObjects
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtBusinessObjects, 3)
        Me.txtBusinessObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBusinessObjects.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBusinessObjects.Location = New System.Drawing.Point(23, 203)
        Me.txtBusinessObjects.Multiline = True
        Me.txtBusinessObjects.Name = "txtBusinessObjects"
        Me.txtBusinessObjects.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtBusinessObjects.Size = New System.Drawing.Size(1024, 449)
        Me.txtBusinessObjects.TabIndex = 8
        '
        'cboAccounts
        '
        Me.cboAccounts.FormattingEnabled = True
        Me.cboAccounts.Location = New System.Drawing.Point(3, 14)
        Me.cboAccounts.Name = "cboAccounts"
        Me.cboAccounts.Size = New System.Drawing.Size(168, 21)
        Me.cboAccounts.TabIndex = 9
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel3, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtBusinessObjects, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblAccountAccessStatus, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblAccountHistoryStatus, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDownloadStatus, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 2, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1070, 675)
        Me.TableLayoutPanel1.TabIndex = 10
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.btnDownloadPrices)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(741, 20)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(309, 50)
        Me.Panel3.TabIndex = 11
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cboAccounts)
        Me.Panel1.Controls.Add(Me.btnLogin)
        Me.Panel1.Controls.Add(Me.btnLogout)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(20, 20)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(412, 50)
        Me.Panel1.TabIndex = 9
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnConvert)
        Me.Panel2.Controls.Add(Me.btnService)
        Me.Panel2.Controls.Add(Me.btnAccountHistory)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(432, 20)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(309, 50)
        Me.Panel2.TabIndex = 10
        '
        'btnConvert
        '
        Me.btnConvert.Location = New System.Drawing.Point(219, 15)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(75, 23)
        Me.btnConvert.TabIndex = 8
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'btnService
        '
        Me.btnService.Location = New System.Drawing.Point(121, 14)
        Me.btnService.Name = "btnService"
        Me.btnService.Size = New System.Drawing.Size(80, 23)
        Me.btnService.TabIndex = 7
        Me.btnService.Text = "Service SIM"
        Me.btnService.UseVisualStyleBackColor = True
        '
        'PriceDownload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1070, 675)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "PriceDownload"
        Me.Text = "API-Testing"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnLogin As Button
    Friend WithEvents btnLogout As Button
    Friend WithEvents lblAccountAccessStatus As Label
    Friend WithEvents btnDownloadPrices As Button
    Friend WithEvents lblDownloadStatus As Label
    Friend WithEvents btnAccountHistory As Button
    Friend WithEvents lblAccountHistoryStatus As Label
    Friend WithEvents txtBusinessObjects As TextBox
    Friend WithEvents cboAccounts As ComboBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents btnService As Button
    Friend WithEvents btnConvert As Button
End Class
