<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PreapareTradingViewChartData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PreapareTradingViewChartData))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblFilename = New System.Windows.Forms.Label()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.pnlInstrumentMapping = New System.Windows.Forms.Panel()
        Me.btnDebugImportChartData = New System.Windows.Forms.Button()
        Me.lblTradingViewKey = New System.Windows.Forms.Label()
        Me.lblMappingID = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtRegularTradingEnd = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtRegularTradingStart = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtIndexName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtStockExchange = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtInstrumentName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnPrepare = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlInstrumentMapping.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblFilename, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblResult, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlInstrumentMapping, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 1, 5)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(800, 450)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(23, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(754, 41)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Preparing TradingView ChartData File for Upload to SQL-Server"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFilename
        '
        Me.lblFilename.AutoSize = True
        Me.lblFilename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFilename.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFilename.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblFilename.Location = New System.Drawing.Point(23, 61)
        Me.lblFilename.Name = "lblFilename"
        Me.lblFilename.Size = New System.Drawing.Size(754, 61)
        Me.lblFilename.TabIndex = 1
        Me.lblFilename.Text = "filename"
        Me.lblFilename.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblResult
        '
        Me.lblResult.AutoSize = True
        Me.lblResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblResult.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResult.Location = New System.Drawing.Point(23, 347)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(754, 41)
        Me.lblResult.TabIndex = 2
        Me.lblResult.Text = "result"
        Me.lblResult.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlInstrumentMapping
        '
        Me.pnlInstrumentMapping.Controls.Add(Me.btnDebugImportChartData)
        Me.pnlInstrumentMapping.Controls.Add(Me.lblTradingViewKey)
        Me.pnlInstrumentMapping.Controls.Add(Me.lblMappingID)
        Me.pnlInstrumentMapping.Controls.Add(Me.Label7)
        Me.pnlInstrumentMapping.Controls.Add(Me.txtRegularTradingEnd)
        Me.pnlInstrumentMapping.Controls.Add(Me.Label8)
        Me.pnlInstrumentMapping.Controls.Add(Me.Label6)
        Me.pnlInstrumentMapping.Controls.Add(Me.txtRegularTradingStart)
        Me.pnlInstrumentMapping.Controls.Add(Me.Label5)
        Me.pnlInstrumentMapping.Controls.Add(Me.txtIndexName)
        Me.pnlInstrumentMapping.Controls.Add(Me.Label4)
        Me.pnlInstrumentMapping.Controls.Add(Me.txtStockExchange)
        Me.pnlInstrumentMapping.Controls.Add(Me.Label3)
        Me.pnlInstrumentMapping.Controls.Add(Me.txtInstrumentName)
        Me.pnlInstrumentMapping.Controls.Add(Me.Label2)
        Me.pnlInstrumentMapping.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlInstrumentMapping.Location = New System.Drawing.Point(23, 125)
        Me.pnlInstrumentMapping.Name = "pnlInstrumentMapping"
        Me.pnlInstrumentMapping.Size = New System.Drawing.Size(754, 219)
        Me.pnlInstrumentMapping.TabIndex = 4
        '
        'btnDebugImportChartData
        '
        Me.btnDebugImportChartData.Location = New System.Drawing.Point(15, 104)
        Me.btnDebugImportChartData.Name = "btnDebugImportChartData"
        Me.btnDebugImportChartData.Size = New System.Drawing.Size(132, 35)
        Me.btnDebugImportChartData.TabIndex = 14
        Me.btnDebugImportChartData.Text = "Exec ImportChartData"
        Me.btnDebugImportChartData.UseVisualStyleBackColor = True
        Me.btnDebugImportChartData.Visible = False
        '
        'lblTradingViewKey
        '
        Me.lblTradingViewKey.AutoSize = True
        Me.lblTradingViewKey.Location = New System.Drawing.Point(44, 75)
        Me.lblTradingViewKey.Name = "lblTradingViewKey"
        Me.lblTradingViewKey.Size = New System.Drawing.Size(24, 13)
        Me.lblTradingViewKey.TabIndex = 13
        Me.lblTradingViewKey.Text = "key"
        Me.lblTradingViewKey.Visible = False
        '
        'lblMappingID
        '
        Me.lblMappingID.AutoSize = True
        Me.lblMappingID.Location = New System.Drawing.Point(42, 39)
        Me.lblMappingID.Name = "lblMappingID"
        Me.lblMappingID.Size = New System.Drawing.Size(13, 13)
        Me.lblMappingID.TabIndex = 12
        Me.lblMappingID.Text = "0"
        Me.lblMappingID.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(450, 179)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 16)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "(hh:mm:ss)"
        '
        'txtRegularTradingEnd
        '
        Me.txtRegularTradingEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRegularTradingEnd.Location = New System.Drawing.Point(347, 176)
        Me.txtRegularTradingEnd.Name = "txtRegularTradingEnd"
        Me.txtRegularTradingEnd.Size = New System.Drawing.Size(97, 22)
        Me.txtRegularTradingEnd.TabIndex = 10
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(163, 179)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(178, 16)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Regular Trading Time Ende:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(450, 142)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 16)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "(hh:mm:ss)"
        '
        'txtRegularTradingStart
        '
        Me.txtRegularTradingStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRegularTradingStart.Location = New System.Drawing.Point(347, 139)
        Me.txtRegularTradingStart.Name = "txtRegularTradingStart"
        Me.txtRegularTradingStart.Size = New System.Drawing.Size(97, 22)
        Me.txtRegularTradingStart.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(168, 142)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(173, 16)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Regular Trading Time Start:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIndexName
        '
        Me.txtIndexName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIndexName.Location = New System.Drawing.Point(347, 100)
        Me.txtIndexName.Name = "txtIndexName"
        Me.txtIndexName.Size = New System.Drawing.Size(240, 22)
        Me.txtIndexName.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(261, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "IndexName:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStockExchange
        '
        Me.txtStockExchange.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStockExchange.Location = New System.Drawing.Point(347, 63)
        Me.txtStockExchange.Name = "txtStockExchange"
        Me.txtStockExchange.Size = New System.Drawing.Size(240, 22)
        Me.txtStockExchange.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(236, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(105, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "StockExchange:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtInstrumentName
        '
        Me.txtInstrumentName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInstrumentName.Location = New System.Drawing.Point(347, 25)
        Me.txtInstrumentName.Name = "txtInstrumentName"
        Me.txtInstrumentName.Size = New System.Drawing.Size(240, 22)
        Me.txtInstrumentName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(233, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "InstrumentName:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnPrepare)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(20, 388)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(760, 41)
        Me.Panel2.TabIndex = 5
        '
        'btnPrepare
        '
        Me.btnPrepare.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrepare.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrepare.Location = New System.Drawing.Point(215, 3)
        Me.btnPrepare.Name = "btnPrepare"
        Me.btnPrepare.Size = New System.Drawing.Size(350, 35)
        Me.btnPrepare.TabIndex = 0
        Me.btnPrepare.Text = "Prepare"
        Me.btnPrepare.UseVisualStyleBackColor = True
        '
        'PreapareTradingViewChartData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PreapareTradingViewChartData"
        Me.Text = "Preapare TradingView ChartData"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlInstrumentMapping.ResumeLayout(False)
        Me.pnlInstrumentMapping.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents lblFilename As Label
    Friend WithEvents lblResult As Label
    Friend WithEvents pnlInstrumentMapping As Panel
    Friend WithEvents Label7 As Label
    Friend WithEvents txtRegularTradingEnd As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents txtRegularTradingStart As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtIndexName As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtStockExchange As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtInstrumentName As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents btnPrepare As Button
    Friend WithEvents lblMappingID As Label
    Friend WithEvents lblTradingViewKey As Label
    Friend WithEvents btnDebugImportChartData As Button

End Class
