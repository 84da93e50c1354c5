''' <summary>
''' A settings dialog that copies global settings into its controls on Load and writes them back to
''' the globals and the INI "General" section when it closes. Load fills three species combos from
''' the Species array and selects each saved species id. Closing stores each choice as an id or as
''' 0/1 and refreshes the temperature alarm caption on frmBL2App.
''' </summary>
Public Class frmSettings
    Private Sub frmSettings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' The combo index is used directly as the Species index, so the combos must keep the order
        ' they were filled in on Load. With no species listed nothing is selected, and the ids stay.
        If nSpeciesCount > 0 Then
            nMcSpId1 = Species(cboSpecies1.SelectedIndex).nId
            WriteIniSetting("General", "McSp1", Format(nMcSpId1))

            nMcSpId2 = Species(cboSpecies2.SelectedIndex).nId
            WriteIniSetting("General", "McSp2", Format(nMcSpId2))

            nMcSpId3 = Species(cboSpecies3.SelectedIndex).nId
            WriteIniSetting("General", "McSp3", Format(nMcSpId3))
        End If

        ' Only optTempC is read, so any other state counts as Fahrenheit (0).
        If optTempC.Checked Then
            nCelsius = 1
        Else
            nCelsius = 0
        End If
        WriteIniSetting("General", "Celsius", Format(nCelsius))
        ' The main form's caption is updated here so the new unit shows at once.
        If nCelsius = 0 Then
            frmBL2App.capTempAlarm.Text = "Temperature °F Alarm"
        Else
            frmBL2App.capTempAlarm.Text = "Temperature °C Alarm"
        End If

        If chkGpp.Checked Then
            nAhGpp = 1
        Else
            nAhGpp = 0
        End If
        WriteIniSetting("General", "AhGpp", Format(nAhGpp))

        If chkEmc.Checked Then
            nEmc = 1
        Else
            nEmc = 0
        End If
        WriteIniSetting("General", "Emc", Format(nEmc))

        If chkDew.Checked Then
            nDew = 1
        Else
            nDew = 0
        End If
        WriteIniSetting("General", "Dewpoint", Format(nDew))

    End Sub

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Clearing before filling stops a reopened form from doubling the entries, which would
        ' break the index match with Species.
        cboSpecies1.Items.Clear()
        cboSpecies2.Items.Clear()
        cboSpecies3.Items.Clear()

        Dim i As Integer
        For i = 0 To nSpeciesCount - 1
            cboSpecies1.Items.Add(Species(i).sName)
            cboSpecies2.Items.Add(Species(i).sName)
            cboSpecies3.Items.Add(Species(i).sName)
        Next
        ' Selecting the first species by default means an id found nowhere in Species gets
        ' replaced by Species(0).nId when the form closes.
        If nSpeciesCount > 0 Then
            cboSpecies1.SelectedIndex = 0
            cboSpecies2.SelectedIndex = 0
            cboSpecies3.SelectedIndex = 0
        End If
        ' If two species share an id, the later index wins.
        For i = 0 To nSpeciesCount - 1
            If nMcSpId1 = Species(i).nId Then
                cboSpecies1.SelectedIndex = i
            End If
            If nMcSpId2 = Species(i).nId Then
                cboSpecies2.SelectedIndex = i
            End If
            If nMcSpId3 = Species(i).nId Then
                cboSpecies3.SelectedIndex = i
            End If
        Next
        If nCelsius <> 0 Then
            optTempC.Checked = True
        Else
            optTempF.Checked = True
        End If

        ' Any nonzero stored value ticks the box, and closing writes it back as 1.
        chkGpp.Checked = (nAhGpp <> 0)
        chkEmc.Checked = (nEmc <> 0)
        chkDew.Checked = (nDew <> 0)

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Close raises FormClosing, which saves the settings.
        Me.Close()
    End Sub
End Class
