<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmUpdateSchema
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmUpdateSchema))
        Me.gdvSchemaUpdate = New System.Windows.Forms.DataGridView()
        Me.chkUpdate = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.SchemaName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SchemaNameValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BOT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Your = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        CType(Me.gdvSchemaUpdate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gdvSchemaUpdate
        '
        Me.gdvSchemaUpdate.AllowUserToAddRows = False
        Me.gdvSchemaUpdate.AllowUserToDeleteRows = False
        Me.gdvSchemaUpdate.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gdvSchemaUpdate.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.gdvSchemaUpdate.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gdvSchemaUpdate.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.gdvSchemaUpdate.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gdvSchemaUpdate.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.chkUpdate, Me.SchemaName, Me.SchemaNameValue, Me.BOT, Me.Your})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gdvSchemaUpdate.DefaultCellStyle = DataGridViewCellStyle2
        Me.gdvSchemaUpdate.Location = New System.Drawing.Point(12, 29)
        Me.gdvSchemaUpdate.MultiSelect = False
        Me.gdvSchemaUpdate.Name = "gdvSchemaUpdate"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gdvSchemaUpdate.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.gdvSchemaUpdate.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.gdvSchemaUpdate.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.gdvSchemaUpdate.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gdvSchemaUpdate.Size = New System.Drawing.Size(451, 221)
        Me.gdvSchemaUpdate.TabIndex = 1
        '
        'chkUpdate
        '
        Me.chkUpdate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.chkUpdate.HeaderText = "#"
        Me.chkUpdate.Name = "chkUpdate"
        Me.chkUpdate.Width = 20
        '
        'SchemaName
        '
        Me.SchemaName.HeaderText = "Name"
        Me.SchemaName.Name = "SchemaName"
        '
        'SchemaNameValue
        '
        Me.SchemaNameValue.HeaderText = "NameValue"
        Me.SchemaNameValue.Name = "SchemaNameValue"
        Me.SchemaNameValue.Visible = False
        '
        'BOT
        '
        Me.BOT.HeaderText = "BOT"
        Me.BOT.Name = "BOT"
        Me.BOT.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'Your
        '
        Me.Your.HeaderText = "Your"
        Me.Your.Name = "Your"
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(159, 260)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(75, 23)
        Me.btnUpdate.TabIndex = 2
        Me.btnUpdate.Text = "Update"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(240, 260)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'fmUpdateSchema
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(475, 291)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.gdvSchemaUpdate)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fmUpdateSchema"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Schema Update"
        Me.TopMost = True
        CType(Me.gdvSchemaUpdate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gdvSchemaUpdate As System.Windows.Forms.DataGridView
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents chkUpdate As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents SchemaName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SchemaNameValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BOT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Your As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
