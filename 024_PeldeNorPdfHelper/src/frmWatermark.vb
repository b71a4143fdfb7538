''' <summary>
''' Edits one watermark setting (text or image, font, size, colour, opacity, rotation) and stores it
''' as a named profile in objGlobalSettings.Watermarks.dicList, which SaveWatermarkTemplates
''' persists. blnSettingsMode and TemplateNameToEdit must be set before the form loads, because Load
''' reads them to choose between editing the profile named in tbTemplateName and picking a profile
''' from cboTemplates. On Save, both modes write the controls into dicList; the picking mode also
''' remembers the choice in objUISettings and rebuilds PDFWatermark from the controls before closing
''' with OK. The colour travels as the integer intFontColor, which SetChosenColor and GetColorIndex
''' map to and from the radio buttons in the same fixed order. Trapped errors go to
''' subGlobalErrorHandler with the routine name.
''' </summary>
Public Class frmWatermark

    ''' <summary>
    ''' Colour index 0 to 12, in the order black, blue, cyan, dark gray, gray, green, light gray,
    ''' magenta, orange, pink, red, white, yellow. Load fills it from PDFWatermark and GetColorIndex
    ''' refills it from the radios just before saving.
    ''' </summary>
    Public intFontColor As Integer = 0
    ''' <summary>
    ''' Read in Load, so it must be set before the form is shown; True shows the profile-name panel,
    ''' False shows the profile picker.
    ''' </summary>
    Public blnSettingsMode As Boolean = False
    ''' <summary>
    ''' In settings mode an empty value means a new profile: the name box stays editable and
    ''' defaults are loaded. After a save it holds the trimmed profile name that was written.
    ''' </summary>
    Public TemplateNameToEdit As String = ""
    ''' <summary>
    ''' Source for the controls at Load, taken from dicList, objUISettings or PDFParameters
    ''' depending on mode. In picking mode a Save replaces it with a new object built from the
    ''' controls.
    ''' </summary>
    Public PDFWatermark As New cWatermark
    ''' <summary>
    ''' Pushes intFontColor into the colour radios only while the text type is selected, so image
    ''' and none profiles leave the radios as they are. Any value outside 0 to 12, such as 13 or -1,
    ''' shows black.
    ''' </summary>
    Private Sub SetChosenColor()
        If optText.Checked Then
            If intFontColor = 0 Then
                optBLACK.Checked = True
            ElseIf intFontColor = 1 Then
                optBLUE.Checked = True
            ElseIf intFontColor = 2 Then
                optCYAN.Checked = True
            ElseIf intFontColor = 3 Then
                optDARK_GRAY.Checked = True
            ElseIf intFontColor = 4 Then
                optGRAY.Checked = True
            ElseIf intFontColor = 5 Then
                optGREEN.Checked = True
            ElseIf intFontColor = 6 Then
                optLIGHT_GRAY.Checked = True
            ElseIf intFontColor = 7 Then
                optMAGENTA.Checked = True
            ElseIf intFontColor = 8 Then
                optORANGE.Checked = True
            ElseIf intFontColor = 9 Then
                optPINK.Checked = True
            ElseIf intFontColor = 10 Then
                optRED.Checked = True
            ElseIf intFontColor = 11 Then
                optWHITE.Checked = True
            ElseIf intFontColor = 12 Then
                optYELLOW.Checked = True
            Else
                ' Catches out-of-range indexes, so the form always has a colour checked after
                ' loading a text watermark.
                optBLACK.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverse of SetChosenColor, so the two orders must stay aligned: checking optPINK gives 9,
    ''' and SetChosenColor(9) checks optPINK again. When the text type is not selected, intFontColor
    ''' keeps its loaded value, so an image profile saves back the colour it was loaded with.
    ''' </summary>
    Private Sub GetColorIndex()
        On Error GoTo L0
        '20:
        If optText.Checked Then
            '30:
            If optBLACK.Checked Then
                '40:
                '50:
                intFontColor = 0
                '60:
            ElseIf optBLUE.Checked Then
                '70:
                '80:
                intFontColor = 1
                '90:
            ElseIf optCYAN.Checked Then
                '100:
                '110:
                intFontColor = 2
                '120:
            ElseIf optDARK_GRAY.Checked Then
                '130:
                '140:
                intFontColor = 3
                '150:
            ElseIf optGRAY.Checked Then
                '160:
                '170:
                intFontColor = 4
                '180:
            ElseIf optGREEN.Checked Then
                '190:
                '200:
                intFontColor = 5
                '210:
            ElseIf optLIGHT_GRAY.Checked Then
                '220:
                '230:
                intFontColor = 6
                '240:
            ElseIf optMAGENTA.Checked Then
                '250:
                '260:
                intFontColor = 7
                '270:
            ElseIf optORANGE.Checked Then
                '280:
                '290:
                intFontColor = 8
                '300:
            ElseIf optPINK.Checked Then
                '310:
                '320:
                intFontColor = 9
                '330:
            ElseIf optRED.Checked Then
                '340:
                '350:
                intFontColor = 10
                '360:
            ElseIf optWHITE.Checked Then
                '370:
                '380:
                intFontColor = 11
                '390:
            ElseIf optYELLOW.Checked Then
                '400:
                '410:
                intFontColor = 12
                '420:
            Else
                '430:
                intFontColor = 0
                '440:
                '450:
            End If
            '460:
        End If
        '480:
        Exit Sub
' Reports the error and returns, leaving intFontColor as it was before the failure.
L0:
        '490:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.GetColorIndex")
    End Sub

    ''' <summary>
    ''' Runs the checks in sequence; each failure writes lblWarning and exits, so the dialog stays
    ''' open with no DialogResult set. Only after every check passes is the colour read and the
    ''' profile written.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        '10:
        On Error GoTo L1
        ' Compares text, not numbers: "0" and "" are rejected but "00" passes. This check applies
        ' even when an image watermark is chosen.
        If cboSize.Text = "0" Or cboSize.Text = "" Then
            '501:
            lblWarning.Text = "Font Size should be greater than zero!"
            '601:
            Exit Sub
        End If
        '70:
        If optText.Checked And Trim(tbTexts.Text) = "" Then
            '80:
            lblWarning.Text = "Watermark Text cannot be empty!"
            '90:
            Exit Sub
        End If
        '110:
        If optImage.Checked And Trim(tbImagePath.Text) = "" Then
            '120:
            lblWarning.Text = "Watermark image file cannot be empty!"
            '130:
            Exit Sub
        End If
        ' The opacity check follows the chosen type, so a None watermark skips both opacity
        ' checks.
        If optText.Checked Then
            If cboOpacity.Text = "0" Or cboOpacity.Text = "" Then
                '5011:
                lblWarning.Text = "Text Opacity should be greater than zero!"
                '6011:
                Exit Sub
            End If
        ElseIf optImage.Checked Then
            ' Image opacity has its own combo, so a valid text opacity does not satisfy this
            ' check.
            If cboOpacityImage.Text = "0" Or cboOpacityImage.Text = "" Then
                '50111:
                lblWarning.Text = "Image Opacity should be greater than zero!"
                '60111:
                Exit Sub
            End If
        End If
        '20:
        GetColorIndex()
        '30:
        If blnSettingsMode Then
            '40:
            If Trim(tbTemplateName.Text) = "" Then
                '50:
                lblWarning.Text = "Enter a profile name to continue!"
                '60:
                Exit Sub
            End If
            '801:
            '901:
            TemplateNameToEdit = Trim(tbTemplateName.Text)
            '160:
            SaveTemplateWatermark(TemplateNameToEdit)
            '170:
        Else
            '180:
            If Trim(cboTemplates.Text) <> "" Then
                '190:
                objUISettings.SelectedTemplate_Watermark = Trim(cboTemplates.Text)
                '200:
                objUISettings.SaveUITemplates()
                '220:
                TemplateNameToEdit = Trim(cboTemplates.Text)
                '290:
                SaveTemplateWatermark(TemplateNameToEdit)
                '300:
            Else
                '310:
                lblWarning.Text = "Choose an existing profile or type in a new name to continue"
                '320:
                Exit Sub
            End If
            '340:
            PDFWatermark = New cWatermark()
            '350:
            With PDFWatermark
                ' The caller's copy is rebuilt from the controls rather than taken from dicList,
                ' so it matches what was just saved. Splitting tbTexts on vbNewLine turns "TOP"
                ' newline "BOTTOM" into the two-element array {"TOP","BOTTOM"}.
                .TemplateName = TemplateNameToEdit
                '360:
                .intFontColor = intFontColor
                '370:
                .FontName = cboFonts.Text
                '380:
                .blnBold = chkBold.Checked
                '390:
                .blnItalics = chkItalics.Checked
                '400:
                If optText.Checked Then
                    '410:
                    .WatermarkType = enWatermarkType.Text
                    '420:
                    .watermarkFontOpacity = cboOpacity.Text
                    '430:
                ElseIf optImage.Checked Then
                    '440:
                    .WatermarkType = enWatermarkType.Image
                    '450:
                    .watermarkFontOpacity = cboOpacityImage.Text
                    '460:
                Else
                    '470:
                    .WatermarkType = enWatermarkType.None
                    '480:
                End If
                '490:
                .watermarkRotation = cboAngle.Text
                '500:
                .watermarkText = Split(tbTexts.Text, vbNewLine)
                '510:
                .watermarkFontSize = cboSize.Text
                '520:
                .WatermarkImagePath = tbImagePath.Text
                '530:
            End With
            '540:
        End If
        '550:
        Me.DialogResult = Windows.Forms.DialogResult.OK
        '560:
        Exit Sub
' Nothing here sets DialogResult, so after a reported error the form stays open.
L1:
        '570:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.cmdSave_Click")
    End Sub


    ''' <summary>
    ''' Builds a fresh cWatermark from the current controls, inserts or replaces it under
    ''' strTemplate, then persists all templates. A blank opacity for the chosen type is replaced
    ''' with "20", and that value is also written back into the combo so the form shows what was
    ''' stored.
    ''' </summary>
    Public Sub SaveTemplateWatermark(strTemplate As String)
        '10:
        On Error GoTo L0
        '50:
        Dim objWatermark As New cWatermark
        '60:
        With objWatermark
            ' Reads the colour again so callers that skip cmdSave_Click, such as cbNew_Click and
            ' cbSaveTemplate_Click, still store the checked colour.
            .TemplateName = strTemplate
            '70:
            GetColorIndex()
            '80:
            .intFontColor = intFontColor
            '90:
            .FontName = cboFonts.Text
            '100:
            .blnBold = chkBold.Checked
            '110:
            .blnItalics = chkItalics.Checked
            '120:
            If optText.Checked Then
                '130:
                .WatermarkType = enWatermarkType.Text
                '140:
                If Trim(cboOpacity.Text) = "" Then
                    '150:
                    cboOpacity.Text = "20"
                    '160:
                End If
                '170:
                .watermarkFontOpacity = cboOpacity.Text
                '180:
            ElseIf optImage.Checked Then
                '190:
                .WatermarkType = enWatermarkType.Image
                '200:
                If Trim(cboOpacityImage.Text) = "" Then
                    '210:
                    cboOpacityImage.Text = "20"
                    '220:
                End If
                '230:
                .watermarkFontOpacity = cboOpacityImage.Text
                '240:
            Else
                '250:
                .WatermarkType = enWatermarkType.None
                '260:
            End If
            '270:
            .watermarkText = Split(tbTexts.Text, vbNewLine)
            '280:
            .watermarkFontSize = cboSize.Text
            '290:
            '300:
            .watermarkRotation = cboAngle.Text
            '310:
            .WatermarkImagePath = tbImagePath.Text
            '320:
        End With
        ' Replacing an existing key instead of calling Add keeps one entry per profile name, so
        ' saving over a loaded profile overwrites it.
        If objGlobalSettings.Watermarks.dicList.ContainsKey(objWatermark.TemplateName) Then
            objGlobalSettings.Watermarks.dicList(objWatermark.TemplateName) = objWatermark
        Else
            objGlobalSettings.Watermarks.dicList.Add(objWatermark.TemplateName, objWatermark)
        End If
        ' Runs after the in-memory change. If it fails, dicList already holds the new entry while
        ' the stored templates do not.
        objGlobalSettings.SaveWatermarkTemplates()
        '670:
        Exit Sub
' The error is handled here rather than raised to the caller, so cmdSave_Click goes on to close
' with OK even when this save failed.
L0:
        '680:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.SaveTemplate")
    End Sub

    ''' <summary>
    ''' Fills the lists first: fonts (three names), sizes 8 to 100, angles 0 to 180 then -1 to -180,
    ''' and opacities 1 to 99 for both types. It then picks the source of PDFWatermark by mode,
    ''' copies it into the controls, and sets the type, colour and rotation radios. Defaults are
    ''' applied last when no profile is in play.
    ''' </summary>
    Private Sub frmWatermark_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '10:
        On Error GoTo L0
        '20:
        With cboFonts.Items
            '30:
            .Add("Courier")
            '40:
            .Add("Helvetica")
            '50:
            .Add("Times Roman")
            '60:
        End With
        '70:
        With cboSize.Items
            '80:
            For i As Integer = 8 To 100
                '90:
                .Add(i)
                '100:
            Next
            '110:
        End With
        '120:
        With cboAngle.Items
            '130:
            For i As Integer = 0 To 180
                '140:
                .Add(i)
                '150:
            Next
            '160:
            For i As Integer = 1 To 180
                '170:
                .Add("-" & i)
                '180:
            Next
            '190:
        End With
        '200:
        With cboOpacity.Items
            '210:
            For i As Integer = 1 To 99
                '220:
                .Add(i)
                '230:
            Next
            '240:
        End With
        '250:
        With cboOpacityImage.Items
            '260:
            For i As Integer = 1 To 99
                '270:
                .Add(i)
                '280:
            Next
            '290:
        End With
        '300:
        PanelCurrentTemplate.Left = PanelLoadTemplate.Left
        '310:
        PanelCurrentTemplate.Top = PanelLoadTemplate.Top
        '320:
        If Not blnSettingsMode Then
            '330:
            PanelLoadTemplate.Visible = True
            '340:
            PanelCurrentTemplate.Visible = False
            ' The picker is filled before any name is assigned to cboTemplates.Text below.
            objGlobalSettings.Watermarks.ToComboBox(cboTemplates, True)
            '350:
            '360:
            objUISettings.ReadUITemplates()
            '370:
            If Trim(objUISettings.SelectedTemplate_Watermark) <> "" Then
                '380:
                On Error Resume Next
                '390:
                cboTemplates.Text = Trim(objUISettings.SelectedTemplate_Watermark)
                '400:
                Err.Clear()
                ' Restores normal trapping after the Resume Next block that wraps the assignment
                ' to cboTemplates.Text.
                On Error GoTo L0
                ' If the remembered name is no longer in dicList, PDFWatermark keeps its earlier
                ' value, and the fallback below runs only if cboTemplates.Text ended up blank.
                If objGlobalSettings.Watermarks.dicList.ContainsKey(cboTemplates.Text) Then
                    ' Takes the stored profile so its settings fill the controls below.
                    PDFWatermark = objGlobalSettings.Watermarks.dicList(cboTemplates.Text)
                End If
                '420:
            End If
            '430:
            If Trim(cboTemplates.Text) = "" Then
                '440:
                If Trim(objGlobalSettings.DefaultTemplateWatermark) <> "" Then
                    '450:
                    On Error Resume Next
                    '460:
                    cboTemplates.Text = Trim(objGlobalSettings.DefaultTemplateWatermark)
                    '470:
                    Err.Clear()
                    '480:
                    On Error GoTo L0
                    '490:
                    PDFWatermark = PDFParameters.PDFWatermark
                    '500:
                Else
                    '510:
                    If Not blnInitializedPDFWatermark Then
                        '520:
                        PDFWatermark = objUISettings.PDFWatermark
                        '530:
                    Else
                        '540:
                        PDFWatermark = PDFParameters.PDFWatermark
                        '550:
                    End If
                    '560:
                End If
                '570:
            End If
            '580:
        Else
            '590:
            PanelLoadTemplate.Visible = False
            '600:
            PanelCurrentTemplate.Visible = True
            '610:
            tbTemplateName.Text = TemplateNameToEdit
            '620:
            If TemplateNameToEdit <> "" Then
                '630:
                tbTemplateName.ReadOnly = True
                '640:
                tbTemplateName.BackColor = SystemColors.Info
                '650:
                lblSecurity.Text = "Edit Watermark"
                '660:
            Else
                '670:
                lblSecurity.Text = "New Watermark"
                '680:
            End If
            '690:
            '700:
            '710:
            If objGlobalSettings.Watermarks.dicList.ContainsKey(TemplateNameToEdit) Then
                '720:
                PDFWatermark = objGlobalSettings.Watermarks.dicList(TemplateNameToEdit)
                '730:
            End If
            '740:
        End If
        '750:
        cboFonts.Text = PDFWatermark.FontName
        '760:
        chkBold.Checked = PDFWatermark.blnBold
        '770:
        chkItalics.Checked = PDFWatermark.blnItalics
        '780:
        If Not PDFWatermark.watermarkText Is Nothing Then
            '790:
            tbTexts.Text = Join(PDFWatermark.watermarkText, vbNewLine)
            '800:
        End If
        '810:
        cboSize.Text = PDFWatermark.watermarkFontSize
        '820:
        cboOpacity.Text = PDFWatermark.watermarkFontOpacity
        '830:
        cboAngle.Text = PDFWatermark.watermarkRotation

        '840:
        tbImagePath.Text = PDFWatermark.WatermarkImagePath
        '850:
        If tbImagePath.Text <> "" Then
            '860:
            logo.ImageLocation = tbImagePath.Text
            '870:
        End If
        '880:
        intFontColor = PDFWatermark.intFontColor
        '890:
        If PDFWatermark.WatermarkType = enWatermarkType.Text Then
            '900:
            optText.Checked = True
            '910:
            panelText.Enabled = True
            '920:
            panelImage.Enabled = False
            '930:
        ElseIf PDFWatermark.WatermarkType = enWatermarkType.Image Then
            '940:
            optImage.Checked = True
            '950:
            panelText.Enabled = False
            '960:
            panelImage.Enabled = True
            '970:
            cboOpacityImage.Text = PDFWatermark.watermarkFontOpacity
            '980:
        Else
            '990:
            optNone.Checked = True
            '1000:
            panelText.Enabled = False
            '1010:
            panelImage.Enabled = False
            '1020:
        End If

        '1030:
        SetChosenColor()
        '1040:
        If cboAngle.Text = "45" Then
            '1050:
            opt45.Checked = True
            '1060:
        ElseIf cboAngle.Text = "-45" Then
            '1070:
            opt45Minus.Checked = True
            '1080:
        ElseIf (cboAngle.Text = "" Or cboAngle.Text = "0") Then
            '1090:
            optNoRotation.Checked = True
            '1100:
        Else
            '1110:
            optCustom.Checked = True
            '1120:
        End If
        ' Restores the stored angle, because the preset radio handlers overwrite cboAngle.Text. A
        ' stored "" checks optNoRotation, whose handler writes "0", and this line puts "" back. A
        ' stored "30" checks optCustom, whose handler leaves the text alone.
        cboAngle.Text = PDFWatermark.watermarkRotation
        '1130:
        If blnSettingsMode Then
            '1140:
            If TemplateNameToEdit = "" Then
                '1150:
                LoadDefaultparametersToControls()
                '1160:
            End If
            '1170:
            tbTemplateName.Focus()
        Else
            ' With no profile selected in picking mode, the fixed defaults replace whatever was
            ' copied into the controls above.
            If Trim(cboTemplates.Text) = "" Then
                LoadDefaultparametersToControls()
            End If
            '1180:
        End If
        '1190:
        Exit Sub
' Reports the error and leaves the controls filled as far as the load got.
L0:
        '1200:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark_Load")
    End Sub

    ''' <summary>
    ''' Fixed starting values: Helvetica bold, "COMPANY NAME", size 80, opacity 20 for both types,
    ''' text type, and -45 rotation. It does not touch intFontColor or the colour radios. The
    ''' rotation radio handlers write their own angle whenever their checked state changes in either
    ''' direction, so the final cboAngle.Text depends on which of these assignments actually change
    ''' a radio.
    ''' </summary>
    Private Sub LoadDefaultparametersToControls()
        '10:
        On Error GoTo L0
        '20:
        cboFonts.Text = "Helvetica"
        '30:
        chkBold.Checked = True
        '40:
        chkItalics.Checked = False
        '50:
        tbTexts.Text = "COMPANY NAME"
        '60:
        cboSize.Text = "80"
        '80:
        cboOpacity.Text = "20"
        '90:
        cboOpacityImage.Text = "20"
        '70:
        cboAngle.Text = "-45"
        '100:
        tbImagePath.Text = ""
        '110:
        logo.ImageLocation = ""
        '120:
        optText.Checked = True
        '130:
        opt45.Checked = False
        '140:
        opt45Minus.Checked = True
        '150:
        optNoRotation.Checked = False
        '160:
        optCustom.Checked = False
        '170:
        Exit Sub
