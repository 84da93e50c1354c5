<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.lblCelsius = New System.Windows.Forms.Label()
        Me.grpMoreValues = New System.Windows.Forms.GroupBox()
        Me.chkDew = New System.Windows.Forms.CheckBox()
        Me.chkEmc = New System.Windows.Forms.CheckBox()
        Me.chkGpp = New System.Windows.Forms.CheckBox()
        Me.grpTempScale = New System.Windows.Forms.GroupBox()
        Me.optTempC = New System.Windows.Forms.RadioButton()
        Me.optTempF = New System.Windows.Forms.RadioButton()
        Me.grpSpecies = New System.Windows.Forms.GroupBox()
        Me.lblMc3 = New System.Windows.Forms.Label()
        Me.cboSpecies3 = New System.Windows.Forms.ComboBox()
        Me.lblMc1 = New System.Windows.Forms.Label()
        Me.cboSpecies1 = New System.Windows.Forms.ComboBox()
        Me.lblMc2 = New System.Windows.Forms.Label()
        Me.cboSpecies2 = New System.Windows.Forms.ComboBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.grpMoreValues.SuspendLayout()
        Me.grpTempScale.SuspendLayout()
        Me.grpSpecies.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCelsius
        '
        Me.lblCelsius.AutoSize = True
        Me.lblCelsius.Location = New System.Drawing.Point(4, 37)
        Me.lblCelsius.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblCelsius.Name = "lblCelsius"
        Me.lblCelsius.Size = New System.Drawing.Size(215, 13)
        Me.lblCelsius.TabIndex = 4
        Me.lblCelsius.Text = "Note: Existing Log Files will not be changed."
        '
        'grpMoreValues
        '
        Me.grpMoreValues.Controls.Add(Me.chkDew)
        Me.grpMoreValues.Controls.Add(Me.chkEmc)
        Me.grpMoreValues.Controls.Add(Me.chkGpp)
        Me.grpMoreValues.Location = New System.Drawing.Point(9, 79)
        Me.grpMoreValues.Margin = New System.Windows.Forms.Padding(2)
        Me.grpMoreValues.Name = "grpMoreValues"
        Me.grpMoreValues.Padding = New System.Windows.Forms.Padding(2)
        Me.grpMoreValues.Size = New System.Drawing.Size(222, 81)
        Me.grpMoreValues.TabIndex = 6
        Me.grpMoreValues.TabStop = False
        Me.grpMoreValues.Text = "Show more values on the chart and log:"
        '
        'chkDew
        '
        Me.chkDew.AutoSize = True
        Me.chkDew.Location = New System.Drawing.Point(4, 61)
        Me.chkDew.Margin = New System.Windows.Forms.Padding(2)
        Me.chkDew.Name = "chkDew"
        Me.chkDew.Size = New System.Drawing.Size(101, 17)
        Me.chkDew.TabIndex = 4
        Me.chkDew.Text = "Show Dewpoint"
        Me.chkDew.UseVisualStyleBackColor = True
        '
        'chkEmc
        '
        Me.chkEmc.AutoSize = True
        Me.chkEmc.Location = New System.Drawing.Point(4, 39)
        Me.chkEmc.Margin = New System.Windows.Forms.Padding(2)
        Me.chkEmc.Name = "chkEmc"
        Me.chkEmc.Size = New System.Drawing.Size(79, 17)
        Me.chkEmc.TabIndex = 3
        Me.chkEmc.Text = "Show EMC"
        Me.chkEmc.UseVisualStyleBackColor = True
        '
        'chkGpp
        '
        Me.chkGpp.AutoSize = True
        Me.chkGpp.Location = New System.Drawing.Point(4, 17)
        Me.chkGpp.Margin = New System.Windows.Forms.Padding(2)
        Me.chkGpp.Name = "chkGpp"
        Me.chkGpp.Size = New System.Drawing.Size(78, 17)
        Me.chkGpp.TabIndex = 2
        Me.chkGpp.Text = "Show GPP"
        Me.chkGpp.UseVisualStyleBackColor = True
        '
        'grpTempScale
        '
        Me.grpTempScale.Controls.Add(Me.optTempC)
        Me.grpTempScale.Controls.Add(Me.optTempF)
        Me.grpTempScale.Controls.Add(Me.lblCelsius)
        Me.grpTempScale.Location = New System.Drawing.Point(9, 10)
        Me.grpTempScale.Margin = New System.Windows.Forms.Padding(2)
        Me.grpTempScale.Name = "grpTempScale"
        Me.grpTempScale.Padding = New System.Windows.Forms.Padding(2)
        Me.grpTempScale.Size = New System.Drawing.Size(222, 57)
        Me.grpTempScale.TabIndex = 7
        Me.grpTempScale.TabStop = False
        Me.grpTempScale.Text = "Temperature Scale"
        '
        'optTempC
        '
        Me.optTempC.AutoSize = True
        Me.optTempC.Location = New System.Drawing.Point(98, 17)
        Me.optTempC.Margin = New System.Windows.Forms.Padding(2)
        Me.optTempC.Name = "optTempC"
        Me.optTempC.Size = New System.Drawing.Size(58, 17)
        Me.optTempC.TabIndex = 1
        Me.optTempC.TabStop = True
        Me.optTempC.Text = "Celsius"
        Me.optTempC.UseVisualStyleBackColor = True
        '
        'optTempF
        '
        Me.optTempF.AutoSize = True
        Me.optTempF.Location = New System.Drawing.Point(7, 17)
        Me.optTempF.Margin = New System.Windows.Forms.Padding(2)
        Me.optTempF.Name = "optTempF"
        Me.optTempF.Size = New System.Drawing.Size(75, 17)
        Me.optTempF.TabIndex = 0
        Me.optTempF.TabStop = True
        Me.optTempF.Text = "Fahrenheit"
        Me.optTempF.UseVisualStyleBackColor = True
        '
        'grpSpecies
        '
        Me.grpSpecies.Controls.Add(Me.lblMc3)
        Me.grpSpecies.Controls.Add(Me.cboSpecies3)
        Me.grpSpecies.Controls.Add(Me.lblMc1)
        Me.grpSpecies.Controls.Add(Me.cboSpecies1)
        Me.grpSpecies.Controls.Add(Me.lblMc2)
        Me.grpSpecies.Controls.Add(Me.cboSpecies2)
        Me.grpSpecies.Location = New System.Drawing.Point(9, 174)
        Me.grpSpecies.Margin = New System.Windows.Forms.Padding(2)
        Me.grpSpecies.Name = "grpSpecies"
        Me.grpSpecies.Padding = New System.Windows.Forms.Padding(2)
        Me.grpSpecies.Size = New System.Drawing.Size(222, 132)
        Me.grpSpecies.TabIndex = 8
        Me.grpSpecies.TabStop = False
        Me.grpSpecies.Text = "Species for MC Probes"
        '
        'lblMc3
        '
        Me.lblMc3.AutoSize = True
        Me.lblMc3.Location = New System.Drawing.Point(4, 91)
        Me.lblMc3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblMc3.Name = "lblMc3"
        Me.lblMc3.Size = New System.Drawing.Size(32, 13)
        Me.lblMc3.TabIndex = 16
        Me.lblMc3.Text = "MC 3"
        '
        'cboSpecies3
        '
        Me.cboSpecies3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSpecies3.FormattingEnabled = True
        Me.cboSpecies3.Location = New System.Drawing.Point(7, 107)
        Me.cboSpecies3.Margin = New System.Windows.Forms.Padding(2)
        Me.cboSpecies3.Name = "cboSpecies3"
        Me.cboSpecies3.Size = New System.Drawing.Size(206, 21)
        Me.cboSpecies3.TabIndex = 7
        '
        'lblMc1
        '
        Me.lblMc1.AutoSize = True
        Me.lblMc1.Location = New System.Drawing.Point(4, 15)
        Me.lblMc1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblMc1.Name = "lblMc1"
        Me.lblMc1.Size = New System.Drawing.Size(32, 13)
        Me.lblMc1.TabIndex = 14
        Me.lblMc1.Text = "MC 1"
        '
        'cboSpecies1
        '
        Me.cboSpecies1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSpecies1.FormattingEnabled = True
        Me.cboSpecies1.Location = New System.Drawing.Point(7, 31)
        Me.cboSpecies1.Margin = New System.Windows.Forms.Padding(2)
        Me.cboSpecies1.Name = "cboSpecies1"
        Me.cboSpecies1.Size = New System.Drawing.Size(204, 21)
        Me.cboSpecies1.TabIndex = 5
        '
        'lblMc2
        '
        Me.lblMc2.AutoSize = True
        Me.lblMc2.Location = New System.Drawing.Point(4, 53)
        Me.lblMc2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblMc2.Name = "lblMc2"
        Me.lblMc2.Size = New System.Drawing.Size(32, 13)
        Me.lblMc2.TabIndex = 12
        Me.lblMc2.Text = "MC 2"
        '
        'cboSpecies2
        '
        Me.cboSpecies2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSpecies2.FormattingEnabled = True
        Me.cboSpecies2.Location = New System.Drawing.Point(7, 69)
        Me.cboSpecies2.Margin = New System.Windows.Forms.Padding(2)
        Me.cboSpecies2.Name = "cboSpecies2"
        Me.cboSpecies2.Size = New System.Drawing.Size(204, 21)
        Me.cboSpecies2.TabIndex = 6
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(92, 311)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(2)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(56, 22)
        Me.btnClose.TabIndex = 8
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(240, 340)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.grpSpecies)
        Me.Controls.Add(Me.grpTempScale)
        Me.Controls.Add(Me.grpMoreValues)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.grpMoreValues.ResumeLayout(False)
        Me.grpMoreValues.PerformLayout()
        Me.grpTempScale.ResumeLayout(False)
        Me.grpTempScale.PerformLayout()
        Me.grpSpecies.ResumeLayout(False)
        Me.grpSpecies.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblCelsius As Label
    Friend WithEvents grpMoreValues As GroupBox
    Friend WithEvents chkDew As CheckBox
    Friend WithEvents chkEmc As CheckBox
    Friend WithEvents chkGpp As CheckBox
    Friend WithEvents grpTempScale As GroupBox
    Friend WithEvents optTempC As RadioButton
    Friend WithEvents optTempF As RadioButton
    Friend WithEvents grpSpecies As GroupBox
    Friend WithEvents lblMc3 As Label
    Friend WithEvents cboSpecies3 As ComboBox
    Friend WithEvents lblMc1 As Label
    Friend WithEvents cboSpecies1 As ComboBox
    Friend WithEvents lblMc2 As Label
    Friend WithEvents cboSpecies2 As ComboBox
    Friend WithEvents btnClose As Button
End Class
