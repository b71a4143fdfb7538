Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PeldeNor.PdfHelper

''' <summary>
''' Runs one of 013's PDF tools in this process, by the routine Main calls for its action number,
''' from empty settings in the trial and the templates Main starts with. Each window the tool opens
''' (its screen, a message box, a file or folder dialog, a password prompt) is answered in turn by
''' the next step, once the step finds the window ready; a window left with no step is accepted.
''' </summary>
Public Module ActionRunner

    Public Sub ResetSettings()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
        InitializeLanguagePhrases()
        objGlobalSettings = New cSettings
        objGlobalSettings.ReadSettings()
        mSettings.objUISettings = New cUISettings
        mSettings.PDFParameters.PDFWatermark = New cWatermark
        mSettings.PDFParameters.PDFSecurity = New cSecurity
        mSettings.PDFParameters.PDFBates = New cBate
    End Sub

    ''' <summary>
    ''' Calls mMain's routine strRoutine with the file, answering the windows with the steps. An error
    ''' report of the program fails the test.
    ''' </summary>
    Public Sub RunAction(strRoutine As String, strFile As String, ParamArray steps() As Func(Of Form, Boolean))
        Dim queSteps As New Queue(Of Func(Of Form, Boolean))(steps)
        Dim strErrors As String = ""
        Dim dteGiveUp As Date = Now.AddMinutes(2)
        Dim objSeen As Form = Nothing
        Using objTimer As New Timer With {.Interval = 300}
            AddHandler objTimer.Tick, Sub()
                                          Dim objTop As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible And f.Modal)
                                          If Now > dteGiveUp Then
                                              For Each objForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                  objForm.Close()
                                              Next
                                          End If
                                          ' A window is answered from the tick after it shows up, once it is ready.
                                          If objTop Is Nothing Or objTop IsNot objSeen Then objSeen = objTop : Return
                                          If TypeOf objTop Is frmErrorReport Then
                                              strErrors &= objTop.Controls.Find("txtReport", True).First().Text
                                              objTop.Close()
                                          ElseIf queSteps.Count = 0 Then
                                              Accept()(objTop)
                                          ElseIf queSteps.Peek()(objTop) Then
                                              queSteps.Dequeue()
                                          End If
                                      End Sub
            objTimer.Start()
            Dim objRoutine As MethodInfo = GetType(PeldeNor.PdfProcess.mMain).GetMethod(strRoutine, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            objRoutine.Invoke(Nothing, If(strFile Is Nothing, {}, {strFile}))
        End Using
        ' A dialog that ended after a message box of its own stays on the screen until the windows
        ' are updated once more; the programs that later tests start would find it there.
        Application.DoEvents()
        Assert.Equal("", strErrors)
        Assert.True(queSteps.Count = 0, "Steps left: " & queSteps.Count)
    End Sub

    ''' <summary>Clicks the button strName of the window once it is enabled.</summary>
    Public Function Click(strName As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim objButton As Control = f.Controls.Find(strName, True).FirstOrDefault()
                   If objButton Is Nothing OrElse Not objButton.Enabled Then Return False
                   f.BeginInvoke(New Action(AddressOf CType(objButton, IButtonControl).PerformClick))
                   Return True
               End Function
    End Function

    ''' <summary>Ticks the check box or option strName of the window.</summary>
    Public Function Check(strName As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim objOption As Control = f.Controls.Find(strName, True).FirstOrDefault()
                   If objOption Is Nothing Then Return False
                   CallByName(objOption, "Checked", CallType.Let, True)
                   Return True
               End Function
    End Function

    ''' <summary>Puts strText into the box strName of the window.</summary>
    Public Function SetText(strName As String, strText As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim objBox As Control = f.Controls.Find(strName, True).FirstOrDefault()
                   If objBox Is Nothing Then Return False
                   objBox.Text = strText
                   Return True
               End Function
    End Function

    ''' <summary>Selects item intIndex (from 0) of the list strName of the window.</summary>
    Public Function Pick(strName As String, intIndex As Integer) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim objList As ListView = TryCast(f.Controls.Find(strName, True).FirstOrDefault(), ListView)
                   If objList Is Nothing OrElse objList.Items.Count <= intIndex Then Return False
                   objList.SelectedItems.Clear()
                   objList.Items(intIndex).Selected = True
                   Return True
               End Function
    End Function

    ''' <summary>Presses the default button of a message box or dialog.</summary>
    Public Function Accept() As Func(Of Form, Boolean)
        Return Function(f)
                   If f.AcceptButton Is Nothing Then Return False
                   f.BeginInvoke(New Action(AddressOf f.AcceptButton.PerformClick))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Types strText into a dialog's text: a file dialog's file name, a prompt's answer, a password
    ''' box; then presses its default button.
    ''' </summary>
    Public Function Type(strText As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim objBox As Control = AllControls(f).FirstOrDefault(Function(c) (c.GetType() Is GetType(ComboBox) AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown) OrElse TypeOf c Is TextBox)
                   If objBox Is Nothing Then Return False
                   objBox.Text = strText
                   Return Accept()(f)
               End Function
    End Function

    Public Function Tool(strProgram As String, strArguments As String) As String
        Dim psi As New ProcessStartInfo(strProgram, strArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            p.StandardError.ReadToEndAsync()
            Dim strOutput As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return strOutput
        End Using
    End Function

    Public Function PdfText(strPdf As String, Optional strPassword As String = "") As String
        Return Tool("pdftotext", If(strPassword = "", "", "-upw " & strPassword & " ") & """" & strPdf & """ -")
    End Function

    Public Function PageCount(strPdf As String) As Integer
        Return Split(Tool("pdfinfo", """" & strPdf & """"), vbLf).Where(Function(l) l.StartsWith("Pages:")).Select(Function(l) CInt(Mid(l, 7))).Single()
    End Function
End Module
