''' <summary>
''' Holds the remembered options, column widths and window sizes of the program's dialogs as public
''' fields, and copies them to and from stored settings through ReadSettingFromRegistry and
''' WriteSettingToRegistry. Each dialog has a Read/Save pair that uses one section name and the same
''' key strings, so a value saved by SaveUIX comes back through ReadUIX only while both sides keep
''' identical section and key text. Reads pass a string default for the case where nothing is stored
''' yet, and assigning the result to an Integer field converts it. The single-file, zip, TIFF and
''' multiple-files pairs first run ReadUICommon or SaveUICommon, which share the watermark, security
''' and Bates objects and the show-output-folder value. Every method sends errors to
''' subGlobalErrorHandler with Erl() and a method name, and nothing after the failing line in that
''' method runs.
''' </summary>
Public Class cUISettings

    'Single File
    Public SingleFile_Choice As Integer

    ''' <summary>
    ''' Read and written only by ReadUISingleFile and SaveUISingleFile under section "SingleFile",
    ''' together with SingleFile_Choice; it is an empty string when nothing has been stored.
    ''' </summary>
    Public SingleFile_CustomFolder As String

    'Zip File
    Public ZipFile_Choice As Integer

    ''' <summary>
    ''' Paired with ZipFile_Choice in section "ZipFile"; empty string when nothing is stored.
    ''' </summary>
    Public ZipFile_CustomFolder As String

    'Tiff File
    Public TiffFile_Choice As Integer

    ''' <summary>
    ''' Paired with TiffFile_Choice in section "TiffFile"; empty string when nothing is stored.
    ''' </summary>
    Public TiffFile_CustomFolder As String

    'Multiple Files
    Public MultipleFiles_Choice As Integer

    ''' <summary>
    ''' The only string setting here with a non-empty read default: it becomes "MergedDocuments.pdf"
    ''' when section "MultipleFiles" has no stored name.
    ''' </summary>
    Public MultipleFiles_MergedDocName As String

    ''' <summary>
    ''' Read with an empty-string default, like the other folder fields in this class.
    ''' </summary>
    Public MultipleFiles_CustomFolder As String

    ''' <summary>
    ''' The four MultipleFiles_Col_ fields are stored as integers and default to 200 (Name), 100
    ''' (Size), 200 (Modified) and 200 (Folder).
    ''' </summary>
    Public MultipleFiles_Col_Name As Integer

    Public MultipleFiles_Col_Size As Integer

    Public MultipleFiles_Col_Modified As Integer

    Public MultipleFiles_Col_Folder As Integer

    ''' <summary>
    ''' Form_Width and Form_Height have no dialog prefix but belong to section "MultipleFiles",
    ''' where they default to 800 and 600.
    ''' </summary>
    Public Form_Width As Integer

    Public Form_Height As Integer

    ''' <summary>
    ''' Loaded by ReadUICommon, so any of the four output-option readers refreshes it; it is read
    ''' and written with an empty section argument, and both calls must keep that same argument to
    ''' find the same value.
    ''' </summary>
    Public intShow_Output_Folder As Integer

    ''' <summary>
    ''' The sorting name and order are plain strings with empty defaults; they go through unchanged,
    ''' with no check that the name matches a column.
    ''' </summary>
    Public SortingColumnName As String

    Public SortingColumnOrder As String

    ''' <summary>
    ''' Created when a cUISettings is constructed, but ReadUICommon replaces it with a fresh object,
    ''' so code that kept a reference to the old one does not see newly read values.
    ''' </summary>
    Public PDFWatermark As New cWatermark

    ''' <summary>
    ''' Replaced by ReadUICommon in the same way as PDFWatermark and filled from section "Bates".
    ''' </summary>
    Public PDFBates As New cBate

    ''' <summary>
    ''' Replaced by ReadUICommon and filled from section "Security"; its two password strings are
    ''' the only values in this class passed through ProtectSetting and UnprotectSetting.
    ''' </summary>
    Public PDFSecurity As New cSecurity

    '==========pdf printer==========
    Public Print_Printer As String

    Public Print_Grayscale As Integer

    Public Print_BothSidesOfPaper As Integer

    Public Print_Copies As Integer

    Public Print_Collate As Integer

    Public Print_Range As Integer

    Public Print_Orientation As Integer

    Public Print_PaperSize As Integer

    Public Print_CloseDialogBox As Integer

    ''' <summary>
    ''' The printer dialog size is stored under the keys "Form_Width" and "Form_Height" in section
    ''' "PdfPrinter", not under the field names; renaming the fields is harmless, but changing the
    ''' key text loses previously stored sizes.
    ''' </summary>
    Public Print_Form_Width As Integer

    Public Print_Form_Height As Integer

    ''' <summary>
    ''' Like the other WindowState fields, this is stored as an integer and reads back as 0 when
    ''' never saved.
    ''' </summary>
    Public Print_WindowState As Integer

    '==========pdf splitter==========
    Public PdfSplitter_SplitBy As Integer

    ''' <summary>
    ''' Defaults to 1 when nothing is stored, as PdfSplitter_SplitBy does.
    ''' </summary>
    Public PdfSplitter_SplitInterval As Integer

    ''' <summary>
    ''' The initializer 0 equals the read default "0", so the value is the same whether or not
    ''' ReadUIPdfSplitter has run while nothing is stored.
    ''' </summary>
    Public PdfSplitter_SplitChoice As Integer = 0

    Public PdfSplitter_FolderLocation As String = ""

    ''' <summary>
    ''' Stored under the key "Form_Width" even though the field has no Form_ in its name;
    ''' PdfSplitter_Height likewise uses "Form_Height".
    ''' </summary>
    Public PdfSplitter_Width As Integer

    Public PdfSplitter_Height As Integer

    Public PdfSplitter_WindowState As Integer

    '==========pdf insert word documents==========
    Public InsertOfficeDocs_Position As Integer

    Public InsertOfficeDocs_Folder As String

    ''' <summary>
    ''' InsertOfficeDocs_FileNameWidth, InsertOfficeDocs_FileSize and InsertOfficeDocs_ParentFolder
    ''' default to 300, 100 and 200 in section "InsertOfficeDocs".
    ''' </summary>
    Public InsertOfficeDocs_FileNameWidth As Integer

    Public InsertOfficeDocs_FileSize As Integer

    Public InsertOfficeDocs_ParentFolder As Integer

    Public InsertOfficeDocs_Form_Width As Integer

    Public InsertOfficeDocs_Form_Height As Integer

    Public InsertOfficeDocs_WindowState As Integer

    '==========adding page numbers==========
    Public InsertPageNumber_intAddPageNumber As Integer = 0

    ''' <summary>
    ''' Starts at 0 and reads default "0", whereas InsertPageNumber_intAddPageNumber starts at 0 but
    ''' reads default "1", so that flag changes from 0 to 1 once ReadUIInsertPageNumber runs with
    ''' nothing stored.
    ''' </summary>
    Public InsertPageNumber_intPageNumberLocation As Integer = 0

    '==========insert page from url==========
    Public InsertPageFromUrl_intPageSize As Integer = 0

    Public InsertPageFromUrl_intPageOrientation As Integer = 0

    ''' <summary>
    ''' The initializer 1024 equals the read default "1024" in ReadUIInsertPageFromUrl, so the width
    ''' is 1024 before and after the first read when nothing is stored.
    ''' </summary>
    Public InsertPageFromUrl_intPageWidth As Integer = 1024

    ''' <summary>
    ''' Height starts at 0 and reads default "0", unlike the width beside it.
    ''' </summary>
    Public InsertPageFromUrl_intPageHeight As Integer = 0

    Public InsertPageFromUrl_InsertUrlPageAtPosition As Integer = 0

    ''' <summary>
    ''' The PdfFileInsertion_ values are kept in section "PdfFiles", whose name differs from the
    ''' field prefix; the integer defaults are 250, 130 and 320 for the Existing_ fields.
    ''' </summary>
    Public PdfFileInsertion_Existing_Name As Integer

    Public PdfFileInsertion_Existing_Size As Integer

    Public PdfFileInsertion_Existing_Desc As Integer

    ''' <summary>
    ''' New_Name, New_Size, New_Desc and New_Location default to 240, 100, 260 and 175.
    ''' </summary>
    Public PdfFileInsertion_New_Name As Integer

    Public PdfFileInsertion_New_Size As Integer

    Public PdfFileInsertion_New_Desc As Integer

    Public PdfFileInsertion_New_Location As Integer

    ''' <summary>
    ''' The open and save folders are remembered separately, each with an empty default.
    ''' </summary>
    Public PdfFileInsertion_LastOpenFolderUsed As String

    Public PdfFileInsertion_LastSaveFolderUsed As String

    ''' <summary>
    ''' The MergeFilesToPdf_ integers default to 250 (Name), 100 (Size), 250 (Location) and 200
    ''' (Type); this dialog has only a last-open folder and no last-save folder.
    ''' </summary>
    Public MergeFilesToPdf_Name As Integer

    Public MergeFilesToPdf_Size As Integer

    Public MergeFilesToPdf_Location As Integer

    Public MergeFilesToPdf_Type As Integer

    Public MergeFilesToPdf_Form_Width As Integer

    Public MergeFilesToPdf_Form_Height As Integer

    Public MergeFilesToPdf_WindowState As Integer

    Public MergeFilesToPdf_LastOpenFolder As String

    ''' <summary>
    ''' The organize dialog defaults to 900 by 600, which is larger than the 800 by 600 used by most
    ''' other dialogs here.
    ''' </summary>
    Public OrganizePdf_Form_Width As Integer

    Public OrganizePdf_Form_Height As Integer

    Public OrganizePdf_WindowState As Integer

    Public ExtractImagesFromPdf_Format As Integer

    ''' <summary>
    ''' Resolution reads default 0, while the custom resolution beside it reads default 120.
    ''' </summary>
    Public ExtractImagesFromPdf_Resolution As Integer

    Public ExtractImagesFromPdf_CustomResolution As Integer

    Public ExtractImagesFromPdf_Folder As String

    Public ExtractImagesFromPdf_Form_Width As Integer

    Public ExtractImagesFromPdf_Form_Height As Integer

    Public ExtractImagesFromPdf_WindowState As Integer

    Public PdfToImage_Format As Integer

    Public PdfToImage_Resolution As Integer

    ''' <summary>
    ''' Carries an int prefix that ExtractImagesFromPdf_CustomResolution lacks, but both are stored
    ''' under the key "CustomResolution" in their own sections with default 120.
    ''' </summary>
    Public intPdfToImage_CustomResolution As Integer

    ''' <summary>
    ''' Only the PdfToImage group has a color space setting; it defaults to 0.
    ''' </summary>
    Public PdfToImage_ColorSpace As Integer

    Public PdfToImage_Folder As String

    Public PdfToImage_Form_Width As Integer

    Public PdfToImage_Form_Height As Integer

    Public PdfToImage_WindowState As Integer

    ''' <summary>
    ''' The three SelectedTemplate_ strings are loaded by ReadUITemplates from section
    ''' "SelectedTemplate" and are separate from the PDFBates, PDFSecurity and PDFWatermark objects
    ''' filled by ReadUICommon.
    ''' </summary>
    Public SelectedTemplate_Bates As String

    Public SelectedTemplate_Security As String

    Public SelectedTemplate_Watermark As String

    Public PdfToText_Format As Integer

    ''' <summary>
    ''' PdfToText_Format and PdfToText_Pages both default to 0 when section "PdfToText" holds
    ''' nothing.
    ''' </summary>
    Public PdfToText_Pages As Integer

    Public PdfToText_Folder As String

    Public PdfToText_Form_Width As Integer

    Public PdfToText_Form_Height As Integer

    Public PdfToText_WindowState As Integer

    '==========choose pages==========
    Public ChoosePages_Form_Width As Integer

    ''' <summary>
    ''' The ChoosePages size defaults to 800 by 600 and its window state to 0.
    ''' </summary>
    Public ChoosePages_Form_Height As Integer

    Public ChoosePages_WindowState As Integer

    '==========pdf page viewer==========
    Public PdfPageViewer_Form_Width As Integer

    ''' <summary>
    ''' The page viewer defaults to 800 by 600, while the main viewer's size below defaults to 1024
    ''' by 600.
    ''' </summary>
    Public PdfPageViewer_Form_Height As Integer

    Public PdfPageViewer_WindowState As Integer

    '==========pdf viewer==========
    Public PdfViewer_Form_Width As Integer

    Public PdfViewer_Form_Height As Integer

    Public PdfViewer_WindowState As Integer

    'width of bookmarks + thumbnails sidebar
    Public PdfViewer_SidebarWidth As Integer

    'width of attachment name column
    Public PdfViewer_AttachmentsNameWidth As Integer

    'width of attachment desc column
    Public PdfViewer_AttachmentsDescWidth As Integer

    'width of attachment created column
    Public PdfViewer_AttachmentsCreatedWidth As Integer

    'width of attachment size column
    Public PdfViewer_AttachmentsSizeWidth As Integer

    ''' <summary>
    ''' Both viewer folders default to an empty string and are written back unchanged by
    ''' SaveUIPdfViewer.
    ''' </summary>
    Public PdfViewer_LastOpenFolderUsed As String

    Public PdfViewer_LastSaveFolderUsed As String

    ''' <summary>
    ''' Loads ten values from section "PdfViewer": a 1024 by 600 window, state 0, a 400-wide
    ''' sidebar, attachment columns of 200, 200, 200 and 100, and empty folders. If a stored value
    ''' cannot be converted to Integer, control jumps to Err_Handler and every later field in this
    ''' method keeps its earlier value.
    ''' </summary>
    Public Sub ReadUIPdfViewer()
10:     On Error GoTo Err_Handler

20:     PdfViewer_Form_Width = ReadSettingFromRegistry("PdfViewer", "Form_Width", "1024")

30:     PdfViewer_Form_Height = ReadSettingFromRegistry("PdfViewer", "Form_Height", "600")

40:     PdfViewer_WindowState = ReadSettingFromRegistry("PdfViewer", "WindowState", "0")

50:     PdfViewer_SidebarWidth = ReadSettingFromRegistry("PdfViewer", "SidebarWidth", "400")

60:     PdfViewer_AttachmentsNameWidth = ReadSettingFromRegistry("PdfViewer", "AttachmentsNameWidth", "200")

70:     PdfViewer_AttachmentsDescWidth = ReadSettingFromRegistry("PdfViewer", "AttachmentsDescWidth", "200")

80:     PdfViewer_AttachmentsCreatedWidth = ReadSettingFromRegistry("PdfViewer", "AttachmentsCreatedWidth", "200")

        ' This line carries no numeric label, so Erl() in the handler reports the nearest label
        ' before it, 80, if this read fails.
        PdfViewer_AttachmentsSizeWidth = ReadSettingFromRegistry("PdfViewer", "AttachmentsSizeWidth", "100")

90:     PdfViewer_LastOpenFolderUsed = ReadSettingFromRegistry("PdfViewer", "LastOpenFolderUsed", "")

100:    PdfViewer_LastSaveFolderUsed = ReadSettingFromRegistry("PdfViewer", "LastSaveFolderUsed", "")


110:    Exit Sub
' The Exit Sub just above keeps the normal path out of this block; without it every call would
' reach subGlobalErrorHandler with error number 0.
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIPdfViewer")
    End Sub

    ''' <summary>
    ''' Writes the same ten keys that ReadUIPdfViewer reads, in the same order; a key renamed on
    ''' only one side would be saved but never read back.
    ''' </summary>
    Public Sub SaveUIPdfViewer()
10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("PdfViewer", "Form_Width", PdfViewer_Form_Width)

30:     WriteSettingToRegistry("PdfViewer", "Form_Height", PdfViewer_Form_Height)

40:     WriteSettingToRegistry("PdfViewer", "WindowState", PdfViewer_WindowState)

50:     WriteSettingToRegistry("PdfViewer", "SidebarWidth", PdfViewer_SidebarWidth)

60:     WriteSettingToRegistry("PdfViewer", "AttachmentsNameWidth", PdfViewer_AttachmentsNameWidth)

70:     WriteSettingToRegistry("PdfViewer", "AttachmentsDescWidth", PdfViewer_AttachmentsDescWidth)

80:     WriteSettingToRegistry("PdfViewer", "AttachmentsCreatedWidth", PdfViewer_AttachmentsCreatedWidth)

        ' Unlabeled like the matching read, so a failure here is reported with Erl() value 80.
        WriteSettingToRegistry("PdfViewer", "AttachmentsSizeWidth", PdfViewer_AttachmentsSizeWidth)

90:     WriteSettingToRegistry("PdfViewer", "LastOpenFolderUsed", PdfViewer_LastOpenFolderUsed)

100:    WriteSettingToRegistry("PdfViewer", "LastSaveFolderUsed", PdfViewer_LastSaveFolderUsed)

110:    Exit Sub
' A failure part way through leaves the keys before it written and the keys after it unwritten, so
' stored settings can end up partly new and partly old.
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIPdfViewer")
    End Sub

    ''' <summary>
    ''' Reads only size and state for the page viewer, with defaults 800, 600 and 0.
    ''' </summary>
    Public Sub ReadUIPdfPageViewer()
