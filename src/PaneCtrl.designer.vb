<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PaneCtrl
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gdvCustomValidation = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblDsDate = New System.Windows.Forms.Label()
        Me.gdvSchemaValidation = New System.Windows.Forms.DataGridView()
        Me.lblOrgId = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.tbPgeSchemaError = New System.Windows.Forms.TabPage()
        Me.tbCtrlError = New System.Windows.Forms.TabControl()
        Me.tbPgeCustomError = New System.Windows.Forms.TabPage()
        Me.dlgSaveFile = New System.Windows.Forms.SaveFileDialog()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        CType(Me.gdvCustomValidation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gdvSchemaValidation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbPgeSchemaError.SuspendLayout()
        Me.tbCtrlError.SuspendLayout()
        Me.tbPgeCustomError.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'gdvCustomValidation
        '
        Me.gdvCustomValidation.AllowUserToAddRows = False
        Me.gdvCustomValidation.AllowUserToDeleteRows = False
        Me.gdvCustomValidation.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.gdvCustomValidation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gdvCustomValidation.Location = New System.Drawing.Point(7, 6)
        Me.gdvCustomValidation.Name = "gdvCustomValidation"
        Me.gdvCustomValidation.ReadOnly = True
        Me.gdvCustomValidation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.gdvCustomValidation.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gdvCustomValidation.Size = New System.Drawing.Size(1225, 181)
        Me.gdvCustomValidation.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Organization Id:"
        '
        'lblDsDate
        '
        Me.lblDsDate.AutoSize = True
        Me.lblDsDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.lblDsDate.Location = New System.Drawing.Point(96, 25)
        Me.lblDsDate.Name = "lblDsDate"
        Me.lblDsDate.Size = New System.Drawing.Size(88, 13)
        Me.lblDsDate.TabIndex = 13
        Me.lblDsDate.Text = "Data Set Date"
        '
        'gdvSchemaValidation
        '
        Me.gdvSchemaValidation.AllowUserToAddRows = False
        Me.gdvSchemaValidation.AllowUserToDeleteRows = False
        Me.gdvSchemaValidation.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.gdvSchemaValidation.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gdvSchemaValidation.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.gdvSchemaValidation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gdvSchemaValidation.DefaultCellStyle = DataGridViewCellStyle2
        Me.gdvSchemaValidation.Location = New System.Drawing.Point(7, 7)
        Me.gdvSchemaValidation.MultiSelect = False
        Me.gdvSchemaValidation.Name = "gdvSchemaValidation"
        Me.gdvSchemaValidation.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gdvSchemaValidation.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.gdvSchemaValidation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.gdvSchemaValidation.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gdvSchemaValidation.Size = New System.Drawing.Size(1225, 181)
        Me.gdvSchemaValidation.TabIndex = 0
        '
        'lblOrgId
        '
        Me.lblOrgId.AutoSize = True
        Me.lblOrgId.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.lblOrgId.Location = New System.Drawing.Point(96, 6)
        Me.lblOrgId.Name = "lblOrgId"
        Me.lblOrgId.Size = New System.Drawing.Size(93, 13)
        Me.lblOrgId.TabIndex = 12
        Me.lblOrgId.Text = "Organization Id"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.lblStatus.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblStatus.Location = New System.Drawing.Point(546, 16)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(163, 13)
        Me.lblStatus.TabIndex = 11
        Me.lblStatus.Text = "[Success or Error Message]"
        '
        'tbPgeSchemaError
        '
        Me.tbPgeSchemaError.Controls.Add(Me.gdvSchemaValidation)
        Me.tbPgeSchemaError.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.tbPgeSchemaError.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbPgeSchemaError.Location = New System.Drawing.Point(4, 22)
        Me.tbPgeSchemaError.Name = "tbPgeSchemaError"
        Me.tbPgeSchemaError.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPgeSchemaError.Size = New System.Drawing.Size(1237, 193)
        Me.tbPgeSchemaError.TabIndex = 0
        Me.tbPgeSchemaError.Text = "Schema Errors"
        Me.tbPgeSchemaError.UseVisualStyleBackColor = True
        '
        'tbCtrlError
        '
        Me.tbCtrlError.Controls.Add(Me.tbPgeSchemaError)
        Me.tbCtrlError.Controls.Add(Me.tbPgeCustomError)
        Me.tbCtrlError.Location = New System.Drawing.Point(7, 19)
        Me.tbCtrlError.Name = "tbCtrlError"
        Me.tbCtrlError.SelectedIndex = 0
        Me.tbCtrlError.Size = New System.Drawing.Size(1245, 219)
        Me.tbCtrlError.TabIndex = 3
        '
        'tbPgeCustomError
        '
        Me.tbPgeCustomError.Controls.Add(Me.gdvCustomValidation)
        Me.tbPgeCustomError.Location = New System.Drawing.Point(4, 22)
        Me.tbPgeCustomError.Name = "tbPgeCustomError"
        Me.tbPgeCustomError.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPgeCustomError.Size = New System.Drawing.Size(1237, 193)
        Me.tbPgeCustomError.TabIndex = 1
        Me.tbPgeCustomError.Text = "Custom Errors"
        Me.tbPgeCustomError.UseVisualStyleBackColor = True
        '
        'dlgSaveFile
        '
        Me.dlgSaveFile.DefaultExt = "XML"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Data Set Date:"
        '
        'GroupBox2
        '
        Me.GroupBox2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox2.Controls.Add(Me.lblStatus)
        Me.GroupBox2.Controls.Add(Me.tbCtrlError)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 45)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1255, 244)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Errors"
        '
        'PaneCtrl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblDsDate)
        Me.Controls.Add(Me.lblOrgId)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox2)
        Me.Name = "PaneCtrl"
        Me.Size = New System.Drawing.Size(1280, 294)
        CType(Me.gdvCustomValidation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gdvSchemaValidation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbPgeSchemaError.ResumeLayout(False)
        Me.tbCtrlError.ResumeLayout(False)
        Me.tbPgeCustomError.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gdvCustomValidation As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblDsDate As System.Windows.Forms.Label
    Friend WithEvents gdvSchemaValidation As System.Windows.Forms.DataGridView
    Friend WithEvents lblOrgId As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents tbPgeSchemaError As System.Windows.Forms.TabPage
    Friend WithEvents tbCtrlError As System.Windows.Forms.TabControl
    Friend WithEvents tbPgeCustomError As System.Windows.Forms.TabPage
    Friend WithEvents dlgSaveFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox

End Class
