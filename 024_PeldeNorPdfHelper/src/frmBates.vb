''' <summary>
''' Dialog for editing Bates profiles, which hold the digit count, start number, prefix, suffix,
''' font, size, colour and placement, kept in objGlobalSettings.Bates.dicList and persisted through
''' SaveBatesTemplates. blnSettingsMode selects one of two layouts set up in frmBates_Load: a
''' profile editor driven by tbTemplateName and TemplateNameToEdit, or a picker driven by
''' cboTemplates that also records the chosen profile in objUISettings. Values flow from a cBate
''' into the controls through the load routines and SetChosenColor, and back from the controls into
''' a new cBate through GetColorIndex and SaveTemplateBates. intFontColor is the hand-off between
''' the colour option buttons and cBate, so GetColorIndex must refresh it before it is copied out. A
''' per-profile counter lives in the registry under "BATES_" plus the profile name, and a reset is
''' written only when cmdSave_Click reaches its end and closes the dialog with OK.
''' </summary>
Public Class frmBates
    ''' <summary>
    ''' Set by the caller before the form loads. True shows the name box for creating or editing one
    ''' profile; False shows the profile combo for choosing the profile to apply.
    ''' </summary>
    Public blnSettingsMode As Boolean = False
    ''' <summary>
    ''' Holds the profile whose values are copied into the controls on load. After a successful save
    ''' in picker mode it is replaced by a new cBate built from the controls, so the caller can read
    ''' it once the dialog returns OK.
    ''' </summary>
    Public PDFBates As New cBate
    ''' <summary>
    ''' In editor mode this is the profile name passed in, where empty means a new profile. On save
    ''' it becomes the trimmed name actually stored.
    ''' </summary>
    Public TemplateNameToEdit As String = ""
    ''' <summary>
    ''' Colour as an enColors value stored as Integer. It is written by GetColorIndex and by the
    ''' load routines, and read by SetChosenColor and when building a cBate.
    ''' </summary>
    Public intFontColor As Integer = 0
    ''' <summary>
    ''' Becomes True only after the user confirms a reset in cbResetCounter_Click. It stays True for
    ''' the rest of the dialog and tells cmdSave_Click to write the registry counter.
    ''' </summary>
    Public blnResetCounter As Boolean = False

    ''' <summary>
    ''' Turns intFontColor back into a checked colour button, which through its CheckedChanged
    ''' handler also paints the tlpColor swatch. Callers must set intFontColor before calling this.
    ''' </summary>
    Private Sub SetChosenColor()
        If intFontColor = enColors.BLACK Then
            optBLACK.Checked = True
        ElseIf intFontColor = enColors.BLUE Then
            optBLUE.Checked = True
        ElseIf intFontColor = enColors.CYAN Then
            optCYAN.Checked = True
        ElseIf intFontColor = enColors.DARK_GRAY Then
            optDARK_GRAY.Checked = True
        ElseIf intFontColor = enColors.GRAY Then
            optGRAY.Checked = True
        ElseIf intFontColor = enColors.GREEN Then
            optGREEN.Checked = True
        ElseIf intFontColor = enColors.LIGHT_GRAY Then
            optLIGHT_GRAY.Checked = True
        ElseIf intFontColor = enColors.MAGENTA Then
            optMAGENTA.Checked = True
        ElseIf intFontColor = enColors.ORANGE Then
            optORANGE.Checked = True
        ElseIf intFontColor = enColors.PINK Then
            optPINK.Checked = True
        ElseIf intFontColor = enColors.RED Then
            optRED.Checked = True
        ElseIf intFontColor = enColors.WHITE Then
            optWHITE.Checked = True
        ElseIf intFontColor = enColors.YELLOW Then
            optYELLOW.Checked = True
        Else
            ' Any value that matches no enColors member falls back to black, so a stored colour
            ' out of range still leaves a button checked.
            optBLACK.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the colour buttons in the listed order and keeps the first checked one. If none is
    ''' checked the result is black, mirroring the fallback in SetChosenColor.
    ''' </summary>
    Private Sub GetColorIndex()
        ' Errors are passed to subGlobalErrorHandler under this routine's name and are not raised
        ' to the caller, so intFontColor keeps its previous value on failure.
        On Error GoTo L0

        '30:
        If optBLACK.Checked Then
            '40:
            '50:
            intFontColor = enColors.BLACK
            '60:
        ElseIf optBLUE.Checked Then
            '70:
            '80:
            intFontColor = enColors.BLUE
            '90:
        ElseIf optCYAN.Checked Then
            '100:
            '110:
            intFontColor = enColors.CYAN
            '120:
        ElseIf optDARK_GRAY.Checked Then
            '130:
            '140:
            intFontColor = enColors.DARK_GRAY
            '150:
        ElseIf optGRAY.Checked Then
            '160:
            '170:
            intFontColor = enColors.GRAY
            '180:
        ElseIf optGREEN.Checked Then
            '190:
            '200:
            intFontColor = enColors.GREEN
            '210:
        ElseIf optLIGHT_GRAY.Checked Then
            '220:
            '230:
            intFontColor = enColors.LIGHT_GRAY
            '240:
        ElseIf optMAGENTA.Checked Then
            '250:
            '260:
            intFontColor = enColors.MAGENTA
            '270:
        ElseIf optORANGE.Checked Then
            '280:
            '290:
            intFontColor = enColors.ORANGE
            '300:
        ElseIf optPINK.Checked Then
            '310:
            '320:
            intFontColor = enColors.PINK
            '330:
        ElseIf optRED.Checked Then
            '340:
            '350:
            intFontColor = enColors.RED
            '360:
        ElseIf optWHITE.Checked Then
            '370:
            '380:
            intFontColor = enColors.WHITE
            '390:
        ElseIf optYELLOW.Checked Then
            '400:
            '410:
            intFontColor = enColors.YELLOW
            '420:
        Else
            '430:
            intFontColor = enColors.BLACK
            '440:
            '450:
        End If
        '480:
        Exit Sub
' Shared error exit. The same pattern recurs in each routine below: report, then return without
' rethrowing.
L0:
        '490:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.GetColorIndex")
    End Sub

    ''' <summary>
    ''' Validates in a fixed order, stopping at the first failure with a message in lblWarning and
    ''' the dialog still open. The checks are font size, then start number, then the profile name.
    ''' In editor mode it stores the profile under the typed name. In picker mode it also remembers
    ''' the chosen name in objUISettings, stores the profile, and rebuilds PDFBates from the
    ''' controls. If a reset was confirmed, the registry counter is set to Start At minus one; for
    ''' example, Start At 25 stores 24, matching what cbResetCounter_Click showed. Only a pass
    ''' through every step sets DialogResult OK.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        '10:
        On Error GoTo L0

        ' Only the exact texts "0" and "" are rejected here. Any other non-numeric text reaches
        ' CDbl later and ends in the error handler instead.
        If cboSize.Text = "0" Or cboSize.Text = "" Then
            '501:
            lblWarning.Text = "Font Size should be greater than zero!"
            '601:
            Exit Sub
        End If
        '20:
        GetColorIndex()
        '30:
        lblProfileName.ForeColor = Color.Black
        '40:
        lblStart.ForeColor = Color.Black
        '50:
        If Trim(tbStart.Text) = "0" Then
            '60:
            lblWarning.Text = "Start number should be greater than zero (0)"
            '70:
            lblStart.ForeColor = Color.Red
            '80:
            Exit Sub
        End If
        '100:
        If blnSettingsMode Then
            '110:
            If Trim(tbTemplateName.Text) = "" Then
                '120:
                lblWarning.Text = "Enter a profile name to continue!"
                '130:
                lblProfileName.ForeColor = Color.Red
                '140:
                Exit Sub
            End If
            '170:
            TemplateNameToEdit = Trim(tbTemplateName.Text)
            '220:
            SaveTemplateBates(TemplateNameToEdit)
            '230:
        Else
            '240:
            If Trim(cboTemplates.Text) <> "" Then
                '250:
                objUISettings.SelectedTemplate_Bates = Trim(cboTemplates.Text)
                '260:
                objUISettings.SaveUITemplates()
                '280:
                TemplateNameToEdit = Trim(cboTemplates.Text)
                '330:
                SaveTemplateBates(TemplateNameToEdit)
                '340:
            Else
                '350:
                lblWarning.Text = "Choose an existing profile or type in a new name to continue"
                '360:
                Exit Sub
            End If
            '380:
            PDFBates = New cBate
            '390:
            TemplateNameToEdit = Trim(cboTemplates.Text)
            '400:
            With PDFBates
                ' The fields are copied from the controls rather than from the stored profile, but
                ' they match what SaveTemplateBates has just written under the same name.
                .BatesTemplateName = TemplateNameToEdit
                '410:
                .batesDigits = CInt(tbDigits.Text)
                '420:
                .batesStartAt = CInt(tbStart.Text)
                '430:
                .batesPrefix = tbPrefix.Text
                '440:
                .batesSuffix = tbSuffix.Text
                '450:
                .intFontColor = intFontColor
                '460:
                .FontName = cboFonts.Text
                '470:
                .batesFontSize = CDbl(cboSize.Text)
                ' Placement is read back from the dictionary entry that SaveTemplateBates wrote a
                ' few steps earlier, so it reflects the placement button checked at save time.
                .batesPlacement = objGlobalSettings.Bates.dicList(TemplateNameToEdit).batesPlacement
                '480:
                .BatesTemplateName = TemplateNameToEdit
                '490:
            End With
            '500:
        End If
        '510:
        If blnResetCounter Then
            '520:
            WriteSettingToRegistry("", "BATES_" & PDFBates.BatesTemplateName, CStr(CInt(tbStart.Text) - 1))
            '530:
        End If
        '540:
        DialogResult = DialogResult.OK
        '550:
        Exit Sub
' Reached on conversion failures such as an empty digits or start box. DialogResult is left unset,
' so the form stays open.
L0:
        '560:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.cmdSave_Click")
    End Sub

    ''' <summary>
    ''' Builds a new cBate from the current control values and either replaces the dictionary entry
    ''' with the same name or adds a new one. It then persists every profile through
    ''' SaveBatesTemplates. It is used by cmdSave_Click, cbNew_Click and cbSaveTemplate_Click. If no
    ''' placement button is checked, batesPlacement keeps whatever default cBate gives it.
    ''' </summary>
    Public Sub SaveTemplateBates(strTemplate As String)
        '10:
        On Error GoTo L0
        '50:
        Dim objTemplate As New cBate
        '60:
        With objTemplate
            ' GetColorIndex runs inside the With block so that intFontColor is current before it
            ' is copied into the template a few lines later.
            .BatesTemplateName = strTemplate
            '70:
            GetColorIndex()
            '80:
            .batesDigits = CInt(tbDigits.Text)
            '90:
            .batesStartAt = CInt(tbStart.Text)
            '100:
            .batesPrefix = tbPrefix.Text
            '110:
            .batesSuffix = tbSuffix.Text
            '120:
            .intFontColor = intFontColor
            '130:
            .FontName = cboFonts.Text
            '140:
            .batesFontSize = CDbl(cboSize.Text)
            '160:
            If optTopLeft.Checked Then
                '170:
                .batesPlacement = enBatesPlacement.TopLeft
                '180:
            ElseIf optTopMiddle.Checked Then
                '190:
                .batesPlacement = enBatesPlacement.TopCenter
                '200:
            ElseIf optTopRight.Checked Then
                '210:
                .batesPlacement = enBatesPlacement.TopRight
                '220:
            ElseIf optBottomLeft.Checked Then
                '230:
                .batesPlacement = enBatesPlacement.BottomLeft
                '240:
            ElseIf optBottomMiddle.Checked Then
                '250:
                .batesPlacement = enBatesPlacement.BottomCenter
                '260:
            ElseIf optBottomRight.Checked Then
                '270:
                .batesPlacement = enBatesPlacement.BottomRight
                '320:
            End If
            '330:
        End With
        '340:
        If objGlobalSettings.Bates.dicList.ContainsKey(objTemplate.BatesTemplateName) Then
            '350:
            objGlobalSettings.Bates.dicList(objTemplate.BatesTemplateName) = objTemplate
        Else
            '360:
            objGlobalSettings.Bates.dicList.Add(objTemplate.BatesTemplateName, objTemplate)
        End If
        '370:
        objGlobalSettings.SaveBatesTemplates()
        '620:
        Exit Sub
' An error here, for example from CInt on an empty digits box, skips the dictionary update and the
' save. Callers such as cmdSave_Click still carry on afterwards.
L0:
        '630:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.SaveTemplate")
    End Sub

    ''' <summary>
    ''' Loads a profile into the controls only when the combo text names an existing profile. A
    ''' blank name resets the controls to defaults and disables Save and Remove. A non-blank name
    ''' that is not stored enables both buttons but leaves the controls unchanged.
    ''' </summary>
    Private Sub cboTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTemplates.SelectedIndexChanged
        '10:
        On Error GoTo L0
        '20:
        Dim strTempName As String = ""
        '40:
        strTempName = cboTemplates.Text

        '60:
        If objGlobalSettings.Bates.dicList.ContainsKey(strTempName) Then
            '70:
            PDFBates = objGlobalSettings.Bates.dicList(strTempName)
            '80:
            LoadSettingsFromParameters(PDFBates)
            '90:
            lblWarning.Text = "'" & strTempName & "' loaded!"
            '100:
        End If
        '110:
        If Trim(strTempName) <> "" Then
            '120:
            cbSaveTemplate.Enabled = True
            '130:
            cbRemove.Enabled = True
            '140:
        Else
            ' With no profile selected the controls fall back to the fixed defaults, which also
            ' hides the counter group.
            LoadDefaultparametersToControls()
            '150:
            cbSaveTemplate.Enabled = False
            '160:
            cbRemove.Enabled = False
            '170:
        End If
        '180:
        Exit Sub