10:     On Error GoTo Err_Handler

80:     PdfPageViewer_Form_Width = ReadSettingFromRegistry("PdfPageViewer", "Form_Width", "800")

90:     PdfPageViewer_Form_Height = ReadSettingFromRegistry("PdfPageViewer", "Form_Height", "600")

100:    PdfPageViewer_WindowState = ReadSettingFromRegistry("PdfPageViewer", "WindowState", "0")

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIPdfPageViewer")
    End Sub

    ''' <summary>
    ''' Mirrors ReadUIPdfPageViewer with the same three keys in section "PdfPageViewer".
    ''' </summary>
    Public Sub SaveUIPdfPageViewer()
10:     On Error GoTo Err_Handler

80:     WriteSettingToRegistry("PdfPageViewer", "Form_Width", PdfPageViewer_Form_Width)

90:     WriteSettingToRegistry("PdfPageViewer", "Form_Height", PdfPageViewer_Form_Height)

100:    WriteSettingToRegistry("PdfPageViewer", "WindowState", PdfPageViewer_WindowState)

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIPdfPageViewer")
    End Sub

    ''' <summary>
    ''' Reads the ChoosePages window size and state; defaults 800, 600 and 0.
    ''' </summary>
    Public Sub ReadUIChoosePages()
10:     On Error GoTo Err_Handler

