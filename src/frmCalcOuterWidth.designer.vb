<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalcOuterWidth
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalcOuterWidth))
        Me.btnStart = New System.Windows.Forms.Button
        Me.txtMsg = New System.Windows.Forms.TextBox
        Me.txtInfo = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.rdTab = New System.Windows.Forms.RadioButton
        Me.rdComma = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStart.Location = New System.Drawing.Point(459, 549)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(335, 39)
        Me.btnStart.TabIndex = 0
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'txtMsg
        '
        Me.txtMsg.Location = New System.Drawing.Point(222, 418)
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMsg.Size = New System.Drawing.Size(572, 101)
        Me.txtMsg.TabIndex = 1
        '
        'txtInfo
        '
        Me.txtInfo.BackColor = System.Drawing.SystemColors.Info
        Me.txtInfo.Location = New System.Drawing.Point(13, 11)
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.ReadOnly = True
        Me.txtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtInfo.Size = New System.Drawing.Size(781, 387)
        Me.txtInfo.TabIndex = 2
        Me.txtInfo.Text = resources.GetString("txtInfo.Text")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(228, 532)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(145, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Select delimiter for output file:"
        '
        'rdTab
        '
        Me.rdTab.AutoSize = True
        Me.rdTab.Checked = True
        Me.rdTab.Location = New System.Drawing.Point(231, 552)
        Me.rdTab.Name = "rdTab"
        Me.rdTab.Size = New System.Drawing.Size(92, 17)
        Me.rdTab.TabIndex = 4
        Me.rdTab.TabStop = True
        Me.rdTab.Text = "Tab character"
        Me.rdTab.UseVisualStyleBackColor = True
        '
        'rdComma
        '
        Me.rdComma.AutoSize = True
        Me.rdComma.Location = New System.Drawing.Point(231, 571)
        Me.rdComma.Name = "rdComma"
        Me.rdComma.Size = New System.Drawing.Size(120, 17)
        Me.rdComma.TabIndex = 5
        Me.rdComma.Text = "Comma character (,)"
        Me.rdComma.UseVisualStyleBackColor = True
        '
        'frmCalcOuterWidth
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(820, 606)
        Me.Controls.Add(Me.rdComma)
        Me.Controls.Add(Me.rdTab)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtInfo)
        Me.Controls.Add(Me.txtMsg)
        Me.Controls.Add(Me.btnStart)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCalcOuterWidth"
        Me.ShowIcon = False
        Me.Text = "CalcWidthSum: Calculates the sum of all widths for each .pos file"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents txtMsg As System.Windows.Forms.TextBox
    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdTab As System.Windows.Forms.RadioButton
    Friend WithEvents rdComma As System.Windows.Forms.RadioButton

End Class
