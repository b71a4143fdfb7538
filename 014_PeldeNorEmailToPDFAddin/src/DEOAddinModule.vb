' Declares the state of an Add-in Express module for Outlook that is exposed to COM. The Guid and
' ProgId attributes, resolved through the InteropServices import, fix the class identifier and the
' string name COM uses to locate and create the class, so changing either changes the add-in's
' registered identity. Most fields are ribbon objects (tabs, groups, split buttons, menus, buttons
' and separators), plus two ImageLists and one ribbon context menu. Each of these is WithEvents so
' that Handles clauses in the class can bind to it. The remaining fields hold
' OutlookItemEventsClass instances, some in a string-keyed dictionary and one standalone, and a
' late-bound inline compose item. No field here has an initializer, so each is Nothing until
' assigned, and calling a member through one before then throws NullReferenceException.
Imports AddinExpress.MSO
Imports PeldeNor.EmailToPDFHelper
Imports System.Runtime.InteropServices

<Guid("215DB574-23B7-4AAB-92CE-9FAEDB9E2A98")> _
<ProgId("DocumentExporterAddin.AddinModule")> _
Partial Public Class DEOAddinModule
    Inherits ADXAddinModule

    ''' <summary>
    ''' No initializer is given here, so this stays Nothing until some code assigns it. Keys are
    ''' Strings: Dictionary.Add throws on a duplicate key, the indexer throws on a missing key, and
    ''' a Nothing key throws on both.
    ''' </summary>
    Private dicOutlookItemEvents As Dictionary(Of String, OutlookItemEventsClass)

    ''' <summary>
    ''' This is a single instance kept apart from the entries in dicOutlookItemEvents. Replacing or
    ''' clearing it leaves the dictionary entries untouched.
    ''' </summary>
    Private outlookItemEvents As OutlookItemEventsClass

    ''' <summary>
    ''' Typed as Object, so any member call on it is late-bound and compiles only with Option Strict
    ''' Off. Holding the reference keeps the object alive until the field is set back to Nothing.
    ''' </summary>
    Private ouiInlineComposeItem As Object


    ''' <summary>
    ''' As a WithEvents field, assigning a new object detaches the Handles-bound handlers from the
    ''' old object and attaches them to the new one. Assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents adxOutlookEvents As AddinExpress.MSO.ADXOutlookAppEvents
    ''' <summary>
    ''' Every control below is Friend WithEvents, so any code in the assembly can reach it. Its
    ''' Handles clauses follow whatever object the field holds at the time, and replacing a field
    ''' rewires those handlers.
    ''' </summary>
    Friend WithEvents objExplorerRibbonTab As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents objExplorerRibbonTabGroup As AddinExpress.MSO.ADXRibbonGroup
    ''' <summary>
    ''' cmdSaveAsPDF is an ADXRibbonSplitButton, but the like-named cmdSaveAsPDF_C and
    ''' cmdSaveAsPDF_F further down are ADXRibbonMenu objects. A Handles clause that names an event
    ''' the menu type lacks therefore compiles against this field but not against those two.
    ''' </summary>
    Friend WithEvents cmdSaveAsPDF As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents dnExportPopupMenu As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdSaveAsSeparatePDFs As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAttachmentsIntoOnePDF As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDF As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents sepExport1 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdCombineSelectedItemsIntoOnePDF As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardAsPDF As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents dnForwardPopupMenu As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdForwardAsSeparatePDFs As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAttachmentsIntoOnePDF As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAllIntoOnePDF As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents sepForward1 As AddinExpress.MSO.ADXRibbonMenuSeparator
    ''' <summary>
    ''' This class uses two separator types: ADXRibbonSeparator, as here and in the other
    ''' cmdRibbon...Sep and AdxRibbonSeparator fields, and ADXRibbonMenuSeparator, as in sepExport1
    ''' and the AdxContextSep fields. When adding a separator, match the type already used by its
    ''' neighbours of the same kind.
    ''' </summary>
    Friend WithEvents cmdRibbonMailSep1 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents cmdAddAsPdfPages As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdRibbonMailSep2 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents cmdAutomaticExport As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdSettings As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdRibbonMailSep3 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents dnHelpPopup As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdHelpPDF As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdRegisterRibbon As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdPurchaseNowRibbon As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdVideoTourRibbon As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdProductPageRibbon As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdAboutRibbon As AddinExpress.MSO.ADXRibbonButton
    ''' <summary>
    ''' ImageList holds the bitmaps that the ribbon controls can refer to. Removing or reordering
    ''' its images changes what an index-based reference resolves to.
    ''' </summary>
    Friend WithEvents ilRibbons16 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Each ImageList has its own index space. Index 3 in ilRibbons16 and index 3 in ilRibbons32
    ''' are unrelated unless the two lists are kept in the same order, so adding an image to only
    ''' one list shifts that list alone.
    ''' </summary>
    Friend WithEvents ilRibbons32 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' This is a second ADXRibbonTab with its own group field. It is a separate object from
    ''' objExplorerRibbonTab, so properties or handlers set on one tab do not carry over to the
    ''' other.
    ''' </summary>
    Friend WithEvents DEORibbonInspectorTab As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents DEORibbonInspectorTabGroup As AddinExpress.MSO.ADXRibbonGroup
    ''' <summary>
    ''' cmdSaveAsPDF_I and cmdForwardAsPDF_I share the split-button type of cmdSaveAsPDF and
    ''' cmdForwardAsPDF. One handler can therefore list the same event of both fields in a single
    ''' Handles clause and use sender to tell which one fired. Removing either field breaks any
    ''' clause that names it at compile time.
    ''' </summary>
    Friend WithEvents cmdSaveAsPDF_I As AddinExpress.MSO.ADXRibbonSplitButton
    ''' <summary>
    ''' AdxRibbonMenu4 and AdxRibbonMenu5 are declared before AdxRibbonMenu1, and no 2 or 3 exists
    ''' here, so the number neither gives an order nor counts the menus.
    ''' </summary>
    Friend WithEvents AdxRibbonMenu4 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdForwardAsPDF_I As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents AdxRibbonMenu5 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdRibbonInspectorSep1 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents cmdAddAsPdfPages_I As AddinExpress.MSO.ADXRibbonButton
    ''' <summary>
    ''' Despite its name, this is declared as ADXRibbonTab, the same type as the other tabs, and not
    ''' as the ADXRibbonContextMenu type used by objExplorerContext.
    ''' </summary>
    Friend WithEvents objExplorerAttachmentsContext As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents objExplorerAttachmentsGroup As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents cmdSaveAsSeparatePDFs_E As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAttachmentsIntoOnePDF_E As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDF_E As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdSaveAsSeparatePDFs_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAttachmentsIntoOnePDF_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDF_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardAsSeparatePDFs_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAttachmentsIntoOnePDF_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAllIntoOnePDF_I As AddinExpress.MSO.ADXRibbonButton
    ''' <summary>
    ''' ADXRibbonContextMenu adds its controls to an existing Outlook context menu. Buttons placed
    ''' under it are separate objects from the tab buttons of the same name stem, so each needs its
    ''' own handler wiring.
    ''' </summary>
    Friend WithEvents objExplorerContext As AddinExpress.MSO.ADXRibbonContextMenu
    ''' <summary>
    ''' Like cmdForwardAsPDF_C below, this is an ADXRibbonMenu, while the fields with the same stem
    ''' and no suffix are split buttons. Code that treats all fields of one stem alike has to allow
    ''' for both types.
    ''' </summary>
    Friend WithEvents cmdSaveAsPDF_C As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdSaveAsSeparatePDFs_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAttachmentsIntoOnePDF_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDF_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxContextSep1 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdForwardAsPDF_C As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdForwardAsSeparatePDFs_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAttachmentsIntoOnePDF_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAllIntoOnePDF_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxContextSep2 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdAddAsPdfPages_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxContextSep0 As AddinExpress.MSO.ADXRibbonMenuSeparator
    ''' <summary>
    ''' Each of the five split buttons in this class (cmdSaveAsPDF, cmdForwardAsPDF, cmdSaveAsPDF_I,
    ''' cmdForwardAsPDF_I and this one) is declared directly before an ADXRibbonMenu field. When
    ''' removing a split button, check the menu that follows it.
    ''' </summary>
    Friend WithEvents dnExportPopupAttachments1 As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents AdxRibbonMenu1 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdCheckNewVersion As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxContextSep3 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents sepExport2 As AddinExpress.MSO.ADXRibbonMenuSeparator
    ''' <summary>
    ''' This name and the one after it differ from cmdCombineAttachmentsIntoOnePDF and
    ''' cmdCombineAllIntoOnePDF only by a trailing A, but they are separate objects. A text search
    ''' on the shorter name also matches the longer one, so check each hit when renaming.
    ''' </summary>
    Friend WithEvents cmdCombineAttachmentsIntoOnePDFA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDFA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator1 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdCombineAttachmentsIntoOnePDF_IA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDF_IA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxContextSep4 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdCombineAttachmentsIntoOnePDF_CA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDF_CA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator5 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents kb6 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb7 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb8 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb9 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb10 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator2 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents AdxRibbonMenuSeparator4 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdCombineSelectedItemsIntoOnePDFA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineSelectedItemsIntoOnePDFA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAttachmentsIntoOnePDFA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAllIntoOnePDFA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents sepForward3 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents AdxRibbonMenuSeparator3 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdForwardCombineAttachmentsIntoOnePDF_CA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAllIntoOnePDF_CA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator7 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdForwardCombineAttachmentsIntoOnePDF_IA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineAllIntoOnePDF_IA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineSelectedItemsIntoOnePDF_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineSelectedItemsIntoOnePDF_CA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineSelectedItemsIntoOnePDF_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineSelectedItemsIntoOnePDF_CA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator6 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents AdxRibbonMenuSeparator12 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents AdxRibbonMenuSeparator9 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents kb11 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb12 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb1 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineEmailsIntoPdfPortfolio As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineSelectedItemsIntoPdfPortfolio As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineEmailsIntoPdfPortfolio_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardCombineSelectedItemsIntoPdfPortfolio_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb13 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator13 As AddinExpress.MSO.ADXRibbonMenuSeparator
    ''' <summary>
    ''' Like cmdSaveAsPDF_C, this is an ADXRibbonMenu. The buttons after it repeat other stems with
    ''' an _F suffix, except cmdSaveAsPDFPortfolio_F, which has no counterpart under any other
    ''' suffix in this class.
    ''' </summary>
    Friend WithEvents cmdSaveAsPDF_F As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdSaveAsPDFPortfolio_F As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdSaveAsSeparatePDFs_F As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents sep_folder_1 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdCombineAttachmentsIntoOnePDF_F As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDF_F As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents sep_folder_2 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdCombineSelectedItemsIntoOnePDF_F As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineEmailsIntoPdfPortfolio_F As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb14 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdCombineSelectedItemsIntoOnePDF_FA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents sep_folder_3 As AddinExpress.MSO.ADXRibbonMenuSeparator
    ''' <summary>
    ''' These five fields share one stem and are declared together, while most other stems have
    ''' their variants spread through the class. All five are distinct objects, so a change applied
    ''' to one must be repeated on the others.
    ''' </summary>
    Friend WithEvents cmdSaveAsPdfOriginalAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdSaveAsPdfOriginalAttachments_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdSaveAsPdfOriginalAttachments_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdSaveAsPdfOriginalAttachments_E As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdSaveAsPdfOriginalAttachments_F As AddinExpress.MSO.ADXRibbonButton
    ''' <summary>
    ''' The three buttons after this menu are named with a cmdStickyPDFRibbon stem rather than
    ''' cmdEmbedPDF, so search for both stems when tracing this menu's buttons.
    ''' </summary>
    Friend WithEvents cmdEmbedPDF As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdStickyPDFRibbon_Individual As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdStickyPDFRibbon_MergedAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdStickyPDFRibbon_MergedEmailAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonSeparator1 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents AdxRibbonSeparator2 As AddinExpress.MSO.ADXRibbonSeparator
    ''' <summary>
    ''' Here the pattern above is reversed: the menu carries the StickyPDF stem and its following
    ''' buttons carry cmdEmbedInspectorPDF.
    ''' </summary>
    Friend WithEvents cmdStickyPDFRibbonMenuI As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdEmbedInspectorPDF_Individual As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdEmbedInspectorPDF_MergedAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdEmbedInspectorPDF_MergedEmailAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonSeparator3 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents dnEmbedPDFAttachments1 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdEmbedAttachmentsPDF_Individual As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdEmbedAttachmentsPDF_MergedAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdEmbedAttachmentsPDF_MergedEmailAttachments As AddinExpress.MSO.ADXRibbonButton
    ''' <summary>
    ''' This is the fourth ADXRibbonMenu, after cmdEmbedPDF, cmdStickyPDFRibbonMenuI and
    ''' dnEmbedPDFAttachments1, to be followed by three buttons ending in _Individual,
    ''' _MergedAttachments and _MergedEmailAttachments.
    ''' </summary>
    Friend WithEvents cmdEmbedPDFContext As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents cmdEmbedContextPDF_Individual As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdEmbedContextPDF_MergedAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdEmbedContextPDF_MergedEmailAttachments As AddinExpress.MSO.ADXRibbonButton
    ''' <summary>
    ''' The other AdxContextSep fields are numbered 0 through 4, so 44 does not continue that run.
    ''' </summary>
    Friend WithEvents AdxContextSep44 As AddinExpress.MSO.ADXRibbonMenuSeparator
    ''' <summary>
    ''' The AdxRibbonMenuSeparator numbers in this class are 1 to 7, then 9, 12, 13 and 14, so the
    ''' suffix does not count separators. A new field must avoid all of these numbers, because a
    ''' duplicate field name does not compile.
    ''' </summary>
    Friend WithEvents AdxRibbonMenuSeparator14 As AddinExpress.MSO.ADXRibbonMenuSeparator

    ''' <summary>
    ''' IContainer owns the components added to it. Disposing the container disposes every one of
    ''' them, so a component added here must not be disposed again separately.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
End Class