' Errors while loading are reported, and the controls keep whatever values were copied before the
' failure.
L0:
        '190:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.cboTemplates_SelectedIndexChanged")
    End Sub

    ''' <summary>
    ''' Copies every field of the given profile into the controls and shows its stored counter.
    ''' intFontColor is assigned before SetChosenColor runs, because that call reads the field to
    ''' check the right colour button. The parameter hides the PDFBates field of the same name, so
    ''' this routine reads its argument and does not reassign the field.
    ''' </summary>
    Private Sub LoadSettingsFromParameters(PDFBates As cBate)
        '10:
        On Error GoTo L0
        '20:
        gpCounter.Visible = True
        ' The counter is read from the registry key "BATES_" followed by the profile name, with an
        ' empty default that fNZ converts as an Integer.
        tbCounter.Text = fNZ(ReadSettingFromRegistry("", "BATES_" & PDFBates.BatesTemplateName, ""), VariantType.Integer)
        '30:
        tbDigits.Text = PDFBates.batesDigits
        '40:
        tbStart.Text = PDFBates.batesStartAt
        '50:
        tbPrefix.Text = PDFBates.batesPrefix
        '60:
        tbSuffix.Text = PDFBates.batesSuffix
        '70:
        cboFonts.Text = (PDFBates.FontName)
        '80:
        cboSize.Text = (PDFBates.batesFontSize)
        '90:
        intFontColor = PDFBates.intFontColor
        '100:
        Select Case PDFBates.batesPlacement
            ' A placement value outside these six cases leaves the placement buttons as they were.
            Case enBatesPlacement.TopLeft
                '110:
                optTopLeft.Checked = True
                '120:
            Case enBatesPlacement.TopCenter
                '130:
                optTopMiddle.Checked = True
                '140:
            Case enBatesPlacement.TopRight
                '150:
                optTopRight.Checked = True
                '160:
            Case enBatesPlacement.BottomLeft
                '170:
                optBottomLeft.Checked = True
                '180:
            Case enBatesPlacement.BottomCenter
                '190:
                optBottomMiddle.Checked = True
                '200:
            Case enBatesPlacement.BottomRight
                '210:
                optBottomRight.Checked = True
                '220:
        End Select
        '230:
        SetChosenColor()
        '240:
        Exit Sub
