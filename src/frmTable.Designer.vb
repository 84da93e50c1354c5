<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTable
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTable))
		Me.btnInfo = New System.Windows.Forms.Button()
		Me.btnOpen = New System.Windows.Forms.Button()
		Me.btnExport = New System.Windows.Forms.Button()
		Me.btnClose = New System.Windows.Forms.Button()
		Me.Grid1 = New System.Windows.Forms.DataGridView()
		Me.btnDelete = New System.Windows.Forms.Button()
		Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
		Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
		CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'btnInfo
		'
		Me.btnInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnInfo.Location = New System.Drawing.Point(9, 328)
		Me.btnInfo.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
		Me.btnInfo.Name = "btnInfo"
		Me.btnInfo.Size = New System.Drawing.Size(56, 22)
		Me.btnInfo.TabIndex = 1
		Me.btnInfo.Text = "Info"
		Me.btnInfo.UseVisualStyleBackColor = True
		'
		'btnOpen
		'
		Me.btnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnOpen.Location = New System.Drawing.Point(70, 328)
		Me.btnOpen.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
		Me.btnOpen.Name = "btnOpen"
		Me.btnOpen.Size = New System.Drawing.Size(56, 22)
		Me.btnOpen.TabIndex = 2
		Me.btnOpen.Text = "Open"
		Me.btnOpen.UseVisualStyleBackColor = True
		'
		'btnExport
		'
		Me.btnExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnExport.Location = New System.Drawing.Point(130, 328)
		Me.btnExport.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
		Me.btnExport.Name = "btnExport"
		Me.btnExport.Size = New System.Drawing.Size(56, 22)
		Me.btnExport.TabIndex = 3
		Me.btnExport.Text = "Export"
		Me.btnExport.UseVisualStyleBackColor = True
		'
		'btnClose
		'
		Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnClose.Location = New System.Drawing.Point(250, 328)
		Me.btnClose.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
		Me.btnClose.Name = "btnClose"
		Me.btnClose.Size = New System.Drawing.Size(56, 22)
		Me.btnClose.TabIndex = 6
		Me.btnClose.Text = "Close"
		Me.btnClose.UseVisualStyleBackColor = True
		'
		'Grid1
		'
		Me.Grid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Grid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.Grid1.Location = New System.Drawing.Point(9, 10)
		Me.Grid1.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
		Me.Grid1.Name = "Grid1"
		Me.Grid1.RowHeadersWidth = 62
		Me.Grid1.RowTemplate.Height = 24
		Me.Grid1.Size = New System.Drawing.Size(463, 313)
		Me.Grid1.TabIndex = 0
		'
		'btnDelete
		'
		Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnDelete.Location = New System.Drawing.Point(190, 328)
		Me.btnDelete.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
		Me.btnDelete.Name = "btnDelete"
		Me.btnDelete.Size = New System.Drawing.Size(56, 22)
		Me.btnDelete.TabIndex = 5
		Me.btnDelete.Text = "Delete"
		Me.btnDelete.UseVisualStyleBackColor = True
		'
		'PrintDialog1
		'
		Me.PrintDialog1.UseEXDialog = True
		'
		'frmTable
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(484, 363)
		Me.Controls.Add(Me.btnDelete)
		Me.Controls.Add(Me.Grid1)
		Me.Controls.Add(Me.btnClose)
		Me.Controls.Add(Me.btnExport)
		Me.Controls.Add(Me.btnOpen)
		Me.Controls.Add(Me.btnInfo)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(499, 395)
		Me.Name = "frmTable"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Log"
		CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents btnInfo As System.Windows.Forms.Button
	Friend WithEvents btnOpen As System.Windows.Forms.Button
	Friend WithEvents btnExport As System.Windows.Forms.Button
	Friend WithEvents btnClose As System.Windows.Forms.Button
	Friend WithEvents Grid1 As System.Windows.Forms.DataGridView
	Friend WithEvents btnDelete As System.Windows.Forms.Button
	Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
	Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
End Class