80:     ChoosePages_Form_Width = ReadSettingFromRegistry("ChoosePages", "Form_Width", "800")

90:     ChoosePages_Form_Height = ReadSettingFromRegistry("ChoosePages", "Form_Height", "600")

100:    ChoosePages_WindowState = ReadSettingFromRegistry("ChoosePages", "WindowState", "0")

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIChoosePages")
    End Sub

    ''' <summary>
    ''' Writes back the three ChoosePages values under the keys its reader uses.
    ''' </summary>
    Public Sub SaveUIChoosePages()
10:     On Error GoTo Err_Handler

80:     WriteSettingToRegistry("ChoosePages", "Form_Width", ChoosePages_Form_Width)

90:     WriteSettingToRegistry("ChoosePages", "Form_Height", ChoosePages_Form_Height)

100:    WriteSettingToRegistry("ChoosePages", "WindowState", ChoosePages_WindowState)

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIChoosePages")
    End Sub

    ''' <summary>
    ''' Reads six PdfToText values; a missing folder becomes an empty string and the numbers become
    ''' 0, 0, 800, 600 and 0.
    ''' </summary>
    Public Sub ReadUIPdfToText()
10:     On Error GoTo Err_Handler

20:     PdfToText_Format = ReadSettingFromRegistry("PdfToText", "Format", "0")

30:     PdfToText_Pages = ReadSettingFromRegistry("PdfToText", "Pages", "0")

70:     PdfToText_Folder = ReadSettingFromRegistry("PdfToText", "Folder", "")

80:     PdfToText_Form_Width = ReadSettingFromRegistry("PdfToText", "Form_Width", "800")

90:     PdfToText_Form_Height = ReadSettingFromRegistry("PdfToText", "Form_Height", "600")

100:    PdfToText_WindowState = ReadSettingFromRegistry("PdfToText", "WindowState", "0")

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIPdfToText")
    End Sub

    ''' <summary>
    ''' Labels skip 40 to 60 here as in the reader, so Erl() values identify lines within this
    ''' method only.
    ''' </summary>
    Public Sub SaveUIPdfToText()
10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("PdfToText", "Format", PdfToText_Format)

30:     WriteSettingToRegistry("PdfToText", "Pages", PdfToText_Pages)

70:     WriteSettingToRegistry("PdfToText", "Folder", PdfToText_Folder)

80:     WriteSettingToRegistry("PdfToText", "Form_Width", PdfToText_Form_Width)

90:     WriteSettingToRegistry("PdfToText", "Form_Height", PdfToText_Form_Height)

100:    WriteSettingToRegistry("PdfToText", "WindowState", PdfToText_WindowState)

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIPdfToText")
    End Sub

    ''' <summary>
    ''' Reads eight PdfToImage values; with nothing stored the custom resolution is 120 while the
    ''' chosen resolution is 0.
    ''' </summary>
    Public Sub ReadUIPdfToImage()
10:     On Error GoTo Err_Handler

20:     PdfToImage_Format = ReadSettingFromRegistry("PdfToImage", "Format", "0")

30:     PdfToImage_Resolution = ReadSettingFromRegistry("PdfToImage", "Resolution", "0")

40:     intPdfToImage_CustomResolution = ReadSettingFromRegistry("PdfToImage", "CustomResolution", "120")

50:     PdfToImage_ColorSpace = ReadSettingFromRegistry("PdfToImage", "ColorSpace", "0")

70:     PdfToImage_Folder = ReadSettingFromRegistry("PdfToImage", "Folder", "")

80:     PdfToImage_Form_Width = ReadSettingFromRegistry("PdfToImage", "Form_Width", "800")

90:     PdfToImage_Form_Height = ReadSettingFromRegistry("PdfToImage", "Form_Height", "600")

100:    PdfToImage_WindowState = ReadSettingFromRegistry("PdfToImage", "WindowState", "0")


110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIPdfToImage")
    End Sub

    ''' <summary>
    ''' Writes the eight PdfToImage keys in the order ReadUIPdfToImage reads them.
    ''' </summary>
    Public Sub SaveUIPdfToImage()
10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("PdfToImage", "Format", PdfToImage_Format)

30:     WriteSettingToRegistry("PdfToImage", "Resolution", PdfToImage_Resolution)

40:     WriteSettingToRegistry("PdfToImage", "CustomResolution", intPdfToImage_CustomResolution)

50:     WriteSettingToRegistry("PdfToImage", "ColorSpace", PdfToImage_ColorSpace)

70:     WriteSettingToRegistry("PdfToImage", "Folder", PdfToImage_Folder)

80:     WriteSettingToRegistry("PdfToImage", "Form_Width", PdfToImage_Form_Width)

90:     WriteSettingToRegistry("PdfToImage", "Form_Height", PdfToImage_Form_Height)

