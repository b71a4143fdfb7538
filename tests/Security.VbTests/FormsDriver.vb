Imports System.Windows.Forms

''' <summary>
''' Drives the windows of a job on the test's thread: the dialogs the job opens are answered in
''' turn by a timer that finds each new window while the job waits for it.
''' </summary>
Public Module FormsDriver

    ''' <summary>
    ''' Queues answers for the next windows that open, in their order.
    ''' </summary>
    Public Sub Answer(ParamArray answers() As Action(Of Form))
        Dim queue As New Queue(Of Action(Of Form))(answers)
        Dim known As New List(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not known.Contains(f))
                                   If dialog Is Nothing Then Return
                                   known.Add(dialog)
                                   If queue.Count = 1 Then timer.Dispose()
                                   queue.Dequeue()(dialog)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' For a file dialog: types the file name and presses Open or Save.
    ''' </summary>
    Public Function FileName(strPath As String) As Action(Of Form)
        Return Sub(f)
                   AllControls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = strPath
                   Press(f, "Open", "Save")
               End Sub
    End Function

    Public Function Button(ParamArray captions() As String) As Action(Of Form)
        Return Sub(f) Press(f, captions)
    End Function

    Public Sub Press(f As Control, ParamArray captions() As String)
        AllControls(f).OfType(Of Windows.Forms.Button).First(Function(b) captions.Contains(b.Text.Replace("&", ""))).PerformClick()
    End Sub

    Public Iterator Function AllControls(c As Control) As IEnumerable(Of Control)
        For Each objChild As Control In c.Controls
            Yield objChild
            For Each objNested As Control In AllControls(objChild)
                Yield objNested
            Next
        Next
    End Function

    Public Function Find(Of T As Control)(f As Control, strName As String) As T
        Return DirectCast(f.Controls.Find(strName, True).Single(), T)
    End Function

    ''' <summary>
    ''' A button or menu item of the window's tool strips and menus, by name.
    ''' </summary>
    Public Function Item(f As Control, strName As String) As ToolStripItem
        Return AllControls(f).OfType(Of ToolStrip).SelectMany(Function(s) AllItems(s.Items)).Single(Function(i) i.Name = strName)
    End Function

    Private Iterator Function AllItems(objItems As ToolStripItemCollection) As IEnumerable(Of ToolStripItem)
        For Each objItem As ToolStripItem In objItems
            Yield objItem
            If TypeOf objItem Is ToolStripDropDownItem Then
                For Each objNested As ToolStripItem In AllItems(DirectCast(objItem, ToolStripDropDownItem).DropDownItems)
                    Yield objNested
                Next
            End If
        Next
    End Function

    ''' <summary>
    ''' Lets the window's timers and posted work run for a while.
    ''' </summary>
    Public Sub Wait(intMilliseconds As Integer)
        Dim dteEnd As Date = Now.AddMilliseconds(intMilliseconds)
        Do While Now < dteEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub
End Module