' A failure part-way leaves the controls holding a mix of old and new values.
L0:
        '250:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.LoadSettingsFromParameters")
    End Sub

    ''' <summary>
    ''' Fills the font and size lists, then picks PDFBates by mode. In picker mode it uses the last
    ''' profile chosen in objUISettings if it exists. Otherwise, when a default template name is
    ''' set, it uses PDFParameters.PDFBates; otherwise it uses objUISettings.PDFBates or
    ''' PDFParameters.PDFBates depending on blnInitializedPDFBates. In editor mode it uses the
    ''' stored profile named by TemplateNameToEdit. It then copies PDFBates into the controls, and
    ''' finally replaces them with defaults when no profile name is in play. The two panels are
    ''' stacked at the same position and only one is made visible.
    ''' </summary>
    Private Sub frmBates_Load(sender As Object, e As EventArgs) Handles Me.Load
        '10:
        On Error GoTo L0
        '20:
        Dim i As Integer = 0
        '30:
        With cboFonts.Items
            '40:
            .Add("Courier")
            '50:
            .Add("Helvetica")
            '60:
            .Add("Times Roman")
            '70:
        End With
        '80:
        With cboSize.Items
            '90:
            For i = 8 To 18
                '100:
                .Add(i)
                '110:
            Next
            '120:
        End With
        '130:
        PanelCurrentTemplate.Left = PanelLoadTemplate.Left
        '140:
        PanelCurrentTemplate.Top = PanelLoadTemplate.Top
        '150:
        If blnSettingsMode = False Then
            '160:
            PanelLoadTemplate.Visible = True
            '170:
            PanelCurrentTemplate.Visible = False
            '180:
            objGlobalSettings.Bates.ToComboBox(cboTemplates, True)
            '190:
            objUISettings.ReadUITemplates()
            '200:
            If Trim(objUISettings.SelectedTemplate_Bates) <> "" Then
                '210:
                '220:
                cboTemplates.Text = Trim(objUISettings.SelectedTemplate_Bates)
                '230:
                '240:
                If objGlobalSettings.Bates.dicList.ContainsKey(cboTemplates.Text) Then PDFBates = objGlobalSettings.Bates.dicList(cboTemplates.Text)
                '250:
            End If
            '260:
            If Trim(cboTemplates.Text) = "" Then
                '270:
                If Trim(objGlobalSettings.DefaultTemplateBates) <> "" Then
                    '280:
                    PDFBates = PDFParameters.PDFBates
                    '290:
                    On Error Resume Next
                    '300:
                    cboTemplates.Text = objGlobalSettings.DefaultTemplateBates
                    '310:
                    Err.Clear()
                    '320:
                    On Error GoTo L0
                    '330:
                Else
                    '340:
                    If Not blnInitializedPDFBates Then
                        '350:
                        PDFBates = objUISettings.PDFBates
                        '360:
                    Else
                        '370:
                        PDFBates = PDFParameters.PDFBates
                        '380:
                    End If
                    '390:
                End If
                '400:
            End If
            '410:
        Else
            '420:
            PanelLoadTemplate.Visible = False
            '430:
            PanelCurrentTemplate.Visible = True
            '440:
            tbTemplateName.Text = TemplateNameToEdit
            '450:
            If TemplateNameToEdit <> "" Then
                '460:
                tbTemplateName.ReadOnly = True
                '470:
                tbTemplateName.BackColor = SystemColors.Info
                '480:
                lblBates.Text = "Edit Bates"
                '490:
            Else
                '500:
                lblBates.Text = "New Bates"
                '510:
            End If
            '710:
            If objGlobalSettings.Bates.dicList.ContainsKey(TemplateNameToEdit) Then
                '720:
                PDFBates = objGlobalSettings.Bates.dicList(TemplateNameToEdit)
                '730:
            End If
            '570:
        End If
        '580:
        gpCounter.Visible = True
        '590:
        tbCounter.Text = fNZ(ReadSettingFromRegistry("", "BATES_" & PDFBates.BatesTemplateName, ""), VariantType.Integer)
        '600:
        tbDigits.Text = PDFBates.batesDigits
        '610:
        tbStart.Text = PDFBates.batesStartAt
        '620:
        tbPrefix.Text = PDFBates.batesPrefix
        '630:
        tbSuffix.Text = PDFBates.batesSuffix
        '640:
        cboFonts.Text = (PDFBates.FontName)
        '650:
        cboSize.Text = (PDFBates.batesFontSize)
        '660:
        intFontColor = PDFBates.intFontColor
        '670:
        Select Case PDFBates.batesPlacement
            ' This block repeats the steps of LoadSettingsFromParameters on the field PDFBates,
            ' including setting intFontColor before SetChosenColor.
            Case enBatesPlacement.TopLeft
                '680:
                optTopLeft.Checked = True
                '690:
            Case enBatesPlacement.TopCenter
                '700:
                optTopMiddle.Checked = True
                '7101:
            Case enBatesPlacement.TopRight
                '7201:
                optTopRight.Checked = True
                '7301:
            Case enBatesPlacement.BottomLeft
                '740:
                optBottomLeft.Checked = True
                '750:
            Case enBatesPlacement.BottomCenter
                '760:
                optBottomMiddle.Checked = True
                '770:
            Case enBatesPlacement.BottomRight
                '780:
                optBottomRight.Checked = True
                '790:
        End Select
        '800:
        SetChosenColor()
        '810:
        If blnSettingsMode Then
            '820:
            If TemplateNameToEdit = "" Then
                '830:
                LoadDefaultparametersToControls()
                '840:
            End If
            '850:
            tbTemplateName.Focus()
        Else
            ' In picker mode an empty combo means no profile was found, so the values just copied
            ' from PDFBates are overwritten by the defaults and the counter group is hidden.
            If Trim(cboTemplates.Text) = "" Then
                ' A confirmed reset, or a save, still relies on tbStart, which this call sets to
                ' "1".
                LoadDefaultparametersToControls()
            End If
            '860:
        End If
        '870:
        Exit Sub
' Load errors are reported, and the form still opens with whatever the controls already hold.
L0:
        '880:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates_Load")
    End Sub

    ''' <summary>
    ''' Writes fixed defaults: Helvetica at size 10, top-middle placement, 4 digits and start 1,
    ''' plus a placeholder prefix and suffix. It hides and clears the counter. The colour buttons
    ''' and intFontColor are left unchanged.
    ''' </summary>
    Private Sub LoadDefaultparametersToControls()
        '10:
        On Error GoTo L0
        '20:
        cboFonts.Text = "Helvetica"
        '30:
        tbPrefix.Text = "COMPANY_"
        '40:
        tbSuffix.Text = "_FILE"
        '50:
        cboSize.Text = "10"
        '60:
        optTopMiddle.Checked = True
        '70:
        tbDigits.Text = "4"
        '80:
        tbStart.Text = "1"
        '90:
        gpCounter.Visible = False
        '100:
        tbCounter.Text = ""
        '110:
        Exit Sub