100:    WriteSettingToRegistry("PdfToImage", "WindowState", PdfToImage_WindowState)

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIPdfToImage")
    End Sub


    ''' <summary>
    ''' Reads only the three selected-template strings, each defaulting to empty; it does not call
    ''' ReadUICommon, so loading templates leaves the watermark, security and Bates objects as they
    ''' were.
    ''' </summary>
    Public Sub ReadUITemplates()
10:     On Error GoTo Err_Handler

60:     SelectedTemplate_Bates = ReadSettingFromRegistry("SelectedTemplate", "Bates", "")

70:     SelectedTemplate_Security = ReadSettingFromRegistry("SelectedTemplate", "Security", "")

80:     SelectedTemplate_Watermark = ReadSettingFromRegistry("SelectedTemplate", "Watermark", "")

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIOrganizePdf")
    End Sub

    ''' <summary>
    ''' Saves the three template strings on their own; SaveUICommon does not write them.
    ''' </summary>
    Public Sub SaveUITemplates()
10:     On Error GoTo Err_Handler

60:     WriteSettingToRegistry("SelectedTemplate", "Bates", SelectedTemplate_Bates)

70:     WriteSettingToRegistry("SelectedTemplate", "Security", SelectedTemplate_Security)

80:     WriteSettingToRegistry("SelectedTemplate", "Watermark", SelectedTemplate_Watermark)

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIOrganizePdf")
    End Sub

    ''' <summary>
    ''' The labels run 630, 640, 650, 680 and then 60, 70, 80, so an Erl() value from this method
    ''' names a line uniquely but does not follow source order; defaults are format 0, resolution 0,
    ''' custom resolution 120 and an 800 by 600 window.
    ''' </summary>
    Public Sub ReadUIExtractImagesFromPdf()
10:     On Error GoTo Err_Handler

630:    ExtractImagesFromPdf_Format = ReadSettingFromRegistry("ExtractImagesFromPdf", "Format", "0")

640:    ExtractImagesFromPdf_Resolution = ReadSettingFromRegistry("ExtractImagesFromPdf", "Resolution", "0")

650:    ExtractImagesFromPdf_CustomResolution = ReadSettingFromRegistry("ExtractImagesFromPdf", "CustomResolution", "120")

680:    ExtractImagesFromPdf_Folder = ReadSettingFromRegistry("ExtractImagesFromPdf", "Folder", "")

60:     ExtractImagesFromPdf_Form_Width = ReadSettingFromRegistry("ExtractImagesFromPdf", "Form_Width", "800")

70:     ExtractImagesFromPdf_Form_Height = ReadSettingFromRegistry("ExtractImagesFromPdf", "Form_Height", "600")

80:     ExtractImagesFromPdf_WindowState = ReadSettingFromRegistry("ExtractImagesFromPdf", "WindowState", "0")

270:    Exit Sub
Err_Handler:
280:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIExtractImagesFromPdf")
    End Sub

    ''' <summary>
    ''' Uses labels 20 to 80 for the same seven keys whose reads carry other labels, so one key can
    ''' be reported under different Erl() values for its read and its write.
    ''' </summary>
    Public Sub SaveUIExtractImagesFromPdf()
10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("ExtractImagesFromPdf", "Format", ExtractImagesFromPdf_Format)

30:     WriteSettingToRegistry("ExtractImagesFromPdf", "Resolution", ExtractImagesFromPdf_Resolution)

40:     WriteSettingToRegistry("ExtractImagesFromPdf", "CustomResolution", ExtractImagesFromPdf_CustomResolution)

50:     WriteSettingToRegistry("ExtractImagesFromPdf", "Folder", ExtractImagesFromPdf_Folder)

60:     WriteSettingToRegistry("ExtractImagesFromPdf", "Form_Width", ExtractImagesFromPdf_Form_Width)

70:     WriteSettingToRegistry("ExtractImagesFromPdf", "Form_Height", ExtractImagesFromPdf_Form_Height)

80:     WriteSettingToRegistry("ExtractImagesFromPdf", "WindowState", ExtractImagesFromPdf_WindowState)

90:     Exit Sub
Err_Handler:
100:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIExtractImagesFromPdf")
    End Sub

    ''' <summary>
    ''' Reads the organize dialog's size and state with defaults 900, 600 and 0.
    ''' </summary>
    Public Sub ReadUIOrganizePdf()
10:     On Error GoTo Err_Handler

60:     OrganizePdf_Form_Width = ReadSettingFromRegistry("OrganizePdf", "Form_Width", "900")

70:     OrganizePdf_Form_Height = ReadSettingFromRegistry("OrganizePdf", "Form_Height", "600")

80:     OrganizePdf_WindowState = ReadSettingFromRegistry("OrganizePdf", "WindowState", "0")

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIOrganizePdf")
    End Sub

    ''' <summary>
    ''' Writes the three OrganizePdf keys read by ReadUIOrganizePdf.
    ''' </summary>
    Public Sub SaveUIOrganizePdf()
10:     On Error GoTo Err_Handler

60:     WriteSettingToRegistry("OrganizePdf", "Form_Width", OrganizePdf_Form_Width)

70:     WriteSettingToRegistry("OrganizePdf", "Form_Height", OrganizePdf_Form_Height)

80:     WriteSettingToRegistry("OrganizePdf", "WindowState", OrganizePdf_WindowState)

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIOrganizePdf")
    End Sub

    ''' <summary>
    ''' Reads eight values from section "MergeFilesToPdf": four integers with defaults 250, 100, 250
    ''' and 200, a 900 by 600 window, state 0 and an empty last-open folder.
    ''' </summary>
    Public Sub ReadUIMergeFilesToPdf()
10:     On Error GoTo Err_Handler

20:     MergeFilesToPdf_Name = ReadSettingFromRegistry("MergeFilesToPdf", "Name", "250")

30:     MergeFilesToPdf_Size = ReadSettingFromRegistry("MergeFilesToPdf", "Size", "100")

40:     MergeFilesToPdf_Location = ReadSettingFromRegistry("MergeFilesToPdf", "Location", "250")

50:     MergeFilesToPdf_Type = ReadSettingFromRegistry("MergeFilesToPdf", "Type", "200")

60:     MergeFilesToPdf_Form_Width = ReadSettingFromRegistry("MergeFilesToPdf", "Form_Width", "900")

70:     MergeFilesToPdf_Form_Height = ReadSettingFromRegistry("MergeFilesToPdf", "Form_Height", "600")

80:     MergeFilesToPdf_WindowState = ReadSettingFromRegistry("MergeFilesToPdf", "WindowState", "0")

90:     MergeFilesToPdf_LastOpenFolder = ReadSettingFromRegistry("MergeFilesToPdf", "LastOpenFolder", "")

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIMergeFilesToPdf")
    End Sub

    ''' <summary>
    ''' Writes the same eight keys; the folder is written as stored, including an empty string.
    ''' </summary>
    Public Sub SaveUIMergeFilesToPdf()
10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("MergeFilesToPdf", "Name", MergeFilesToPdf_Name)

30:     WriteSettingToRegistry("MergeFilesToPdf", "Size", MergeFilesToPdf_Size)

40:     WriteSettingToRegistry("MergeFilesToPdf", "Location", MergeFilesToPdf_Location)

50:     WriteSettingToRegistry("MergeFilesToPdf", "Type", MergeFilesToPdf_Type)

60:     WriteSettingToRegistry("MergeFilesToPdf", "Form_Width", MergeFilesToPdf_Form_Width)

70:     WriteSettingToRegistry("MergeFilesToPdf", "Form_Height", MergeFilesToPdf_Form_Height)

80:     WriteSettingToRegistry("MergeFilesToPdf", "WindowState", MergeFilesToPdf_WindowState)

90:     WriteSettingToRegistry("MergeFilesToPdf", "LastOpenFolder", MergeFilesToPdf_LastOpenFolder)

110:    Exit Sub
Err_Handler:
120:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIMergeFilesToPdf")
    End Sub

    ''' <summary>
    ''' Reads nine values from section "PdfFiles"; two of them sit on unlabeled lines, so Erl() can
    ''' name only seven distinct labels here.
    ''' </summary>
    Public Sub ReadUIFileInsertion()
10:     On Error GoTo Err_Handler

