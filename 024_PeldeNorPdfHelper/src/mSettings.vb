Option Explicit On

Imports PeldeNor.PdfHelper.mSettings

Public Module mSettings

    'global constants
    Public Const COLUMN_SEPARATOR = "|"
    Public Const ROW_SEPARATOR = ">"

    ''' <summary>
    ''' A new value of this field is 0, which matches no enActionType member.
    ''' </summary>
    Public ActionType As enActionType
    Public blnInitializePDFSecurity As Boolean
    Public blnInitializedPDFWatermark As Boolean
    Public blnInitializedPDFBates As Boolean

    ''' <summary>
    ''' New on a Structure only zeroes the fields. dicFiles and the object members stay Nothing
    ''' until assigned.
    ''' </summary>
    Public PDFParameters As New PDFparams
    Public objUISettings As New cUISettings

    ''' <summary>
    ''' Errors are ignored so that every later shutdown still runs when an earlier one fails.
    ''' </summary>
    Public Sub subEnd()
10:     On Error Resume Next
20:     objGlobalSettings = Nothing

        'PURPOSE OF EXISTENCE: Releases hanging references to securely wipe process in memory due to off application held COM Objects.

        'PROBLEM THAT IT'S SOLVING: Outlook Process hang in Memory even after application close from off app COM calls to Outlook

        'Forcibly Release COM Objects to clear memory so Outlook application finishes thread and releases process
30:     Call subKillOutlookObjects()

        'Release Word & Excel Application Objects
50:     Call ShutdownWord()
60:     Call ShutdownPowerPoint()
70:     Call ShutdownExcel()

80:     Err.Clear()

90:     Exit Sub
    End Sub


    Public Class cFileInfo
        Public SourceFile As String
        Public OutputFile As String
        Public AttachmentsFolder As String
        Public IsFolderPdf As Boolean
        Public ParentFolderPrefix As String
        Public SourceFolder As String
    End Class

    ''' <summary>
    ''' PdfNone is -1 and numbering starts at 1, so 0 means no action was ever set.
    ''' </summary>
    Public Enum enActionType
        PdfNone = -1
        PdfQuick = 1
        PdfSaveAdvanced = 2
        PdfCombine = 3
        PdfAppend = 4
        PdfEmail = 5
        PdfSettings = 6
        PdfAutomation = 7
        LicenseMode = 8
        AboutMode = 9
        PdfSplit = 10
        PdfMerge = 11
        PdfOrganize = 12
        PdfToDocx = 13
        PdfNumbering = 14
        PdfWatermark = 15
        PdfLock = 16
        PdfUnlock = 17
        PdfToImage = 18
        PdfToText = 19
        PdfEmbed = 20
        PdfInsertBates = 21
        PdfSign = 22
		PdfExtractImages = 23
		PdfPrint = 24
		PdfViewer = 25
		Ocr = 26
        ' The jobs of the shell options (013 frmShellOptions): separate PDFs or one merged PDF.
        Convert = 27
        Merge = 28
        ' Jobs that 013 tests for and that no menu or dialog starts.
        ConvertToPdfa = 29
        ExtractText = 30
        AddMetaDataTags = 31
        Convert3 = 32
        ConvertToPDFWithSOffice = 33
        Print = 34
        PrintDirect = 35
        PrintFacSimile = 36
        ModifyPdf = 37
        PdfCreated = 38
        reGenerateNotifications = 39
        PDFtoPDF = 40
        FileToPDF = 41
        DWGToPDF = 42
        MsgEmlToPDF = 43
        ZipToPDF = 44

    End Enum

    ''' <summary>
    ''' This is a value type. Assigning it to a variable copies the fields, so changes made to the
    ''' copy do not reach PDFParameters. Reference members such as dicFiles are still shared between
    ''' the copies.
    ''' </summary>
    Public Structure PDFparams
        Dim blnContinue As Boolean
        Dim dicFiles As Dictionary(Of String, cFileInfo)
        Dim PDFExportMode As enPDFExportMode
        Dim blnChoosePages As Boolean
        Dim ZipFileName As String
        Dim AttachToEmail As Boolean
        Dim OnePDFName As String
        Dim blnAppendToExistingPDF As Boolean
        Dim ExistingPDFFile As String
        Dim ParentPDFPath As String
        Dim OutputFolderPath As String
        Dim PDFWatermark As cWatermark
        Dim PDFSecurity As cSecurity
        Dim PDFBates As cBate
    End Structure

    Public Enum enWatermarkType
        None = 0
        Image = 1
        Text = 2
    End Enum

    ''' <summary>
    ''' Values 0 to 2 are the top row and 3 to 5 the bottom row, each running left to right.
    ''' </summary>
    Public Enum enBatesPlacement
        TopLeft = 0
        TopCenter = 1
        TopRight = 2
        BottomLeft = 3
        BottomCenter = 4
        BottomRight = 5
    End Enum

    ''' <summary>
    ''' The font colours of watermarks and Bates numbers, stored by value.
    ''' </summary>
    Public Enum enColors
        BLACK = 0
        BLUE = 1
        CYAN = 2
        DARK_GRAY = 3
        GRAY = 4
        GREEN = 5
        LIGHT_GRAY = 6
        MAGENTA = 7
        ORANGE = 8
        PINK = 9
        RED = 10
        WHITE = 11
        YELLOW = 12
    End Enum
End Module
