<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class v10MTReviewGridCtl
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblReviewee = New System.Windows.Forms.Label()
        Me.MTReviewGrid = New System.Windows.Forms.DataGridView()
        Me.lblAccuracyDescription = New System.Windows.Forms.Label()
        Me.MTReviewPanel = New System.Windows.Forms.Panel()
        Me.btnReviseScore = New System.Windows.Forms.Button()
        Me.lblNotificationValue = New System.Windows.Forms.Label()
        Me.lblRevieweeValue = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.lblAccuracy = New System.Windows.Forms.Label()
        Me.lblAccuracyValue = New System.Windows.Forms.Label()
        CType(Me.MTReviewGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MTReviewPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblReviewee
        '
        Me.lblReviewee.AutoSize = True
        Me.lblReviewee.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReviewee.Location = New System.Drawing.Point(4, 3)
        Me.lblReviewee.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblReviewee.Name = "lblReviewee"
        Me.lblReviewee.Size = New System.Drawing.Size(269, 20)
        Me.lblReviewee.TabIndex = 3
        Me.lblReviewee.Text = "Transcriptionist Under Review:"
        '
        'MTReviewGrid
        '
        Me.MTReviewGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MTReviewGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.MTReviewGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MTReviewGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.MTReviewGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MTReviewGrid.DefaultCellStyle = DataGridViewCellStyle5
        Me.MTReviewGrid.Location = New System.Drawing.Point(0, 27)
        Me.MTReviewGrid.Margin = New System.Windows.Forms.Padding(4)
        Me.MTReviewGrid.Name = "MTReviewGrid"
        Me.MTReviewGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MTReviewGrid.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.MTReviewGrid.RowTemplate.Height = 24
        Me.MTReviewGrid.Size = New System.Drawing.Size(1553, 132)
        Me.MTReviewGrid.TabIndex = 0
        '
        'lblAccuracyDescription
        '
        Me.lblAccuracyDescription.AutoSize = True
        Me.lblAccuracyDescription.Location = New System.Drawing.Point(769, 3)
        Me.lblAccuracyDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAccuracyDescription.Name = "lblAccuracyDescription"
        Me.lblAccuracyDescription.Size = New System.Drawing.Size(199, 17)
        Me.lblAccuracyDescription.TabIndex = 6
        Me.lblAccuracyDescription.Text = "(Avg. per line in this dictation.)"
        Me.lblAccuracyDescription.Visible = False
        '
        'MTReviewPanel
        '
        Me.MTReviewPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MTReviewPanel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.MTReviewPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MTReviewPanel.Controls.Add(Me.btnReviseScore)
        Me.MTReviewPanel.Controls.Add(Me.lblNotificationValue)
        Me.MTReviewPanel.Controls.Add(Me.lblReviewee)
        Me.MTReviewPanel.Controls.Add(Me.MTReviewGrid)
        Me.MTReviewPanel.Controls.Add(Me.lblAccuracyDescription)
        Me.MTReviewPanel.Controls.Add(Me.lblRevieweeValue)
        Me.MTReviewPanel.Controls.Add(Me.btnTest)
        Me.MTReviewPanel.Controls.Add(Me.lblAccuracy)
        Me.MTReviewPanel.Controls.Add(Me.lblAccuracyValue)
        Me.MTReviewPanel.Location = New System.Drawing.Point(2, 2)
        Me.MTReviewPanel.Name = "MTReviewPanel"
        Me.MTReviewPanel.Size = New System.Drawing.Size(1559, 163)
        Me.MTReviewPanel.TabIndex = 0
        '
        'btnReviseScore
        '
        Me.btnReviseScore.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte), True)
        Me.btnReviseScore.Location = New System.Drawing.Point(976, 1)
        Me.btnReviseScore.Margin = New System.Windows.Forms.Padding(4)
        Me.btnReviseScore.Name = "btnReviseScore"
        Me.btnReviseScore.Size = New System.Drawing.Size(136, 25)
        Me.btnReviseScore.TabIndex = 7
        Me.btnReviseScore.Text = "Revise Score"
        Me.btnReviseScore.UseVisualStyleBackColor = True
        Me.btnReviseScore.Visible = False
        '
        'lblNotificationValue
        '
        Me.lblNotificationValue.AutoSize = True
        Me.lblNotificationValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotificationValue.ForeColor = System.Drawing.Color.Blue
        Me.lblNotificationValue.Location = New System.Drawing.Point(1120, 5)
        Me.lblNotificationValue.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNotificationValue.MaximumSize = New System.Drawing.Size(567, 32)
        Me.lblNotificationValue.Name = "lblNotificationValue"
        Me.lblNotificationValue.Size = New System.Drawing.Size(32, 16)
        Me.lblNotificationValue.TabIndex = 2
        Me.lblNotificationValue.Text = "???"
        Me.lblNotificationValue.Visible = False
        '
        'lblRevieweeValue
        '
        Me.lblRevieweeValue.AutoSize = True
        Me.lblRevieweeValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRevieweeValue.Location = New System.Drawing.Point(281, 5)
        Me.lblRevieweeValue.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRevieweeValue.Name = "lblRevieweeValue"
        Me.lblRevieweeValue.Size = New System.Drawing.Size(32, 17)
        Me.lblRevieweeValue.TabIndex = 5
        Me.lblRevieweeValue.Text = "???"
        '
        'btnTest
        '
        Me.btnTest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte), True)
        Me.btnTest.Location = New System.Drawing.Point(455, 1)
        Me.btnTest.Margin = New System.Windows.Forms.Padding(4)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(79, 25)
        Me.btnTest.TabIndex = 1
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = True
        Me.btnTest.Visible = False
        '
        'lblAccuracy
        '
        Me.lblAccuracy.AutoSize = True
        Me.lblAccuracy.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccuracy.Location = New System.Drawing.Point(542, 3)
        Me.lblAccuracy.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAccuracy.Name = "lblAccuracy"
        Me.lblAccuracy.Size = New System.Drawing.Size(135, 20)
        Me.lblAccuracy.TabIndex = 4
        Me.lblAccuracy.Text = "Accuracy\Line:"
        '
        'lblAccuracyValue
        '
        Me.lblAccuracyValue.AutoSize = True
        Me.lblAccuracyValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccuracyValue.Location = New System.Drawing.Point(685, 3)
        Me.lblAccuracyValue.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAccuracyValue.Name = "lblAccuracyValue"
        Me.lblAccuracyValue.Size = New System.Drawing.Size(55, 20)
        Me.lblAccuracyValue.TabIndex = 5
        Me.lblAccuracyValue.Text = "100%"
        '
        'v10MTReviewGridCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MTReviewPanel)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "v10MTReviewGridCtl"
        Me.Size = New System.Drawing.Size(1563, 167)
        CType(Me.MTReviewGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MTReviewPanel.ResumeLayout(False)
        Me.MTReviewPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblReviewee As System.Windows.Forms.Label
    Friend WithEvents MTReviewGrid As System.Windows.Forms.DataGridView
    Friend WithEvents lblAccuracyDescription As System.Windows.Forms.Label
    Friend WithEvents MTReviewPanel As System.Windows.Forms.Panel
    Friend WithEvents lblRevieweeValue As System.Windows.Forms.Label
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents lblAccuracy As System.Windows.Forms.Label
    Friend WithEvents lblAccuracyValue As System.Windows.Forms.Label
    Friend WithEvents lblNotificationValue As System.Windows.Forms.Label
    Friend WithEvents btnReviseScore As System.Windows.Forms.Button

End Class