20:     PdfFileInsertion_Existing_Name = ReadSettingFromRegistry("PdfFiles", "Existing_Name", "250")

30:     PdfFileInsertion_Existing_Size = ReadSettingFromRegistry("PdfFiles", "Existing_Size", "130")

        ' Unlabeled, so a failed read of Existing_Desc is reported as label 30.
        PdfFileInsertion_Existing_Desc = ReadSettingFromRegistry("PdfFiles", "Existing_Desc", "320")

40:     PdfFileInsertion_New_Name = ReadSettingFromRegistry("PdfFiles", "New_Name", "240")

50:     PdfFileInsertion_New_Size = ReadSettingFromRegistry("PdfFiles", "New_Size", "100")

60:     PdfFileInsertion_New_Desc = ReadSettingFromRegistry("PdfFiles", "New_Desc", "260")

        ' Unlabeled, so a failed read of New_Location is reported as label 60.
        PdfFileInsertion_New_Location = ReadSettingFromRegistry("PdfFiles", "New_Location", "175")

70:     PdfFileInsertion_LastOpenFolderUsed = ReadSettingFromRegistry("PdfFiles", "LastOpenFolderUsed", "")

80:     PdfFileInsertion_LastSaveFolderUsed = ReadSettingFromRegistry("PdfFiles", "LastSaveFolderUsed", "")

270:    Exit Sub
Err_Handler:
280:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIFileInsertion")
    End Sub

    ''' <summary>
    ''' Writes the nine PdfFiles keys that ReadUIFileInsertion reads.
    ''' </summary>
    Public Sub SaveUIFileInsertion()
10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("PdfFiles", "Existing_Name", PdfFileInsertion_Existing_Name)

30:     WriteSettingToRegistry("PdfFiles", "Existing_Size", PdfFileInsertion_Existing_Size)

        ' Unlabeled, so Erl() reports 30 if this write fails.
        WriteSettingToRegistry("PdfFiles", "Existing_Desc", PdfFileInsertion_Existing_Desc)

40:     WriteSettingToRegistry("PdfFiles", "New_Name", PdfFileInsertion_New_Name)

50:     WriteSettingToRegistry("PdfFiles", "New_Size", PdfFileInsertion_New_Size)

60:     WriteSettingToRegistry("PdfFiles", "New_Desc", PdfFileInsertion_New_Desc)

        ' Unlabeled, so Erl() reports 60 if this write fails.
        WriteSettingToRegistry("PdfFiles", "New_Location", PdfFileInsertion_New_Location)

70:     WriteSettingToRegistry("PdfFiles", "LastOpenFolderUsed", PdfFileInsertion_LastOpenFolderUsed)

80:     WriteSettingToRegistry("PdfFiles", "LastSaveFolderUsed", PdfFileInsertion_LastSaveFolderUsed)

220:    Exit Sub
Err_Handler:
230:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIFileInsertion")
    End Sub

    ''' <summary>
    ''' PdfSplitter_SplitBy comes from the key "CheckSplitEvery", not a key named after the field,
    ''' and defaults to 1, as does the split interval; the folder defaults to empty and the window
    ''' to 800 by 600.
    ''' </summary>
    Public Sub ReadUIPdfSplitter()
10:     On Error GoTo Err_Handler

20:     PdfSplitter_SplitBy = ReadSettingFromRegistry("PdfSplitter", "CheckSplitEvery", "1")

30:     PdfSplitter_SplitInterval = ReadSettingFromRegistry("PdfSplitter", "SplitInterval", "1")

40:     PdfSplitter_SplitChoice = ReadSettingFromRegistry("PdfSplitter", "SplitChoice", "0")

50:     PdfSplitter_FolderLocation = ReadSettingFromRegistry("PdfSplitter", "FolderLocation", "")

60:     PdfSplitter_Width = ReadSettingFromRegistry("PdfSplitter", "Form_Width", "800")

70:     PdfSplitter_Height = ReadSettingFromRegistry("PdfSplitter", "Form_Height", "600")

80:     PdfSplitter_WindowState = ReadSettingFromRegistry("PdfSplitter", "WindowState", "0")


120:    Exit Sub
Err_Handler:
130:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIPdfSplitter")
    End Sub

    ''' <summary>
    ''' Must keep writing PdfSplitter_SplitBy to "CheckSplitEvery" so ReadUIPdfSplitter finds it
    ''' again.
    ''' </summary>
    Public Sub SaveUIPdfSplitter()
10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("PdfSplitter", "CheckSplitEvery", PdfSplitter_SplitBy)

30:     WriteSettingToRegistry("PdfSplitter", "SplitInterval", PdfSplitter_SplitInterval)

40:     WriteSettingToRegistry("PdfSplitter", "SplitChoice", PdfSplitter_SplitChoice)

50:     WriteSettingToRegistry("PdfSplitter", "FolderLocation", PdfSplitter_FolderLocation)

60:     WriteSettingToRegistry("PdfSplitter", "Form_Width", PdfSplitter_Width)

70:     WriteSettingToRegistry("PdfSplitter", "Form_Height", PdfSplitter_Height)

80:     WriteSettingToRegistry("PdfSplitter", "WindowState", PdfSplitter_WindowState)

120:    Exit Sub
Err_Handler:
130:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIPdfSplitter")
    End Sub

    ''' <summary>
    ''' Reads position 0, an empty folder, the three integers 300, 100 and 200, and a 900 by 600
    ''' window with state 0 from section "InsertOfficeDocs".
    ''' </summary>
    Public Sub ReadUIInsertOfficeDocs()
10:     On Error GoTo Err_Handler

20:     InsertOfficeDocs_Position = ReadSettingFromRegistry("InsertOfficeDocs", "Position", "0")
30:     InsertOfficeDocs_Folder = ReadSettingFromRegistry("InsertOfficeDocs", "Folder", "")

40:     InsertOfficeDocs_FileNameWidth = ReadSettingFromRegistry("InsertOfficeDocs", "FileNameWidth", "300")
50:     InsertOfficeDocs_FileSize = ReadSettingFromRegistry("InsertOfficeDocs", "FileSize", "100")
60:     InsertOfficeDocs_ParentFolder = ReadSettingFromRegistry("InsertOfficeDocs", "ParentFolder", "200")

70:     InsertOfficeDocs_Form_Width = ReadSettingFromRegistry("InsertOfficeDocs", "Form_Width", "900")
80:     InsertOfficeDocs_Form_Height = ReadSettingFromRegistry("InsertOfficeDocs", "Form_Height", "600")
90:     InsertOfficeDocs_WindowState = ReadSettingFromRegistry("InsertOfficeDocs", "WindowState", "0")


100:    Exit Sub
Err_Handler:
110:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIInsertOfficeDocs")
    End Sub

    ''' <summary>
    ''' Writes the eight InsertOfficeDocs keys in reading order.
    ''' </summary>
    Public Sub SaveUIInsertOfficeDocs()
10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("InsertOfficeDocs", "Position", InsertOfficeDocs_Position)
30:     WriteSettingToRegistry("InsertOfficeDocs", "Folder", InsertOfficeDocs_Folder)

40:     WriteSettingToRegistry("InsertOfficeDocs", "FileNameWidth", InsertOfficeDocs_FileNameWidth)
50:     WriteSettingToRegistry("InsertOfficeDocs", "FileSize", InsertOfficeDocs_FileSize)
60:     WriteSettingToRegistry("InsertOfficeDocs", "ParentFolder", InsertOfficeDocs_ParentFolder)

70:     WriteSettingToRegistry("InsertOfficeDocs", "Form_Width", InsertOfficeDocs_Form_Width)
80:     WriteSettingToRegistry("InsertOfficeDocs", "Form_Height", InsertOfficeDocs_Form_Height)
90:     WriteSettingToRegistry("InsertOfficeDocs", "WindowState", InsertOfficeDocs_WindowState)

100:    Exit Sub
Err_Handler:
110:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIPdfInsertOfficeDocs")
    End Sub

    ''' <summary>
    ''' Worked case: on a fresh setup InsertPageNumber_intAddPageNumber is 0 from its initializer,
    ''' becomes 1 here from the default "1", and SaveUIInsertPageNumber then stores 1.
    ''' </summary>
    Public Sub ReadUIInsertPageNumber()
10:     On Error GoTo Err_Handler

180:    InsertPageNumber_intAddPageNumber = ReadSettingFromRegistry("InsertPageNumber", "intAddPageNumber", "1")
190:    InsertPageNumber_intPageNumberLocation = ReadSettingFromRegistry("InsertPageNumber", "intPageNumberLocation", "0")

270:    Exit Sub
Err_Handler:
280:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIInsertPageNumber")
    End Sub

    ''' <summary>
    ''' Writes the two page-number integers under their int-prefixed key names.
    ''' </summary>
    Public Sub SaveUIInsertPageNumber()