' The error name passed here differs from the routine's own name, so it is the text to search for
' in reports.
L0:
        '120:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates_LoadDefaultparametersToControls")
    End Sub

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, and the caller sees Cancel, so nothing
    ''' edited after the last explicit save is applied.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        ' Profiles already written through Save, New or Remove stay persisted even on Cancel.
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Typed characters are filtered by AllowOnlyNumericInTextBox, which receives the key
    ''' character. Pasted text is not covered, which is why cmdSave_Click still handles conversion
    ''' errors.
    ''' </summary>
    Private Sub cboSize_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboSize.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    Private Sub cboOpacity_KeyPress(sender As Object, e As KeyPressEventArgs)
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Each colour handler copies its button's BackColor onto tlpColor when that button becomes
    ''' checked, so the swatch follows both user clicks and SetChosenColor.
    ''' </summary>
    Private Sub optBLACK_CheckedChanged(sender As Object, e As EventArgs) Handles optBLACK.CheckedChanged
        If optBLACK.Checked Then tlpColor.BackColor = optBLACK.BackColor
    End Sub

    ''' <summary>
    ''' Same swatch update as optBLACK, for blue.
    ''' </summary>
    Private Sub optBLUE_CheckedChanged(sender As Object, e As EventArgs) Handles optBLUE.CheckedChanged
        If optBLUE.Checked Then tlpColor.BackColor = optBLUE.BackColor
    End Sub

    Private Sub optCYAN_CheckedChanged(sender As Object, e As EventArgs) Handles optCYAN.CheckedChanged
        If optCYAN.Checked Then tlpColor.BackColor = optCYAN.BackColor
    End Sub

    Private Sub optDARK_GRAY_CheckedChanged(sender As Object, e As EventArgs) Handles optDARK_GRAY.CheckedChanged
        If optDARK_GRAY.Checked Then tlpColor.BackColor = optDARK_GRAY.BackColor
    End Sub

    Private Sub optGRAY_CheckedChanged(sender As Object, e As EventArgs) Handles optGRAY.CheckedChanged
        If optGRAY.Checked Then tlpColor.BackColor = optGRAY.BackColor
    End Sub

    Private Sub optGREEN_CheckedChanged(sender As Object, e As EventArgs) Handles optGREEN.CheckedChanged
        If optGREEN.Checked Then tlpColor.BackColor = optGREEN.BackColor
    End Sub

    Private Sub optLIGHT_GRAY_CheckedChanged(sender As Object, e As EventArgs) Handles optLIGHT_GRAY.CheckedChanged
        If optLIGHT_GRAY.Checked Then tlpColor.BackColor = optLIGHT_GRAY.BackColor
    End Sub

    Private Sub optMAGENTA_CheckedChanged(sender As Object, e As EventArgs) Handles optMAGENTA.CheckedChanged
        If optMAGENTA.Checked Then tlpColor.BackColor = optMAGENTA.BackColor
    End Sub

    Private Sub optORANGE_CheckedChanged(sender As Object, e As EventArgs) Handles optORANGE.CheckedChanged
        If optORANGE.Checked Then tlpColor.BackColor = optORANGE.BackColor
    End Sub

    Private Sub optPINK_CheckedChanged(sender As Object, e As EventArgs) Handles optPINK.CheckedChanged
        If optPINK.Checked Then tlpColor.BackColor = optPINK.BackColor
    End Sub

    Private Sub optRED_CheckedChanged(sender As Object, e As EventArgs) Handles optRED.CheckedChanged
        If optRED.Checked Then tlpColor.BackColor = optRED.BackColor
    End Sub

    Private Sub optWHITE_CheckedChanged(sender As Object, e As EventArgs) Handles optWHITE.CheckedChanged
        If optWHITE.Checked Then tlpColor.BackColor = optWHITE.BackColor
    End Sub

    Private Sub optYELLOW_CheckedChanged(sender As Object, e As EventArgs) Handles optYELLOW.CheckedChanged
        If optYELLOW.Checked Then tlpColor.BackColor = optYELLOW.BackColor
    End Sub

    ''' <summary>
    ''' The start box feeds CInt in the save paths and the counter reset, so key entry is limited
    ''' the same way as the size box.
    ''' </summary>
    Private Sub tbStart_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbStart.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' The digits box feeds CInt in the save paths and uses the same key filter.
    ''' </summary>
    Private Sub tbDigits_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbDigits.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Asks for confirmation only while no reset is pending. Once confirmed, it shows Start At
    ''' minus one in the counter box; for example, Start At 100 shows 99. The registry is not
    ''' touched here; cmdSave_Click writes the value, and Cancel discards it.
    ''' </summary>
    Private Sub cbResetCounter_Click(sender As Object, e As EventArgs) Handles cbResetCounter.Click
        '10:
        On Error GoTo L0
        '20:
        If blnResetCounter = False Then
            '30:
            Dim MsgAnswer As MsgBoxResult = MsgBox("Are you sure you want to reset the current counter of this profile to the specified Start At value?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, TOOLBARNAME)
            '40:
            If MsgAnswer = MsgBoxResult.Yes Then
                '50:
                blnResetCounter = True
                '60:
                tbCounter.Text = fNZ(tbStart.Text, VariantType.Integer) - 1
                '70:
            End If
            '80:
        End If
        '90:
        Exit Sub
' A non-numeric start value that fNZ cannot turn into a number ends here, and blnResetCounter
' stays True.
L0:
        '100:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.cbResetCounter_Click")
    End Sub

    ''' <summary>
    ''' The counter box uses the same numeric key filter, although saving takes the reset value from
    ''' tbStart, not from this box.
    ''' </summary>
    Private Sub tbCounter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbCounter.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Creates a profile from the current control values under a name from an input box. An empty
    ''' result, which InputBox also returns on Cancel, does nothing. An existing name is refused
    ''' without changing anything.
    ''' </summary>
    Private Sub cbNew_Click(sender As Object, e As EventArgs) Handles cbNew.Click
        '10:
        On Error GoTo L0
        '20:
        Dim strTempName = ""
        '40:
        strTempName = InputBox("Enter a name for the Profile", "New Profile", "Profile1")
        '50:
        If strTempName <> "" Then
            '70:
            If objGlobalSettings.Bates.dicList.ContainsKey(strTempName) Then
                '80:
                MsgBox("A Profile with the same name already exists!" & vbCrLf & "Please try with another name")
                '90:
                Exit Sub
            End If
            '110:
            SaveTemplateBates(strTempName)
            ' The combo list is rebuilt before its text is set, so the new name is already an
            ' entry when it is selected.
            objGlobalSettings.Bates.ToComboBox(cboTemplates, True)
            '120:
            lblWarning.Text = "Profile Created!"
            '140:
            cboTemplates.Text = strTempName
            '150:
            '160:
        End If
        '170:
        Exit Sub
