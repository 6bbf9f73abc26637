<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.PanelControls = New System.Windows.Forms.Panel
        Me.cmdStop = New System.Windows.Forms.Button
        Me.cmdClearList = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.Label
        Me.chkProcess = New System.Windows.Forms.CheckBox
        Me.lv1 = New System.Windows.Forms.ListView
        Me.chSrc = New System.Windows.Forms.ColumnHeader
        Me.chDst = New System.Windows.Forms.ColumnHeader
        Me.chStatus = New System.Windows.Forms.ColumnHeader
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.StatusLabelMain = New System.Windows.Forms.ToolStripStatusLabel
        Me.PanelControls.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControls
        '
        Me.PanelControls.Controls.Add(Me.cmdStop)
        Me.PanelControls.Controls.Add(Me.cmdClearList)
        Me.PanelControls.Controls.Add(Me.lblMsg)
        Me.PanelControls.Controls.Add(Me.chkProcess)
        Me.PanelControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControls.Location = New System.Drawing.Point(0, 0)
        Me.PanelControls.Name = "PanelControls"
        Me.PanelControls.Size = New System.Drawing.Size(749, 65)
        Me.PanelControls.TabIndex = 0
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(661, 21)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(77, 23)
        Me.cmdStop.TabIndex = 2
        Me.cmdStop.Text = "&Stop"
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'cmdClearList
        '
        Me.cmdClearList.Location = New System.Drawing.Point(578, 21)
        Me.cmdClearList.Name = "cmdClearList"
        Me.cmdClearList.Size = New System.Drawing.Size(77, 23)
        Me.cmdClearList.TabIndex = 1
        Me.cmdClearList.Text = "&Clear List"
        Me.cmdClearList.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(4, 9)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(428, 46)
        Me.lblMsg.TabIndex = 3
        Me.lblMsg.Text = "Drag and drop files onto the list to perform audio conversions."
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkProcess
        '
        Me.chkProcess.AutoSize = True
        Me.chkProcess.Location = New System.Drawing.Point(440, 24)
        Me.chkProcess.Name = "chkProcess"
        Me.chkProcess.Size = New System.Drawing.Size(94, 17)
        Me.chkProcess.TabIndex = 0
        Me.chkProcess.Text = "Process Audio"
        Me.chkProcess.UseVisualStyleBackColor = True
        '
        'lv1
        '
        Me.lv1.AllowDrop = True
        Me.lv1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chSrc, Me.chDst, Me.chStatus})
        Me.lv1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv1.GridLines = True
        Me.lv1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lv1.Location = New System.Drawing.Point(0, 65)
        Me.lv1.MultiSelect = False
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(749, 442)
        Me.lv1.TabIndex = 1
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chSrc
        '
        Me.chSrc.Text = "Source File"
        Me.chSrc.Width = 225
        '
        'chDst
        '
        Me.chDst.Text = "Destination File"
        Me.chDst.Width = 225
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        Me.chStatus.Width = 299
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMain})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 507)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(749, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMain
        '
        Me.StatusLabelMain.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMain.Name = "StatusLabelMain"
        Me.StatusLabelMain.Size = New System.Drawing.Size(703, 17)
        Me.StatusLabelMain.Spring = True
        Me.StatusLabelMain.Text = "Ready"
        Me.StatusLabelMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(749, 529)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.PanelControls)
        Me.Name = "frmMain"
        Me.Text = "Nortavio IP Audio Converter"
        Me.PanelControls.ResumeLayout(False)
        Me.PanelControls.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelControls As System.Windows.Forms.Panel
    Friend WithEvents chkProcess As System.Windows.Forms.CheckBox
    Friend WithEvents cmdClearList As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chSrc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDst As System.Windows.Forms.ColumnHeader
    Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMain As System.Windows.Forms.ToolStripStatusLabel

End Class
