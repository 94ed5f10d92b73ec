<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MeterControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.A1Panel1 = New Owf.Controls.A1Panel()
        Me.TableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.MeterContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConnectToMeterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GetReadingFromMeterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetMeterIPAddressToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanelFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.lblConnectionState = New System.Windows.Forms.Label()
        Me.lblDegUnits = New System.Windows.Forms.Label()
        Me.SetMeterPollingIntervalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PollingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPollingEnabled = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPollingDisabled = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerPolling = New System.Windows.Forms.Timer(Me.components)
        Me.DigitalDisplayControl1 = New Owf.Controls.DigitalDisplayControl()
        Me.A1Panel1.SuspendLayout()
        Me.TableLayoutPanelMain.SuspendLayout()
        Me.MeterContextMenuStrip.SuspendLayout()
        Me.TableLayoutPanelFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'A1Panel1
        '
        Me.A1Panel1.BorderColor = System.Drawing.Color.Gray
        Me.A1Panel1.Controls.Add(Me.TableLayoutPanelMain)
        Me.A1Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.A1Panel1.GradientEndColor = System.Drawing.Color.Black
        Me.A1Panel1.GradientStartColor = System.Drawing.Color.DimGray
        Me.A1Panel1.Image = Nothing
        Me.A1Panel1.ImageLocation = New System.Drawing.Point(4, 4)
        Me.A1Panel1.Location = New System.Drawing.Point(0, 0)
        Me.A1Panel1.Name = "A1Panel1"
        Me.A1Panel1.Padding = New System.Windows.Forms.Padding(0, 0, 4, 4)
        Me.A1Panel1.Size = New System.Drawing.Size(340, 140)
        Me.A1Panel1.TabIndex = 0
        '
        'TableLayoutPanelMain
        '
        Me.TableLayoutPanelMain.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanelMain.ColumnCount = 1
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelMain.Controls.Add(Me.DigitalDisplayControl1, 0, 0)
        Me.TableLayoutPanelMain.Controls.Add(Me.TableLayoutPanelFooter, 0, 1)
        Me.TableLayoutPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelMain.Name = "TableLayoutPanelMain"
        Me.TableLayoutPanelMain.RowCount = 2
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 85.0!))
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanelMain.Size = New System.Drawing.Size(336, 136)
        Me.TableLayoutPanelMain.TabIndex = 1
        '
        'MeterContextMenuStrip
        '
        Me.MeterContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectToMeterToolStripMenuItem, Me.GetReadingFromMeterToolStripMenuItem, Me.SetMeterIPAddressToolStripMenuItem, Me.SetMeterPollingIntervalToolStripMenuItem, Me.PollingToolStripMenuItem})
        Me.MeterContextMenuStrip.Name = "ContextMenuStrip1"
        Me.MeterContextMenuStrip.Size = New System.Drawing.Size(196, 114)
        '
        'ConnectToMeterToolStripMenuItem
        '
        Me.ConnectToMeterToolStripMenuItem.Name = "ConnectToMeterToolStripMenuItem"
        Me.ConnectToMeterToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.ConnectToMeterToolStripMenuItem.Text = "Connect To Meter"
        '
        'GetReadingFromMeterToolStripMenuItem
        '
        Me.GetReadingFromMeterToolStripMenuItem.Name = "GetReadingFromMeterToolStripMenuItem"
        Me.GetReadingFromMeterToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.GetReadingFromMeterToolStripMenuItem.Text = "Get Reading from Meter"
        '
        'SetMeterIPAddressToolStripMenuItem
        '
        Me.SetMeterIPAddressToolStripMenuItem.Name = "SetMeterIPAddressToolStripMenuItem"
        Me.SetMeterIPAddressToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.SetMeterIPAddressToolStripMenuItem.Text = "Set Meter IP Address"
        '
        'TableLayoutPanelFooter
        '
        Me.TableLayoutPanelFooter.ColumnCount = 4
        Me.TableLayoutPanelFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.64008!))
        Me.TableLayoutPanelFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.86246!))
        Me.TableLayoutPanelFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.735613!))
        Me.TableLayoutPanelFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 23.76184!))
        Me.TableLayoutPanelFooter.ContextMenuStrip = Me.MeterContextMenuStrip
        Me.TableLayoutPanelFooter.Controls.Add(Me.lblConnectionState, 3, 0)
        Me.TableLayoutPanelFooter.Controls.Add(Me.lblDegUnits, 1, 0)
        Me.TableLayoutPanelFooter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelFooter.Location = New System.Drawing.Point(3, 118)
        Me.TableLayoutPanelFooter.Name = "TableLayoutPanelFooter"
        Me.TableLayoutPanelFooter.RowCount = 1
        Me.TableLayoutPanelFooter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelFooter.Size = New System.Drawing.Size(330, 15)
        Me.TableLayoutPanelFooter.TabIndex = 1
        '
        'lblConnectionState
        '
        Me.lblConnectionState.AutoSize = True
        Me.lblConnectionState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblConnectionState.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnectionState.ForeColor = System.Drawing.Color.Red
        Me.lblConnectionState.Location = New System.Drawing.Point(253, 0)
        Me.lblConnectionState.Name = "lblConnectionState"
        Me.lblConnectionState.Size = New System.Drawing.Size(74, 15)
        Me.lblConnectionState.TabIndex = 0
        Me.lblConnectionState.Text = "NO CONN"
        Me.lblConnectionState.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDegUnits
        '
        Me.lblDegUnits.AutoSize = True
        Me.lblDegUnits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDegUnits.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDegUnits.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblDegUnits.Location = New System.Drawing.Point(186, 0)
        Me.lblDegUnits.Name = "lblDegUnits"
        Me.lblDegUnits.Size = New System.Drawing.Size(33, 15)
        Me.lblDegUnits.TabIndex = 1
        Me.lblDegUnits.Text = "°C"
        Me.lblDegUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SetMeterPollingIntervalToolStripMenuItem
        '
        Me.SetMeterPollingIntervalToolStripMenuItem.Name = "SetMeterPollingIntervalToolStripMenuItem"
        Me.SetMeterPollingIntervalToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.SetMeterPollingIntervalToolStripMenuItem.Text = "Set Meter Polling Interval"
        '
        'PollingToolStripMenuItem
        '
        Me.PollingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuPollingEnabled, Me.menuPollingDisabled})
        Me.PollingToolStripMenuItem.Name = "PollingToolStripMenuItem"
        Me.PollingToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.PollingToolStripMenuItem.Text = "Polling"
        '
        'menuPollingEnabled
        '
        Me.menuPollingEnabled.Name = "menuPollingEnabled"
        Me.menuPollingEnabled.Size = New System.Drawing.Size(114, 22)
        Me.menuPollingEnabled.Text = "Enabled"
        '
        'menuPollingDisabled
        '
        Me.menuPollingDisabled.Checked = True
        Me.menuPollingDisabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.menuPollingDisabled.Name = "menuPollingDisabled"
        Me.menuPollingDisabled.Size = New System.Drawing.Size(114, 22)
        Me.menuPollingDisabled.Text = "Disabled"
        '
        'TimerPolling
        '
        Me.TimerPolling.Interval = 5000
        '
        'DigitalDisplayControl1
        '
        Me.DigitalDisplayControl1.BackColor = System.Drawing.Color.Transparent
        Me.DigitalDisplayControl1.ContextMenuStrip = Me.MeterContextMenuStrip
        Me.DigitalDisplayControl1.DigitColor = System.Drawing.Color.GreenYellow
        Me.DigitalDisplayControl1.DigitText = "00088.8"
        Me.DigitalDisplayControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DigitalDisplayControl1.Location = New System.Drawing.Point(3, 3)
        Me.DigitalDisplayControl1.Name = "DigitalDisplayControl1"
        Me.DigitalDisplayControl1.Size = New System.Drawing.Size(330, 109)
        Me.DigitalDisplayControl1.TabIndex = 0
        '
        'MeterControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.A1Panel1)
        Me.MinimumSize = New System.Drawing.Size(340, 140)
        Me.Name = "MeterControl"
        Me.Size = New System.Drawing.Size(340, 140)
        Me.A1Panel1.ResumeLayout(False)
        Me.TableLayoutPanelMain.ResumeLayout(False)
        Me.MeterContextMenuStrip.ResumeLayout(False)
        Me.TableLayoutPanelFooter.ResumeLayout(False)
        Me.TableLayoutPanelFooter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents A1Panel1 As Owf.Controls.A1Panel
    Friend WithEvents DigitalDisplayControl1 As Owf.Controls.DigitalDisplayControl
    Friend WithEvents TableLayoutPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanelFooter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblConnectionState As System.Windows.Forms.Label
    Friend WithEvents lblDegUnits As System.Windows.Forms.Label
    Friend WithEvents MeterContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ConnectToMeterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetReadingFromMeterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetMeterIPAddressToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetMeterPollingIntervalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PollingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPollingEnabled As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPollingDisabled As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerPolling As System.Windows.Forms.Timer

End Class
