' Holds the designer-generated half of a Windows Forms options window for PDF processing: the
' control fields, the cleanup of the component container, the constructor and a few private state
' fields. Every control is declared WithEvents, so handler methods elsewhere in the partial class
' can attach to its events with Handles clauses instead of AddHandler calls. Construction runs
' InitializeComponent, which creates and lays out these controls. Dispose later releases the
' component container before the base form cleans itself up.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmShellOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form's cleanup still runs even if disposing the
        ' component container throws.
        Try
            ' disposing is True only for an explicit Dispose call, not for finalization, when
            ' other managed objects must not be touched; components may be Nothing, so it is
            ' checked before use.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These radio buttons are declared WithEvents like every other control here, so a
    ''' CheckedChanged handler can attach to them through a Handles clause.
    ''' </summary>
    Friend WithEvents optMultipleSeparateEmailAttachmentTIFF As RadioButton
    Friend WithEvents optMultipleOnePDFCustomFolderTIFF As RadioButton
    Friend WithEvents optMultipleOnePDFXSubfolderTIFF As RadioButton
    Friend WithEvents optMultipleSeparateXSubFolderTIFF As RadioButton
    Friend WithEvents optMultipleOnePDFSameFolderTIFF As RadioButton
    Friend WithEvents optMultipleSeparatePDFSameFolderTIFF As RadioButton
    Friend WithEvents lblTIFF As Label
    Friend WithEvents optMultipleSeparateCustomFolderTIFF As RadioButton
    Friend WithEvents lblMultipleFilesOnePDF As Label
    Friend WithEvents lblMultipleFilesSeparatePDFs As Label
    Friend WithEvents lblSingleFilePDF As Label
    Friend WithEvents lblZipFileToPDFMerge As Label
    Friend WithEvents lblZipFileToPDFSeparate As Label
    Friend WithEvents lblTIFFToPDFMerge As Label
    Friend WithEvents lblTIFFToPDFSeparate As Label
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpLeft As TableLayoutPanel
    Friend WithEvents panelControls As Panel
    Friend WithEvents panelPDF As Panel
    Friend WithEvents tlpFiles As TableLayoutPanel
    Friend WithEvents tlpHeader As TableLayoutPanel
    Friend WithEvents PanelTB As Panel
    Friend WithEvents tlpOptions As TableLayoutPanel
    ''' <summary>
    ''' The status strip holds text labels and a progress bar, so status can be reported without
    ''' opening another window.
    ''' </summary>
    Friend WithEvents st As StatusStrip
    Friend WithEvents tsQueue As ToolStripStatusLabel
    Friend WithEvents tsPasswordApplied As ToolStripStatusLabel
    Friend WithEvents tsWatermarkApplied As ToolStripStatusLabel
    Friend WithEvents tsProgress As ToolStripProgressBar
    Friend WithEvents lblOkDivider As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents PictureBox5 As PictureBox
    Friend WithEvents PictureBox8 As PictureBox
    Friend WithEvents PictureBox7 As PictureBox
    Friend WithEvents PictureBox6 As PictureBox
    Friend WithEvents PictureBox10 As PictureBox
    Friend WithEvents PictureBox9 As PictureBox
    Friend WithEvents PictureBox12 As PictureBox
    Friend WithEvents PictureBox11 As PictureBox
    Friend WithEvents PictureBox20 As PictureBox
    Friend WithEvents PictureBox19 As PictureBox
    Friend WithEvents PictureBox18 As PictureBox
    Friend WithEvents PictureBox17 As PictureBox
    Friend WithEvents PictureBox16 As PictureBox
    Friend WithEvents PictureBox15 As PictureBox
    Friend WithEvents PictureBox14 As PictureBox
    Friend WithEvents PictureBox13 As PictureBox
    Friend WithEvents PictureBox25 As PictureBox
    Friend WithEvents PictureBox26 As PictureBox
    Friend WithEvents PictureBox27 As PictureBox
    Friend WithEvents PictureBox28 As PictureBox
    Friend WithEvents PictureBox24 As PictureBox
    Friend WithEvents PictureBox23 As PictureBox
    Friend WithEvents PictureBox22 As PictureBox
    Friend WithEvents PictureBox21 As PictureBox
    Friend WithEvents PictureBox33 As PictureBox
    Friend WithEvents PictureBox34 As PictureBox
    Friend WithEvents PictureBox35 As PictureBox
    Friend WithEvents PictureBox36 As PictureBox
    Friend WithEvents PictureBox29 As PictureBox
    Friend WithEvents PictureBox30 As PictureBox
    Friend WithEvents PictureBox31 As PictureBox
    Friend WithEvents PictureBox32 As PictureBox
    Friend WithEvents tlpContinue As TableLayoutPanel
    Friend WithEvents panelSettings As Panel
    Friend WithEvents cmdSettings As Button
    Friend WithEvents lblHomePage As LinkLabel
    Friend WithEvents lblFAQs As LinkLabel
    Friend WithEvents cmdLicense As Button
    Friend WithEvents cmdAbout As Button
    Friend WithEvents lblPurchase As LinkLabel
    Friend WithEvents lblIssue As Label
    Friend WithEvents lblHelp As LinkLabel
    Friend WithEvents llRemoveSecurity As LinkLabel
    Friend WithEvents llRemoveWatermark As LinkLabel
    ''' <summary>
    ''' A single ToolTip component serves the whole form; hint text is assigned to each control
    ''' through it rather than held by each control.
    ''' </summary>
    Friend WithEvents TT As ToolTip
    Friend WithEvents chkNewUpdate As LinkLabel
    Friend WithEvents cmdBates As Button
    Friend WithEvents tsBatesApplied As ToolStripStatusLabel
    Friend WithEvents llRemoveBates As LinkLabel

#Region " Declarations "

    ''' <summary>
    ''' Declarations
    ''' </summary>
    ''' <remarks></remarks>
    Dim strZipOrTiffFileName As String = ""
    ''' <summary>
    ''' Starts as Nothing, so code that reads it must handle the case where no column has been
    ''' chosen yet.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader = Nothing
    ''' <summary>
    ''' Starts as Nothing, so code that reads it must handle the case where no list item has been
    ''' stored yet.
    ''' </summary>
    Private hitItem As ListViewItem = Nothing
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string calls on it do not need a null
    ''' check before it is first assigned.
    ''' </summary>
    Private strChosenFilePathTT As String = ""

#End Region

    ''' <summary>
    ''' InitializeComponent creates the controls, so any setup added here must come after that call,
    ''' or the control fields will still be Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
