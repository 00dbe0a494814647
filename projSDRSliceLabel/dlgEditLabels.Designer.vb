<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgEditLabels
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gridSliceLabels = New System.Windows.Forms.DataGridView()
        Me.LowLimit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HighLimit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Mode = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.LabelText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextColor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BackgroundColor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnDiscard = New System.Windows.Forms.Button()
        Me.btnRestore = New System.Windows.Forms.Button()
        CType(Me.gridSliceLabels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridSliceLabels
        '
        Me.gridSliceLabels.AllowUserToResizeRows = False
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridSliceLabels.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.gridSliceLabels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridSliceLabels.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LowLimit, Me.HighLimit, Me.Mode, Me.LabelText, Me.TextColor, Me.BackgroundColor})
        Me.gridSliceLabels.Location = New System.Drawing.Point(12, 58)
        Me.gridSliceLabels.Name = "gridSliceLabels"
        Me.gridSliceLabels.Size = New System.Drawing.Size(650, 495)
        Me.gridSliceLabels.TabIndex = 1
        '
        'LowLimit
        '
        Me.LowLimit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.LowLimit.DataPropertyName = "LowLimit"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.LowLimit.DefaultCellStyle = DataGridViewCellStyle5
        Me.LowLimit.HeaderText = "Low Frequency Limit (MHz)"
        Me.LowLimit.Name = "LowLimit"
        Me.LowLimit.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.LowLimit.ToolTipText = "Enter low frequency limit of band segment"
        Me.LowLimit.Width = 120
        '
        'HighLimit
        '
        Me.HighLimit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.HighLimit.DataPropertyName = "HighLimit"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.HighLimit.DefaultCellStyle = DataGridViewCellStyle1
        Me.HighLimit.HeaderText = "High Frequency Limit (MHz)"
        Me.HighLimit.Name = "HighLimit"
        Me.HighLimit.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.HighLimit.ToolTipText = "Enter high frequency limit of band segment"
        Me.HighLimit.Width = 120
        '
        'Mode
        '
        Me.Mode.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Mode.DataPropertyName = "Mode"
        Me.Mode.HeaderText = "Mode"
        Me.Mode.Items.AddRange(New Object() {"CW", "DIGL", "DIGU", "RTTY", "SSB", "AM", "FM"})
        Me.Mode.Name = "Mode"
        Me.Mode.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Mode.ToolTipText = "Select mode"
        Me.Mode.Width = 60
        '
        'LabelText
        '
        Me.LabelText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.LabelText.DataPropertyName = "LabelText"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.LabelText.DefaultCellStyle = DataGridViewCellStyle2
        Me.LabelText.HeaderText = "Label Text"
        Me.LabelText.Name = "LabelText"
        Me.LabelText.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.LabelText.ToolTipText = "Enter label text"
        Me.LabelText.Width = 70
        '
        'TextColor
        '
        Me.TextColor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.TextColor.DataPropertyName = "TextColor"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.TextColor.DefaultCellStyle = DataGridViewCellStyle3
        Me.TextColor.HeaderText = "Text Color"
        Me.TextColor.Name = "TextColor"
        Me.TextColor.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TextColor.Width = 110
        '
        'BackgroundColor
        '
        Me.BackgroundColor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.BackgroundColor.DataPropertyName = "BackgroundColor"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.BackgroundColor.DefaultCellStyle = DataGridViewCellStyle6
        Me.BackgroundColor.HeaderText = "Background Color"
        Me.BackgroundColor.Name = "BackgroundColor"
        Me.BackgroundColor.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.BackgroundColor.Width = 110
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.LightSteelBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(679, 44)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "Edit Slice Labels"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnDelete
        '
        Me.btnDelete.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btnDelete.Location = New System.Drawing.Point(12, 567)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(156, 30)
        Me.btnDelete.TabIndex = 3
        Me.btnDelete.Text = "Delete Selected Labels"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btnSave.Location = New System.Drawing.Point(273, 567)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(120, 30)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Save Changes"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnDiscard
        '
        Me.btnDiscard.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btnDiscard.Location = New System.Drawing.Point(407, 567)
        Me.btnDiscard.Name = "btnDiscard"
        Me.btnDiscard.Size = New System.Drawing.Size(120, 30)
        Me.btnDiscard.TabIndex = 5
        Me.btnDiscard.Text = "Discard Changes"
        Me.btnDiscard.UseVisualStyleBackColor = True
        '
        'btnRestore
        '
        Me.btnRestore.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btnRestore.Location = New System.Drawing.Point(541, 567)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(120, 30)
        Me.btnRestore.TabIndex = 6
        Me.btnRestore.Text = "Restore Defaults"
        Me.btnRestore.UseVisualStyleBackColor = True
        '
        'dlgEditLabels
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(679, 612)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.btnDiscard)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.gridSliceLabels)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgEditLabels"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        CType(Me.gridSliceLabels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridSliceLabels As System.Windows.Forms.DataGridView
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents LowLimit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HighLimit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Mode As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents LabelText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TextColor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BackgroundColor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnDiscard As System.Windows.Forms.Button
    Friend WithEvents btnRestore As System.Windows.Forms.Button

End Class