10:     On Error GoTo Err_Handler

130:    WriteSettingToRegistry("InsertPageNumber", "intAddPageNumber", InsertPageNumber_intAddPageNumber)
140:    WriteSettingToRegistry("InsertPageNumber", "intPageNumberLocation", InsertPageNumber_intPageNumberLocation)

220:    Exit Sub
Err_Handler:
230:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIPdfInsertPageNumber")
    End Sub


    ''' <summary>
    ''' Reads five integers from section "InsertPageFromUrl"; with nothing stored the width is 1024
    ''' and the size, orientation, height and position are 0.
    ''' </summary>
    Public Sub ReadUIInsertPageFromUrl()
10:     On Error GoTo Err_Handler

220:    InsertPageFromUrl_intPageSize = ReadSettingFromRegistry("InsertPageFromUrl", "intPageSize", "0")

230:    InsertPageFromUrl_intPageOrientation = ReadSettingFromRegistry("InsertPageFromUrl", "intPageOrientation", "0")

240:    InsertPageFromUrl_intPageWidth = ReadSettingFromRegistry("InsertPageFromUrl", "intPageWidth", "1024")

250:    InsertPageFromUrl_intPageHeight = ReadSettingFromRegistry("InsertPageFromUrl", "intPageHeight", "0")

260:    InsertPageFromUrl_InsertUrlPageAtPosition = ReadSettingFromRegistry("InsertPageFromUrl", "InsertUrlPageAtPosition", "0")

270:    Exit Sub
Err_Handler:
280:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.ReadUIInsertPageFromUrl")
    End Sub

    ''' <summary>
    ''' Writes the five InsertPageFromUrl keys read by ReadUIInsertPageFromUrl.
    ''' </summary>
    Public Sub SaveUIInsertPagefromUrl()
10:     On Error GoTo Err_Handler

170:    WriteSettingToRegistry("InsertPageFromUrl", "intPageSize", InsertPageFromUrl_intPageSize)

180:    WriteSettingToRegistry("InsertPageFromUrl", "intPageOrientation", InsertPageFromUrl_intPageOrientation)

190:    WriteSettingToRegistry("InsertPageFromUrl", "intPageWidth", InsertPageFromUrl_intPageWidth)

200:    WriteSettingToRegistry("InsertPageFromUrl", "intPageHeight", InsertPageFromUrl_intPageHeight)

210:    WriteSettingToRegistry("InsertPageFromUrl", "InsertUrlPageAtPosition", InsertPageFromUrl_InsertUrlPageAtPosition)

220:    Exit Sub
Err_Handler:
230:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cUISettings.SaveUIPdfInsertPagefromUrl")
    End Sub


    ''' <summary>
    ''' Reads from the "PdfPrinter" section. Print_CloseDialogBox defaults to 1, the other numbers to
    ''' 0 (Print_Copies is the index of the copies list, so 0 is one copy), and Print_Printer to an
    ''' empty string.
    ''' </summary>
    Public Sub ReadPrinterSettings()

10:     On Error GoTo Err_Handler

20:     Print_Printer = ReadSettingFromRegistry("PdfPrinter", "Print_Printer", "")

30:     Print_Grayscale = ReadSettingFromRegistry("PdfPrinter", "Print_Grayscale", "0")

40:     Print_BothSidesOfPaper = ReadSettingFromRegistry("PdfPrinter", "Print_BothSidesOfPaper", "0")

50:     Print_Copies = ReadSettingFromRegistry("PdfPrinter", "Print_Copies", "0")

60:     Print_Collate = ReadSettingFromRegistry("PdfPrinter", "Print_Collate", "0")

70:     Print_Range = ReadSettingFromRegistry("PdfPrinter", "Print_Range", "0")

80:     Print_Orientation = ReadSettingFromRegistry("PdfPrinter", "Print_Orientation", "0")

90:     Print_PaperSize = ReadSettingFromRegistry("PdfPrinter", "Print_PaperSize", "0")

100:    Print_CloseDialogBox = ReadSettingFromRegistry("PdfPrinter", "Print_CloseDialogBox", "1")

110:    Print_Form_Width = ReadSettingFromRegistry("PdfPrinter", "Form_Width", "800")

120:    Print_Form_Height = ReadSettingFromRegistry("PdfPrinter", "Form_Height", "600")

130:    Print_WindowState = ReadSettingFromRegistry("PdfPrinter", "WindowState", "0")

140:    Exit Sub

' Reached only on an error; fields read before the failing line keep their new values and the rest
' keep their old ones.
Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.ReadPrinterSettings")

    End Sub

    ''' <summary>
    ''' Writes the twelve printer values; Print_Printer is the only string among them, and the size
    ''' and state fields use the short keys "Form_Width", "Form_Height" and "WindowState".
    ''' </summary>
    Public Sub SavePrinterSettings()

10:     On Error GoTo Err_Handler

20:     WriteSettingToRegistry("PdfPrinter", "Print_Printer", Print_Printer)

30:     WriteSettingToRegistry("PdfPrinter", "Print_Grayscale", Print_Grayscale)

40:     WriteSettingToRegistry("PdfPrinter", "Print_BothSidesOfPaper", Print_BothSidesOfPaper)

50:     WriteSettingToRegistry("PdfPrinter", "Print_Copies", Print_Copies)

60:     WriteSettingToRegistry("PdfPrinter", "Print_Collate", Print_Collate)

70:     WriteSettingToRegistry("PdfPrinter", "Print_Range", Print_Range)

80:     WriteSettingToRegistry("PdfPrinter", "Print_Orientation", Print_Orientation)

90:     WriteSettingToRegistry("PdfPrinter", "Print_PaperSize", Print_PaperSize)

100:    WriteSettingToRegistry("PdfPrinter", "Print_CloseDialogBox", Print_CloseDialogBox)

110:    WriteSettingToRegistry("PdfPrinter", "Form_Width", Print_Form_Width)

120:    WriteSettingToRegistry("PdfPrinter", "Form_Height", Print_Form_Height)

130:    WriteSettingToRegistry("PdfPrinter", "WindowState", Print_WindowState)

140:    Exit Sub

Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.SavePrinterSettings")

    End Sub

    ''' <summary>
    ''' Called only by ReadUISingleFile, ReadUIZipFile, ReadUITiffFile and ReadUIMultipleFiles, so
    ''' the shared watermark, security and Bates values are reloaded by whichever of those runs.
    ''' Watermark text is stored as one string and split on vbCrLf into lines, so the property
    ''' receives an array.
    ''' </summary>
    Private Sub ReadUICommon()

10:     On Error GoTo Err_Handler

        ' A new object replaces the old one before reading, so any property not read below takes
        ' the constructor's value instead of keeping what was set earlier.
        PDFWatermark = New cWatermark

20:     With PDFWatermark

30:         .WatermarkType = ReadSettingFromRegistry("Watermark", "WatermarkType", "0")

40:         .FontName = ReadSettingFromRegistry("Watermark", "FontName", "Helvetica")

50:         .blnBold = ReadSettingFromRegistry("Watermark", "blnBold", "0")

