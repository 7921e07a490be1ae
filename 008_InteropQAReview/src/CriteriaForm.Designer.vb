<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CriteriaForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CriteriaForm))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.lblComments = New System.Windows.Forms.Label()
        Me.txtComments = New System.Windows.Forms.TextBox()
        Me.lblDictated = New System.Windows.Forms.Label()
        Me.txtDictated = New System.Windows.Forms.TextBox()
        Me.lblTranscribed = New System.Windows.Forms.Label()
        Me.txtTranscribed = New System.Windows.Forms.TextBox()
        Me.lblErrorCriteria = New System.Windows.Forms.Label()
        Me.SmartCombobox1 = New InteropQAReview.SmartCombobox()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnCancel.Location = New System.Drawing.Point(298, 163)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 16
        Me.btnCancel.Text = "Cance&l"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnOk.Location = New System.Drawing.Point(207, 163)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 14
        Me.btnOk.Text = "&OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'lblComments
        '
        Me.lblComments.AutoSize = True
        Me.lblComments.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblComments.Location = New System.Drawing.Point(6, 128)
        Me.lblComments.Name = "lblComments"
        Me.lblComments.Size = New System.Drawing.Size(75, 15)
        Me.lblComments.TabIndex = 17
        Me.lblComments.Text = "Comments"
        '
        'txtComments
        '
        Me.txtComments.Location = New System.Drawing.Point(121, 117)
        Me.txtComments.Multiline = True
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(437, 40)
        Me.txtComments.TabIndex = 13
        '
        'lblDictated
        '
        Me.lblDictated.AutoSize = True
        Me.lblDictated.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblDictated.Location = New System.Drawing.Point(6, 60)
        Me.lblDictated.Name = "lblDictated"
        Me.lblDictated.Size = New System.Drawing.Size(60, 15)
        Me.lblDictated.TabIndex = 15
        Me.lblDictated.Text = "Dictated"
        '
        'txtDictated
        '
        Me.txtDictated.Location = New System.Drawing.Point(121, 46)
        Me.txtDictated.Multiline = True
        Me.txtDictated.Name = "txtDictated"
        Me.txtDictated.Size = New System.Drawing.Size(437, 40)
        Me.txtDictated.TabIndex = 9
        '
        'lblTranscribed
        '
        Me.lblTranscribed.AutoSize = True
        Me.lblTranscribed.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblTranscribed.Location = New System.Drawing.Point(6, 15)
        Me.lblTranscribed.Name = "lblTranscribed"
        Me.lblTranscribed.Size = New System.Drawing.Size(83, 15)
        Me.lblTranscribed.TabIndex = 11
        Me.lblTranscribed.Text = "Transcribed"
        '
        'txtTranscribed
        '
        Me.txtTranscribed.Location = New System.Drawing.Point(121, 4)
        Me.txtTranscribed.Multiline = True
        Me.txtTranscribed.Name = "txtTranscribed"
        Me.txtTranscribed.ReadOnly = True
        Me.txtTranscribed.Size = New System.Drawing.Size(437, 40)
        Me.txtTranscribed.TabIndex = 8
        '
        'lblErrorCriteria
        '
        Me.lblErrorCriteria.AutoSize = True
        Me.lblErrorCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblErrorCriteria.Location = New System.Drawing.Point(6, 97)
        Me.lblErrorCriteria.Name = "lblErrorCriteria"
        Me.lblErrorCriteria.Size = New System.Drawing.Size(90, 15)
        Me.lblErrorCriteria.TabIndex = 10
        Me.lblErrorCriteria.Text = "Error Criteria"
        '
        'SmartCombobox1
        '
        Me.SmartCombobox1.BackColor = System.Drawing.Color.LightGray
        Me.SmartCombobox1.BackgroundColor = CType(13882323, Long)
        Me.SmartCombobox1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SmartCombobox1.ForegroundColor = CType(-2147483630, Long)
        Me.SmartCombobox1.InCriteriaForm = False
        Me.SmartCombobox1.Location = New System.Drawing.Point(121, 92)
        Me.SmartCombobox1.Name = "SmartCombobox1"
        Me.SmartCombobox1.Size = New System.Drawing.Size(437, 20)
        Me.SmartCombobox1.TabIndex = 12
        '
        'CriteriaForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ClientSize = New System.Drawing.Size(570, 190)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.lblComments)
        Me.Controls.Add(Me.txtComments)
        Me.Controls.Add(Me.lblDictated)
        Me.Controls.Add(Me.txtDictated)
        Me.Controls.Add(Me.lblTranscribed)
        Me.Controls.Add(Me.txtTranscribed)
        Me.Controls.Add(Me.lblErrorCriteria)
        Me.Controls.Add(Me.SmartCombobox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "CriteriaForm"
        Me.Text = "CriteriaForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblComments As System.Windows.Forms.Label
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents lblDictated As System.Windows.Forms.Label
    Friend WithEvents txtDictated As System.Windows.Forms.TextBox
    Friend WithEvents lblTranscribed As System.Windows.Forms.Label
    Friend WithEvents txtTranscribed As System.Windows.Forms.TextBox
    Friend WithEvents lblErrorCriteria As System.Windows.Forms.Label
    Friend WithEvents SmartCombobox1 As InteropQAReview.SmartCombobox
End Class