' Reports the error; controls set before the failure keep their new values.
L0:
        '180:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark_LoadDefaultparametersToControls")
    End Sub

    ''' <summary>
    ''' First blanks the controls to a baseline, so fields missing from the profile do not carry
    ''' over from the previous one. For example, a profile whose watermarkText is Nothing shows an
    ''' empty text box. The parameter hides the form's PDFWatermark field inside this routine.
    ''' </summary>
    Private Sub LoadSettingsFromParameters(PDFWatermark As cWatermark)
        '10:
        On Error GoTo L0
        '20:
        cboFonts.Text = ""
        '30:
        chkBold.Checked = False
        '40:
        chkItalics.Checked = False
        '50:
        tbTexts.Text = ""
        '60:
        cboSize.Text = "20"
        '70:
        cboOpacity.Text = "100"
        '80:
        cboOpacityImage.Text = "100"
        '90:
        tbImagePath.Text = ""
        '100:
        cboAngle.Text = "-45"
        '110:
        opt45.Checked = False
        '120:
        opt45Minus.Checked = False
        '130:
        optNoRotation.Checked = True
        '140:
        optCustom.Checked = False
        '150:
        cboFonts.Text = PDFWatermark.FontName
        '160:
        chkBold.Checked = PDFWatermark.blnBold
        '170:
        chkItalics.Checked = PDFWatermark.blnItalics
        '180:
        If Not PDFWatermark.watermarkText Is Nothing Then
            '190:
            tbTexts.Text = Join(PDFWatermark.watermarkText, vbNewLine)
            '200:
        End If
        '210:
        cboSize.Text = PDFWatermark.watermarkFontSize
        '220:
        cboOpacity.Text = PDFWatermark.watermarkFontOpacity
        ' The angle is set before the rotation radios are chosen and set again at the end, for the
        ' same reason as in Load.
        cboAngle.Text = PDFWatermark.watermarkRotation
        '230:
        tbImagePath.Text = PDFWatermark.WatermarkImagePath
        '240:
        If tbImagePath.Text <> "" Then
            '250:
            logo.ImageLocation = tbImagePath.Text
        Else
            ' Clears the preview so a profile without an image does not keep showing the previous
            ' profile's picture.
            logo.ImageLocation = ""
            '260:
        End If
        '270:
        intFontColor = PDFWatermark.intFontColor
        '280:
        If PDFWatermark.WatermarkType = enWatermarkType.Text Then
            '290:
            optText.Checked = True
            '300:
            panelText.Enabled = True
            '310:
            panelImage.Enabled = False
            '320:
        ElseIf PDFWatermark.WatermarkType = enWatermarkType.Image Then
            '330:
            optImage.Checked = True
            '340:
            panelText.Enabled = False
            '350:
            panelImage.Enabled = True
            '360:
            cboOpacityImage.Text = PDFWatermark.watermarkFontOpacity
            '370:
        Else
            '380:
            optNone.Checked = True
            '390:
            panelText.Enabled = False
            '400:
            panelImage.Enabled = False
            '410:
        End If
        '420:
        SetChosenColor()
        '430:
        If cboAngle.Text = "45" Then
            '440:
            opt45.Checked = True
            '450:
        ElseIf cboAngle.Text = "-45" Then
            '460:
            opt45Minus.Checked = True
            '470:
        ElseIf (cboAngle.Text = "" Or cboAngle.Text = "0") Then
            '480:
            optNoRotation.Checked = True
            '490:
        Else
            '500:
            optCustom.Checked = True
            '510:
        End If
        '520:
        cboAngle.Text = PDFWatermark.watermarkRotation
        '530:
        Exit Sub
' Reports the error and leaves the controls partly filled.
L0:
        '540:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.LoadSettingsFromParameters")
    End Sub


    ''' <summary>
    ''' Together with cboOpacity_SelectedIndexChanged, keeps the slider and the text opacity combo
    ''' in step.
    ''' </summary>
    Private Sub tbOpacity_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbOpacity.ValueChanged
        cboOpacity.Text = tbOpacity.Value
    End Sub

    ''' <summary>
    ''' Only the image panel follows this radio; optNone_CheckedChanged disables both panels.
    ''' </summary>
    Private Sub optImage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optImage.CheckedChanged
        panelImage.Enabled = optImage.Checked
    End Sub

    ''' <summary>
    ''' Only the text panel follows this radio, so the colour, font and size controls are editable
    ''' only for text watermarks.
    ''' </summary>
    Private Sub optText_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optText.CheckedChanged
        panelText.Enabled = optText.Checked
    End Sub

    ''' <summary>
    ''' FilterIndex is 1-based, so 3 preselects the third pair, PNG (1 GIF, 2 JPEG, 3 PNG, 4 all
    ''' images).
    ''' </summary>
    Private Sub cbChooseImageFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbChooseImageFile.Click
        '10:
        On Error GoTo L0
        '20:
        OFD.Filter = "GIF Image (*.gif)|*.gif|JPEG Image (*.jpg)|*.jpg|PNG Image (*.png)|*.png|All Image Files|*.gif;*.jpg;*.png"
        '30:
        OFD.FilterIndex = 3
        '40:
        If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            '50:
            If My.Computer.FileSystem.FileExists(OFD.FileName) Then
                ' A cancelled dialog or a missing file leaves the previous path and preview
                ' unchanged.
                tbImagePath.Text = OFD.FileName
                ' The preview loads from the same path that is saved in the profile.
                logo.ImageLocation = tbImagePath.Text
            End If
            '60:
        End If
        '70:
        Exit Sub
' Reports the error; the path and preview stay as they were.
L0:
        '80:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.cbChooseImageFile_Click")
    End Sub
    ''' <summary>
    ''' Leaves PDFWatermark unchanged. Profiles already created, saved or removed through the
    ''' profile buttons stay persisted.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cboSize_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles cboSize.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    Private Sub cboOpacity_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles cboOpacity.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Each colour handler paints the tlpColor swatch with its radio's own BackColor, and only when
    ''' checked, so the radio being unchecked does not overwrite the swatch.
    ''' </summary>
    Private Sub optBLACK_CheckedChanged(sender As Object, e As EventArgs) Handles optBLACK.CheckedChanged
        If optBLACK.Checked Then
            tlpColor.BackColor = optBLACK.BackColor
        End If
    End Sub

    Private Sub optBLUE_CheckedChanged(sender As Object, e As EventArgs) Handles optBLUE.CheckedChanged
        If optBLUE.Checked Then
            tlpColor.BackColor = optBLUE.BackColor
        End If
    End Sub
    Private Sub optCYAN_CheckedChanged(sender As Object, e As EventArgs) Handles optCYAN.CheckedChanged
        If optCYAN.Checked Then
            tlpColor.BackColor = optCYAN.BackColor
        End If
    End Sub
    Private Sub optDARK_GRAY_CheckedChanged(sender As Object, e As EventArgs) Handles optDARK_GRAY.CheckedChanged
        If optDARK_GRAY.Checked Then
            tlpColor.BackColor = optDARK_GRAY.BackColor
        End If
    End Sub
    Private Sub optGRAY_CheckedChanged(sender As Object, e As EventArgs) Handles optGRAY.CheckedChanged
        If optGRAY.Checked Then
            tlpColor.BackColor = optGRAY.BackColor
        End If
    End Sub
    Private Sub optGREEN_CheckedChanged(sender As Object, e As EventArgs) Handles optGREEN.CheckedChanged
        If optGREEN.Checked Then
            tlpColor.BackColor = optGREEN.BackColor
        End If
    End Sub
    Private Sub optLIGHT_GRAY_CheckedChanged(sender As Object, e As EventArgs) Handles optLIGHT_GRAY.CheckedChanged
        If optLIGHT_GRAY.Checked Then
            tlpColor.BackColor = optLIGHT_GRAY.BackColor
        End If
    End Sub
    Private Sub optMAGENTA_CheckedChanged(sender As Object, e As EventArgs) Handles optMAGENTA.CheckedChanged
        If optMAGENTA.Checked Then
            tlpColor.BackColor = optMAGENTA.BackColor
        End If
    End Sub
    Private Sub optORANGE_CheckedChanged(sender As Object, e As EventArgs) Handles optORANGE.CheckedChanged
        If optORANGE.Checked Then
            tlpColor.BackColor = optORANGE.BackColor
        End If
    End Sub
    Private Sub optPINK_CheckedChanged(sender As Object, e As EventArgs) Handles optPINK.CheckedChanged
        If optPINK.Checked Then
            tlpColor.BackColor = optPINK.BackColor
        End If
    End Sub
    Private Sub optRED_CheckedChanged(sender As Object, e As EventArgs) Handles optRED.CheckedChanged
        If optRED.Checked Then
            tlpColor.BackColor = optRED.BackColor
        End If
    End Sub
    Private Sub optWHITE_CheckedChanged(sender As Object, e As EventArgs) Handles optWHITE.CheckedChanged
        If optWHITE.Checked Then
            tlpColor.BackColor = optWHITE.BackColor
        End If
    End Sub
    Private Sub optYELLOW_CheckedChanged(sender As Object, e As EventArgs) Handles optYELLOW.CheckedChanged
        If optYELLOW.Checked Then
            tlpColor.BackColor = optYELLOW.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Only a pick from the list moves the slider, and the error trap swallows text that cannot
    ''' become a slider value, then clears the error.
    ''' </summary>
    Private Sub cboOpacity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOpacity.SelectedIndexChanged
        On Error Resume Next
        tbOpacity.Value = cboOpacity.Text
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Turns off both panels so no type-specific setting can be edited for a None watermark.
    ''' </summary>
    Private Sub optNone_CheckedChanged(sender As Object, e As EventArgs) Handles optNone.CheckedChanged
        panelText.Enabled = False
        panelImage.Enabled = False
    End Sub

    ''' <summary>
    ''' Loads the chosen profile into the controls and the form's PDFWatermark. A blank name
    ''' restores the defaults and disables Save and Remove. A typed name that is not in dicList
    ''' leaves the controls untouched but still enables both buttons.
    ''' </summary>
    Private Sub cboTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTemplates.SelectedIndexChanged
        '10:
        On Error GoTo L0
        '20:
        Dim strTemplate As String = ""
        '30:
        '40:
        strTemplate = cboTemplates.Text
        '50:
        '60:
        If objGlobalSettings.Watermarks.dicList.ContainsKey(strTemplate) Then
            '70:
            PDFWatermark = objGlobalSettings.Watermarks.dicList(strTemplate)
            ' Goes through the full reset-then-fill routine, so fields left blank in the profile
            ' do not keep the previous profile's values.
            LoadSettingsFromParameters(PDFWatermark)
            '80:
            lblWarning.Text = "'" & strTemplate & "' loaded!"
            '90:
        End If
        '100:
        If Trim(strTemplate) <> "" Then
            '110:
            cbSaveTemplate.Enabled = True
            '120:
            cbRemove.Enabled = True
            '130:
        Else
            ' Blank selection, as after a profile is removed, returns the controls to the fixed
            ' defaults.
            LoadDefaultparametersToControls()
            '140:
            cbSaveTemplate.Enabled = False
            '150:
            cbRemove.Enabled = False
            '160:
        End If
        '170:
        Exit Sub
' Reports the error; the buttons keep their previous enabled state.
L0:
        '180:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.cboTemplates_SelectedIndexChanged")
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so nothing happens then. The duplicate check
    ''' uses the name exactly as typed, with no trimming.
    ''' </summary>
    Private Sub cbNew_Click(sender As Object, e As EventArgs) Handles cbNew.Click
        '10:
        On Error GoTo L0
        '20:
        Dim strName As String = ""
        '40:
        strName = InputBox("Enter a name for the Profile", "New Profile", "Profile1")
        '50:
        If strName <> "" Then
            '70:
            If objGlobalSettings.Watermarks.dicList.ContainsKey(strName) Then
                '80:
                MsgBox("A Profile with the same name already exists!" & vbNewLine & "Please try with another name")
                '90:
                Exit Sub
            End If
            '110:
            SaveTemplateWatermark(strName)
            ' The picker is refilled before the new name is assigned to it below.
            objGlobalSettings.Watermarks.ToComboBox(cboTemplates, True)
            '140:
            cboTemplates.Text = strName
            '120:
            lblWarning.Text = "Profile Created!"
            '150:
            '160:
        End If
        '170:
        Exit Sub
' Reports the error; the profile may already have been saved by then.
L0:
        '180:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.cbNew_Click")
    End Sub

    ''' <summary>
    ''' Saves over existing profiles only; a name typed into the picker that is not in dicList is
    ''' ignored without a message. Use New for that.
    ''' </summary>
    Private Sub cbSaveTemplate_Click(sender As Object, e As EventArgs) Handles cbSaveTemplate.Click
        '10:
        On Error GoTo L0
        '20:
        Dim strName As String = ""
        '40:
        strName = cboTemplates.Text
        '60:
        If objGlobalSettings.Watermarks.dicList.ContainsKey(strName) Then
            '80:
            SaveTemplateWatermark(strName)
            '90:
            lblWarning.Text = "Profile Saved!"
            '100:
        End If
        '110:
        Exit Sub
' Reports the error and leaves lblWarning unchanged.
L0:
        '120:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.cbSaveTemplate_Click")
    End Sub

    ''' <summary>
    ''' Removes the profile and also clears the global default and the remembered UI selection when
    ''' they name it, so neither is left pointing at a deleted profile.
    ''' </summary>
    Private Sub cbRemove_Click(sender As Object, e As EventArgs) Handles cbRemove.Click
        '10:
        On Error GoTo L0
        '20:
        Dim strName As String = ""
        '40:
        strName = cboTemplates.Text
        '60:
        If objGlobalSettings.Watermarks.dicList.ContainsKey(strName) Then
            ' Persisting right after removal keeps the stored templates in step with dicList.
            objGlobalSettings.Watermarks.dicList.Remove(strName)
            ' Written only when something was removed; the picker below is refilled in every case.
            objGlobalSettings.SaveWatermarkTemplates()
            '90:
        End If
        ' Clearing the text afterwards leads cboTemplates_SelectedIndexChanged, if it fires, down
        ' its blank-name path to the defaults.
        objGlobalSettings.Watermarks.ToComboBox(cboTemplates, True)
        '110:
        cboTemplates.Text = ""
        '120:
        If objGlobalSettings.DefaultTemplateWatermark = strName Then
            '130:
            objGlobalSettings.DefaultTemplateWatermark = ""
            '140:
            objGlobalSettings.WriteSettings()
            '150:
        End If
        '160:
        If objUISettings.SelectedTemplate_Watermark = strName Then
            '170:
            objUISettings.SelectedTemplate_Watermark = ""
            '180:
            objUISettings.SaveUITemplates()
            '190:
        End If
        '200:
        Exit Sub
' Reports the error; the removal may already be saved.
L0:
        '210:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmWatermark.cbRemove_Click")
    End Sub

    ''' <summary>
    ''' Mirror of tbOpacity_ValueChanged for the image opacity slider.
    ''' </summary>
    Private Sub tbOpacityImage_ValueChanged(sender As Object, e As EventArgs) Handles tbOpacityImage.ValueChanged
        cboOpacityImage.Text = tbOpacityImage.Value

    End Sub

    ''' <summary>
    ''' Mirror of cboOpacity_SelectedIndexChanged; unconvertible text is swallowed and the error
    ''' cleared.
    ''' </summary>
    Private Sub cboOpacityImage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOpacityImage.SelectedIndexChanged
        On Error Resume Next
        tbOpacityImage.Value = cboOpacityImage.Text
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Same key filter as the other numeric combos.
    ''' </summary>
    Private Sub cboOpacityImage_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboOpacityImage.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Each preset writes its angle on every checked-state change and hides the combo while
    ''' checked. Switching from opt45 to optCustom fires opt45's handler on unchecking, so the
    ''' custom box reappears already holding "45".
    ''' </summary>
    Private Sub opt45Minus_CheckedChanged(sender As Object, e As EventArgs) Handles opt45Minus.CheckedChanged
        cboAngle.Text = "-45"
        cboAngle.Visible = Not opt45Minus.Checked
    End Sub

    ''' <summary>
    ''' No rotation is stored as "0"; Load and LoadSettingsFromParameters also treat "" as no
    ''' rotation.
    ''' </summary>
    Private Sub optNoRotation_CheckedChanged(sender As Object, e As EventArgs) Handles optNoRotation.CheckedChanged
        cboAngle.Text = "0"
        cboAngle.Visible = Not optNoRotation.Checked
    End Sub

    ''' <summary>
    ''' Same pattern as opt45Minus_CheckedChanged, with "45".
    ''' </summary>
    Private Sub opt45_CheckedChanged(sender As Object, e As EventArgs) Handles opt45.CheckedChanged
        cboAngle.Text = "45"
        cboAngle.Visible = Not opt45.Checked
    End Sub

    ''' <summary>
    ''' Custom writes no angle, so the combo keeps whatever the last preset or load left in it.
    ''' </summary>
    Private Sub optCustom_CheckedChanged(sender As Object, e As EventArgs) Handles optCustom.CheckedChanged
        cboAngle.Visible = optCustom.Checked
    End Sub

    ''' <summary>
    ''' Uses the variant that admits a minus sign, because the angle list contains -1 to -180.
    ''' </summary>
    Private Sub cboAngle_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboAngle.KeyPress
        AllowOnlyNumericAndMinusInTextBox(e.KeyChar)
    End Sub
End Class
