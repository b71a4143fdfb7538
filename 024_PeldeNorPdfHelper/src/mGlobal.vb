' Shared, process-wide state and constants: the loaded settings object, an add-in flag, which of
' three application types is running, each type's plugin file name, the program's identity
' strings, the automation pipe name, the PDF export modes, a semicolon-separated filter of
' convertible extensions, and fixed output file names and extensions.
Imports System.IO

Public Module mGlobal
    'Global Settings
    Public objGlobalSettings As cSettings
    Public blnAddinMode As Boolean
    ''' <summary>
    ''' An unassigned AppType field holds 0, so it reads as Converter until set.
    ''' </summary>
    Public iAppType As AppType

    Public Enum AppType
        Converter = 0
        Editor = 1
        Studio = 2
    End Enum

    ''' <summary>
    ''' Each of the three plugin file names matches one AppType value.
    ''' </summary>
    Public Const ShellAppNameConverter As String = "PeldeNor.PdfConverterPlugin.dll"
    Public Const ShellAppNameEditor As String = "PeldeNor.PdfEditorPlugin.dll"
    Public Const ShellAppNameStudio As String = "PeldeNor.PdfStudioPlugin.dll"

    'App Variables
    Public APP_TITLE As String
    ''' <summary>
    ''' These identity strings are fields rather than constants, so they stay Nothing until
    ''' assigned.
    ''' </summary>
    Public APP_CODE As String
    Public HELPCHM As String
    Public TOOLBARNAME As String

    ''' <summary>
    ''' The pipe the PDF automation program listens on for the tools' messages.
    ''' </summary>
    Public Const PIPE_NAME As String = "PeldeNor.FPW"

    'Converstion Options
    Public Enum enPDFExportMode
        ''' <summary>
        ''' With None at -1, an unassigned export mode holds 0 and reads as IndividualPDF, not None.
        ''' </summary>
        None = -1
        IndividualPDF = 0
        MergeAll = 1
        Portfolio = 2
    End Enum

    'Supported files to be converted to PDF
    Public Const SUPPORTED_FILES_FILTER = "*.docx;*.docm;*.xml;*.doc;*.htm;*.html;*.mht;*.mhtml;*.dotx;*.dotm;*.dot;*.rtf;*.txt;*.odt;*.wpd;*.wps;*.pdf;*.log;*.vb;*.c;*.h;*.config;*.ini;*.css;*.xl;*.xlsx;*.xlsm;*.xlsb;*.xlam;*.xltx;*.xltm;*.xls;*.xlt;*.xla;*.xlm;*.xlw;*.odc;*.uxdc;*.ods;*.csv;*.prn;*.pptx;*.ppt;*.pptm;*.ppsx;*.pps;*.ppsm;*.potx;*.pot;*.potm;*.odp;*.bmp;*.cut;*.dds;*.ico;*.gif;*.jpg;*.jpeg;*.lbm;*.pcd;*.pcx;*.pic;*.png;*.psd;*.sgi;*.tga;*.tif;*.tiff;*.zip;*.eml;*.msg;*.j2k;*.jp2;*.jb2;*.jbig2;*.wmf;*.exr;*.hdr;*.iff;*.jng;*.ppm;*.pgm;*.pbm;*.pfm;*.ras;*.wbmp;*.xbm;*.xpm;*.mng;*.koa;*.raw;*.nef;*.nrw;*.cr2;*.crw;*.pef;*.arw;*.srw;*.sr2;*.orf;*.mrw;*.mdc;*.dcr;*.kdc;*.mos;*.erf;*.raf;*.3fr;*.dng;*.mef;*.rw2;*.x3f;*.srf;*.ari;*.bay;*.cri;*.cap;*.iiq;*.eip;*.dcs;*.drf;*.k25;*.fff;*.ptx;*.pxn;*.r3d;*.rwl;*.rwz;*.cs1;*.cxi;*.j6i"

    '-- File extensions
    Public Const CONST_MERGED_DOCUMENTS_TITLE As String = "MergedDocuments.pdf"
    Public Const CONST_PASSWORD_EXTENSION = ".PASSWORD"
    Public Const CONST_PDF_EXTENSION = ".pdf"
    Public Const CONST_TMP_EXTENSION = ".tmp"
    ''' <summary>
    ''' Equals CONST_PDF_EXTENSION followed by CONST_TMP_EXTENSION.
    ''' </summary>
    Public Const CONST_PDF_TMP_EXTENSION = ".pdf.tmp"

End Module

