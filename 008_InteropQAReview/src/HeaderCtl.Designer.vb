<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HeaderCtl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GradingGrid = New System.Windows.Forms.DataGridView()
        Me.lblAccuracyDisclaimer = New System.Windows.Forms.Label()
        Me.lblAccuracy = New System.Windows.Forms.Label()
        Me.lblAccuracyValue = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblNotification = New System.Windows.Forms.Label()
        Me.lblMTName = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.GradingGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GradingGrid
        '
        Me.GradingGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.GradingGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GradingGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.GradingGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GradingGrid.DefaultCellStyle = DataGridViewCellStyle8
        Me.GradingGrid.Location = New System.Drawing.Point(3, 31)
        Me.GradingGrid.Name = "GradingGrid"
        Me.GradingGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GradingGrid.RowsDefaultCellStyle = DataGridViewCellStyle9
        Me.GradingGrid.Size = New System.Drawing.Size(1166, 115)
        Me.GradingGrid.TabIndex = 0
        '
        'lblAccuracyDisclaimer
        '
        Me.lblAccuracyDisclaimer.AutoSize = True
        Me.lblAccuracyDisclaimer.Location = New System.Drawing.Point(579, 9)
        Me.lblAccuracyDisclaimer.Name = "lblAccuracyDisclaimer"
        Me.lblAccuracyDisclaimer.Size = New System.Drawing.Size(139, 13)
        Me.lblAccuracyDisclaimer.TabIndex = 1
        Me.lblAccuracyDisclaimer.Text = "Avg. per line in this dictation"
        Me.lblAccuracyDisclaimer.Visible = False
        '
        'lblAccuracy
        '
        Me.lblAccuracy.AutoSize = True
        Me.lblAccuracy.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccuracy.Location = New System.Drawing.Point(406, 7)
        Me.lblAccuracy.Name = "lblAccuracy"
        Me.lblAccuracy.Size = New System.Drawing.Size(115, 17)
        Me.lblAccuracy.TabIndex = 2
        Me.lblAccuracy.Text = "Accuracy\Line:"
        '
        'lblAccuracyValue
        '
        Me.lblAccuracyValue.AutoSize = True
        Me.lblAccuracyValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccuracyValue.Location = New System.Drawing.Point(515, 7)
        Me.lblAccuracyValue.Name = "lblAccuracyValue"
        Me.lblAccuracyValue.Size = New System.Drawing.Size(67, 17)
        Me.lblAccuracyValue.TabIndex = 3
        Me.lblAccuracyValue.Text = "100.0 %"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte), True)
        Me.Button1.Location = New System.Drawing.Point(366, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(59, 20)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "init"
        Me.Button1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'lblNotification
        '
        Me.lblNotification.AutoSize = True
        Me.lblNotification.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotification.ForeColor = System.Drawing.Color.Blue
        Me.lblNotification.Location = New System.Drawing.Point(684, 3)
        Me.lblNotification.MaximumSize = New System.Drawing.Size(425, 26)
        Me.lblNotification.Name = "lblNotification"
        Me.lblNotification.Size = New System.Drawing.Size(0, 14)
        Me.lblNotification.TabIndex = 5
        Me.lblNotification.Visible = False
        '
        'lblMTName
        '
        Me.lblMTName.AutoSize = True
        Me.lblMTName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMTName.Location = New System.Drawing.Point(227, 11)
        Me.lblMTName.Name = "lblMTName"
        Me.lblMTName.Size = New System.Drawing.Size(25, 13)
        Me.lblMTName.TabIndex = 6
        Me.lblMTName.Text = "???"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(2, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(231, 17)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Transcriptionist Under Review:"
        '
        'HeaderCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblMTName)
        Me.Controls.Add(Me.lblNotification)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblAccuracyValue)
        Me.Controls.Add(Me.lblAccuracy)
        Me.Controls.Add(Me.lblAccuracyDisclaimer)
        Me.Controls.Add(Me.GradingGrid)
        Me.Name = "HeaderCtl"
        Me.Size = New System.Drawing.Size(1174, 151)
        CType(Me.GradingGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GradingGrid As System.Windows.Forms.DataGridView
    Friend WithEvents lblAccuracyDisclaimer As System.Windows.Forms.Label
    Friend WithEvents lblAccuracy As System.Windows.Forms.Label
    Friend WithEvents lblAccuracyValue As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblNotification As System.Windows.Forms.Label
    Friend WithEvents lblMTName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