60:         .blnItalics = ReadSettingFromRegistry("Watermark", "blnItalics", "0")

70:         .intFontColor = ReadSettingFromRegistry("Watermark", "intFontColor", "0")

80:         .watermarkFontOpacity = ReadSettingFromRegistry("Watermark", "watermarkFontOpacity", "40")

90:         .watermarkFontSize = ReadSettingFromRegistry("Watermark", "watermarkFontSize", "60")

100:        .WatermarkImagePath = ReadSettingFromRegistry("Watermark", "WatermarkImagePath", "")

110:        .watermarkRotation = ReadSettingFromRegistry("Watermark", "watermarkRotation", "0")

120:        .watermarkText = Split(ReadSettingFromRegistry("Watermark", "watermarkText", ""), vbCrLf)
130:    End With

        ' The two passwords are read as stored text and passed through UnprotectSetting before
        ' they reach the object; the flags beside them default to "0".
        PDFSecurity = New cSecurity

140:    With PDFSecurity

150:        .blnOpenPassword = ReadSettingFromRegistry("Security", "blnOpenPassword", "0")

160:        .strOpenPassword = UnprotectSetting(ReadSettingFromRegistry("Security", "strOpenPassword", ""))

170:        .blnPermissionsPassword = ReadSettingFromRegistry("Security", "blnPermissionsPassword", "0")

180:        .strPermissionsPassword = UnprotectSetting(ReadSettingFromRegistry("Security", "strPermissionsPassword", ""))

190:        .blnAllowAccessibility = ReadSettingFromRegistry("Security", "blnAllowAccessibility", "0")

200:        .blnAllowAnnotation = ReadSettingFromRegistry("Security", "blnAllowAnnotation", "0")

210:        .blnAllowAssembly = ReadSettingFromRegistry("Security", "blnAllowAssembly", "0")

220:        .blnAllowChanges = ReadSettingFromRegistry("Security", "blnAllowChanges", "0")

230:        .blnAllowCopy = ReadSettingFromRegistry("Security", "blnAllowCopy", "0")

240:        .blnAllowFormFilling = ReadSettingFromRegistry("Security", "blnAllowFormFilling", "0")

250:        .blnAllowPrinting = ReadSettingFromRegistry("Security", "blnAllowPrinting", "0")

260:        .blnAllowQualityPrint = ReadSettingFromRegistry("Security", "blnAllowQualityPrint", "0")

270:    End With

        ' Bates defaults when nothing is stored: 4 digits, start at 1, Helvetica at size 10, color
        ' 0, placement 0, and empty prefix and suffix.
        PDFBates = New cBate

280:    With PDFBates

290:        .batesDigits = ReadSettingFromRegistry("Bates", "batesDigits", "4")

300:        .FontName = ReadSettingFromRegistry("Bates", "FontName", "Helvetica")

310:        .batesStartAt = ReadSettingFromRegistry("Bates", "batesStartAt", "1")

320:        .batesPrefix = ReadSettingFromRegistry("Bates", "batesPrefix", "")

330:        .intFontColor = ReadSettingFromRegistry("Bates", "intFontColor", "0")

340:        .batesSuffix = ReadSettingFromRegistry("Bates", "batesSuffix", "")

350:        .batesFontSize = ReadSettingFromRegistry("Bates", "batesFontSize", "10")

360:        .batesPlacement = ReadSettingFromRegistry("Bates", "batesPlacement", "0")

370:    End With

380:    intShow_Output_Folder = ReadSettingFromRegistry("", "intShow_Output_Folder", "0")

390:    Exit Sub

' An error here ends ReadUICommon early: for example, a failed Security read leaves PDFSecurity as
' a new, partly filled object and PDFBates as the old one, and the calling reader then continues
' with its own keys.
Err_Handler:

400:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.ReadUICommon")

    End Sub

    ''' <summary>
    ''' Called only by the four output-option savers, so saving any one of them also overwrites the
    ''' watermark, security and Bates settings that the other three read.
    ''' </summary>
    Private Sub SaveUICommon()

10:     On Error GoTo Err_Handler

        ' Writes the watermark only when the object exists. Text lines are joined with vbCrLf to
        ' match the Split in ReadUICommon: lines {"A", "B"} are stored as "A" & vbCrLf & "B" and
        ' read back as the same two lines, while a line that itself holds vbCrLf comes back as
        ' two.
        If PDFWatermark IsNot Nothing Then

20:         With PDFWatermark

30:             WriteSettingToRegistry("Watermark", "WatermarkType", .WatermarkType)

40:             WriteSettingToRegistry("Watermark", "FontName", .FontName)

50:             WriteSettingToRegistry("Watermark", "blnBold", CInt(.blnBold))

60:             WriteSettingToRegistry("Watermark", "blnItalics", CInt(.blnItalics))

70:             WriteSettingToRegistry("Watermark", "intFontColor", .intFontColor)

80:             WriteSettingToRegistry("Watermark", "watermarkFontOpacity", .watermarkFontOpacity)

90:             WriteSettingToRegistry("Watermark", "watermarkFontSize", .watermarkFontSize)

100:            WriteSettingToRegistry("Watermark", "WatermarkImagePath", .WatermarkImagePath)

110:            WriteSettingToRegistry("Watermark", "watermarkRotation", .watermarkRotation)

120:            WriteSettingToRegistry("Watermark", "watermarkText", String.Join(vbCrLf, .watermarkText))

130:        End With

        End If

        ' Flags are passed through CInt before writing, so a Boolean is stored as -1 for True and
        ' 0 for False; the passwords go through ProtectSetting, the counterpart of
        ' UnprotectSetting on the read side.
        If PDFSecurity IsNot Nothing Then

140:        With PDFSecurity

150:            WriteSettingToRegistry("Security", "blnOpenPassword", CInt(.blnOpenPassword))

160:            WriteSettingToRegistry("Security", "strOpenPassword", ProtectSetting(.strOpenPassword))

170:            WriteSettingToRegistry("Security", "blnPermissionsPassword", CInt(.blnPermissionsPassword))

180:            WriteSettingToRegistry("Security", "strPermissionsPassword", ProtectSetting(.strPermissionsPassword))

190:            WriteSettingToRegistry("Security", "blnAllowAccessibility", CInt(.blnAllowAccessibility))

200:            WriteSettingToRegistry("Security", "blnAllowAnnotation", CInt(.blnAllowAnnotation))

210:            WriteSettingToRegistry("Security", "blnAllowAssembly", CInt(.blnAllowAssembly))

220:            WriteSettingToRegistry("Security", "blnAllowChanges", CInt(.blnAllowChanges))

230:            WriteSettingToRegistry("Security", "blnAllowCopy", CInt(.blnAllowCopy))

240:            WriteSettingToRegistry("Security", "blnAllowFormFilling", CInt(.blnAllowFormFilling))

250:            WriteSettingToRegistry("Security", "blnAllowPrinting", CInt(.blnAllowPrinting))

260:            WriteSettingToRegistry("Security", "blnAllowQualityPrint", CInt(.blnAllowQualityPrint))

270:        End With

        End If

        ' When a section's object is Nothing, its stored keys are left as they were;
        ' intShow_Output_Folder is written after these checks whatever their outcome.
        If PDFBates IsNot Nothing Then

280:        With PDFBates

290:            WriteSettingToRegistry("Bates", "batesDigits", .batesDigits)

300:            WriteSettingToRegistry("Bates", "FontName", .FontName)

310:            WriteSettingToRegistry("Bates", "batesStartAt", .batesStartAt)

320:            WriteSettingToRegistry("Bates", "batesPrefix", .batesPrefix)

330:            WriteSettingToRegistry("Bates", "intFontColor", .intFontColor)

340:            WriteSettingToRegistry("Bates", "batesSuffix", .batesSuffix)

350:            WriteSettingToRegistry("Bates", "batesFontSize", .batesFontSize)

360:            WriteSettingToRegistry("Bates", "batesPlacement", .batesPlacement)