' If the save inside fails, the handler in SaveTemplateBates reports it and this routine still
' refreshes the list and reports success.
L0:
        '180:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.cbNew_Click")
    End Sub

    ''' <summary>
    ''' Only overwrites a profile that already exists under the combo's text. A typed name that is
    ''' not stored is silently ignored, because new names go through cbNew_Click.
    ''' </summary>
    Private Sub cbSaveTemplate_Click(sender As Object, e As EventArgs) Handles cbSaveTemplate.Click
        '10:
        On Error GoTo L0
        '20:
        Dim strTempName = ""
        '40:
        strTempName = cboTemplates.Text
        '60:
        If objGlobalSettings.Bates.dicList.ContainsKey(strTempName) Then
            '100:
            SaveTemplateBates(strTempName)
            '110:
            lblWarning.Text = "Profile Saved!"
            '120:
        End If
        '130:
        Exit Sub
' Errors are reported here only when they come from reading the combo. Save failures are reported
' inside SaveTemplateBates.
L0:
        '140:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.cbSaveTemplate_Click")
    End Sub

    ''' <summary>
    ''' Deletes the profile named in the combo, refreshes the list and clears the selection. It also
    ''' clears the global default template and the remembered UI selection if either pointed at the
    ''' removed name, and persists each change.
    ''' </summary>
    Private Sub cbRemove_Click(sender As Object, e As EventArgs) Handles cbRemove.Click
        '10:
        On Error GoTo L0
        '20:
        Dim strTempName = ""
        '40:
        strTempName = cboTemplates.Text
        '60:
        If objGlobalSettings.Bates.dicList.ContainsKey(strTempName) Then
            ' Removal and persistence happen only for a stored name. The clean-up steps below run
            ' regardless.
            objGlobalSettings.Bates.dicList.Remove(strTempName)
            ' The removal is saved at once, so cancelling the dialog afterwards does not bring the
            ' profile back.
            objGlobalSettings.SaveBatesTemplates()
            '100:
        End If
        '110:
        objGlobalSettings.Bates.ToComboBox(cboTemplates, True)
        '120:
        cboTemplates.Text = ""
        '130:
        If objGlobalSettings.DefaultTemplateBates = strTempName Then
            '140:
            objGlobalSettings.DefaultTemplateBates = ""
            '150:
            objGlobalSettings.WriteSettings()
            '160:
        End If
        '170:
        If objUISettings.SelectedTemplate_Bates = strTempName Then
            '180:
            objUISettings.SelectedTemplate_Bates = ""
            '190:
            objUISettings.SaveUITemplates()
            '200:
        End If
        '210:
        Exit Sub
' An error part-way can leave the profile removed while the default or remembered selection still
' names it.
L0:
        '220:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmBates.cbRemove_Click")
    End Sub

End Class