370:        End With

        End If

380:    WriteSettingToRegistry("", "intShow_Output_Folder", intShow_Output_Folder)

390:    Exit Sub

' A failure here leaves the sections before it saved and those after it unsaved; the calling saver
' then goes on to write its own keys.
Err_Handler:

400:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.SaveUICommon")

    End Sub

    ''' <summary>
    ''' ReadUICommon runs first and handles its own errors, so the two SingleFile keys are still
    ''' read even if a shared value failed to load.
    ''' </summary>
    Public Sub ReadUISingleFile()

10:     On Error GoTo Err_Handler

20:     ReadUICommon()

30:     SingleFile_Choice = ReadSettingFromRegistry("SingleFile", "SingleFile_Choice", "0")

40:     SingleFile_CustomFolder = ReadSettingFromRegistry("SingleFile", "SingleFile_CustomFolder", "")

140:    Exit Sub

' Reached only when one of the two SingleFile reads fails; the shared objects loaded by
' ReadUICommon keep their new values.
Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.ReadUISingleFile")

    End Sub

    ''' <summary>
    ''' Saves the shared sections through SaveUICommon before the two SingleFile keys.
    ''' </summary>
    Public Sub SaveUISingleFile()

10:     On Error GoTo Err_Handler

20:     SaveUICommon()

30:     WriteSettingToRegistry("SingleFile", "SingleFile_Choice", SingleFile_Choice)

40:     WriteSettingToRegistry("SingleFile", "SingleFile_CustomFolder", SingleFile_CustomFolder)

140:    Exit Sub

Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.SaveUISingleFile")

    End Sub

    ''' <summary>
    ''' Same sequence as ReadUISingleFile, with section "ZipFile": shared values first, then the
    ''' choice defaulting to 0 and an empty folder.
    ''' </summary>
    Public Sub ReadUIZipFile()

10:     On Error GoTo Err_Handler

20:     ReadUICommon()

30:     ZipFile_Choice = ReadSettingFromRegistry("ZipFile", "ZipFile_Choice", "0")

40:     ZipFile_CustomFolder = ReadSettingFromRegistry("ZipFile", "ZipFile_CustomFolder", "")

140:    Exit Sub

Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.ReadUIZipFile")

    End Sub

    ''' <summary>
    ''' Writes the shared sections, then ZipFile_Choice and ZipFile_CustomFolder.
    ''' </summary>
    Public Sub SaveUIZipFile()

10:     On Error GoTo Err_Handler

20:     SaveUICommon()

30:     WriteSettingToRegistry("ZipFile", "ZipFile_Choice", ZipFile_Choice)

40:     WriteSettingToRegistry("ZipFile", "ZipFile_CustomFolder", ZipFile_CustomFolder)

140:    Exit Sub

Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.SavePrinterSettings")

    End Sub

    ''' <summary>
    ''' Reloads the shared objects and then the two TiffFile keys, replacing any PDFWatermark,
    ''' PDFSecurity and PDFBates objects loaded by an earlier reader.
    ''' </summary>
    Public Sub ReadUITiffFile()

10:     On Error GoTo Err_Handler

20:     ReadUICommon()

30:     TiffFile_Choice = ReadSettingFromRegistry("TiffFile", "TiffFile_Choice", "0")

40:     TiffFile_CustomFolder = ReadSettingFromRegistry("TiffFile", "TiffFile_CustomFolder", "")

140:    Exit Sub

Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.ReadUITiffFile")

    End Sub

    ''' <summary>
    ''' Writes the shared sections and then the two TiffFile keys.
    ''' </summary>
    Public Sub SaveUITiffFile()

10:     On Error GoTo Err_Handler

20:     SaveUICommon()

30:     WriteSettingToRegistry("TiffFile", "TiffFile_Choice", TiffFile_Choice)

40:     WriteSettingToRegistry("TiffFile", "TiffFile_CustomFolder", TiffFile_CustomFolder)

140:    Exit Sub

Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.SaveUITiffFile")

    End Sub

    ''' <summary>
    ''' After the shared values, reads eleven keys from section "MultipleFiles", including the
    ''' unprefixed Form_Width and Form_Height (800 by 600) and the two empty-by-default sorting
    ''' strings.
    ''' </summary>
    Public Sub ReadUIMultipleFiles()

10:     On Error GoTo Err_Handler

20:     ReadUICommon()

        '==========Multiple Files tab==========
30:     MultipleFiles_Choice = ReadSettingFromRegistry("MultipleFiles", "MultipleFiles_Choice", "0")

40:     MultipleFiles_MergedDocName = ReadSettingFromRegistry("MultipleFiles", "MultipleFiles_MergedDocName", "MergedDocuments.pdf")

50:     MultipleFiles_CustomFolder = ReadSettingFromRegistry("MultipleFiles", "MultipleFiles_CustomFolder", "")

60:     MultipleFiles_Col_Name = ReadSettingFromRegistry("MultipleFiles", "MultipleFiles_Col_Name", "200")

70:     MultipleFiles_Col_Folder = ReadSettingFromRegistry("MultipleFiles", "MultipleFiles_Col_Folder", "200")

80:     MultipleFiles_Col_Size = ReadSettingFromRegistry("MultipleFiles", "MultipleFiles_Col_Size", "100")

90:     MultipleFiles_Col_Modified = ReadSettingFromRegistry("MultipleFiles", "MultipleFiles_Col_Modified", "200")

100:    Form_Width = ReadSettingFromRegistry("MultipleFiles", "Form_Width", "800")

110:    Form_Height = ReadSettingFromRegistry("MultipleFiles", "Form_Height", "600")

120:    SortingColumnName = ReadSettingFromRegistry("MultipleFiles", "SortingColumnName", "")

130:    SortingColumnOrder = ReadSettingFromRegistry("MultipleFiles", "SortingColumnOrder", "")

140:    Exit Sub

' Fields read before a failing line keep their new values; the sorting strings are the last to be
' read, so they are the first to be skipped.
Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.ReadUIMultipleFiles")

    End Sub

    ''' <summary>
    ''' Writes the eleven MultipleFiles keys under the names ReadUIMultipleFiles uses, after the
    ''' shared sections; each key is written on its own, so the order of these calls does not change
    ''' what is stored.
    ''' </summary>
    Public Sub SaveUIMultipleFiles()

10:     On Error GoTo Err_Handler

20:     SaveUICommon()

30:     WriteSettingToRegistry("MultipleFiles", "MultipleFiles_Choice", MultipleFiles_Choice)

40:     WriteSettingToRegistry("MultipleFiles", "MultipleFiles_MergedDocName", MultipleFiles_MergedDocName)

50:     WriteSettingToRegistry("MultipleFiles", "MultipleFiles_CustomFolder", MultipleFiles_CustomFolder)

60:     WriteSettingToRegistry("MultipleFiles", "MultipleFiles_Col_Name", MultipleFiles_Col_Name)

70:     WriteSettingToRegistry("MultipleFiles", "MultipleFiles_Col_Folder", MultipleFiles_Col_Folder)

80:     WriteSettingToRegistry("MultipleFiles", "MultipleFiles_Col_Size", MultipleFiles_Col_Size)

90:     WriteSettingToRegistry("MultipleFiles", "MultipleFiles_Col_Modified", MultipleFiles_Col_Modified)

100:    WriteSettingToRegistry("MultipleFiles", "Form_Width", Form_Width)

110:    WriteSettingToRegistry("MultipleFiles", "Form_Height", Form_Height)

120:    WriteSettingToRegistry("MultipleFiles", "SortingColumnName", SortingColumnName)

130:    WriteSettingToRegistry("MultipleFiles", "SortingColumnOrder", SortingColumnOrder)

140:    Exit Sub

' Reports the failing label for SaveUIMultipleFiles; labels 20 to 130 map one-to-one onto the
' calls above.
Err_Handler:

150:    subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "cuiSettings.SaveUIMultipleFiles")

    End Sub

End Class
