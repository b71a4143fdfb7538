namespace SYTAREX.UI.Properties
{
    /// <summary>
    /// The library's images and texts (Resources.resx).
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("SYTAREX.UI.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap AlignmentButton => (global::System.Drawing.Bitmap)ResourceManager.GetObject("AlignmentButton");
        internal static global::System.Drawing.Bitmap animatedBars => (global::System.Drawing.Bitmap)ResourceManager.GetObject("animatedBars");
        internal static global::System.Drawing.Bitmap animatedCircle => (global::System.Drawing.Bitmap)ResourceManager.GetObject("animatedCircle");
        internal static global::System.Drawing.Bitmap animatedRing => (global::System.Drawing.Bitmap)ResourceManager.GetObject("animatedRing");
        internal static global::System.Drawing.Bitmap ArrowCombo => (global::System.Drawing.Bitmap)ResourceManager.GetObject("ArrowCombo");
        internal static global::System.Drawing.Bitmap ArrowDown => (global::System.Drawing.Bitmap)ResourceManager.GetObject("ArrowDown");
        internal static global::System.Drawing.Bitmap ArrowUpDown1 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("ArrowUpDown1");
        internal static global::System.Drawing.Bitmap BoxChecked => (global::System.Drawing.Bitmap)ResourceManager.GetObject("BoxChecked");
        internal static global::System.Drawing.Bitmap BoxUnChecked => (global::System.Drawing.Bitmap)ResourceManager.GetObject("BoxUnChecked");
        internal static global::System.Drawing.Bitmap BreadCrumbArrow => (global::System.Drawing.Bitmap)ResourceManager.GetObject("BreadCrumbArrow");
        internal static global::System.Drawing.Bitmap BreadCrumbBG => (global::System.Drawing.Bitmap)ResourceManager.GetObject("BreadCrumbBG");
        internal static global::System.Drawing.Bitmap BreadCrumbBGLight => (global::System.Drawing.Bitmap)ResourceManager.GetObject("BreadCrumbBGLight");
        internal static global::System.Drawing.Bitmap BreadCrumbBGSimple => (global::System.Drawing.Bitmap)ResourceManager.GetObject("BreadCrumbBGSimple");
        internal static global::System.Drawing.Bitmap BreadCrumbHome => (global::System.Drawing.Bitmap)ResourceManager.GetObject("BreadCrumbHome");
        internal static global::System.Drawing.Bitmap Busy => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Busy");
        internal static global::System.Drawing.Bitmap Calendar => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Calendar");
        internal static global::System.Drawing.Bitmap CalendarMove => (global::System.Drawing.Bitmap)ResourceManager.GetObject("CalendarMove");
        internal static string ChartColors => ResourceManager.GetString("ChartColors");
        internal static string ChartJSBundle => ResourceManager.GetString("ChartJSBundle");
        internal static global::System.Drawing.Bitmap CheckBoxChecked => (global::System.Drawing.Bitmap)ResourceManager.GetObject("CheckBoxChecked");
        internal static global::System.Drawing.Bitmap CheckBoxCheckedDown => (global::System.Drawing.Bitmap)ResourceManager.GetObject("CheckBoxCheckedDown");
        internal static global::System.Drawing.Bitmap CheckBoxCheckedOver => (global::System.Drawing.Bitmap)ResourceManager.GetObject("CheckBoxCheckedOver");
        internal static global::System.Drawing.Bitmap CheckBoxUnChecked => (global::System.Drawing.Bitmap)ResourceManager.GetObject("CheckBoxUnChecked");
        internal static global::System.Drawing.Bitmap CheckBoxUnCheckedDown => (global::System.Drawing.Bitmap)ResourceManager.GetObject("CheckBoxUnCheckedDown");
        internal static global::System.Drawing.Bitmap CheckBoxUnCheckedOver => (global::System.Drawing.Bitmap)ResourceManager.GetObject("CheckBoxUnCheckedOver");
        internal static global::System.Drawing.Bitmap ClearLog => (global::System.Drawing.Bitmap)ResourceManager.GetObject("ClearLog");
        internal static global::System.Drawing.Bitmap Download => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Download");
        internal static global::System.Drawing.Bitmap EditClear => (global::System.Drawing.Bitmap)ResourceManager.GetObject("EditClear");
        internal static global::System.Drawing.Bitmap EditCopy => (global::System.Drawing.Bitmap)ResourceManager.GetObject("EditCopy");
        internal static global::System.Drawing.Bitmap EditDelete => (global::System.Drawing.Bitmap)ResourceManager.GetObject("EditDelete");
        internal static global::System.Drawing.Bitmap eMail => (global::System.Drawing.Bitmap)ResourceManager.GetObject("eMail");
        internal static global::System.Drawing.Bitmap Excel => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Excel");
        internal static global::System.Drawing.Bitmap Favorite => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Favorite");
        internal static global::System.Drawing.Bitmap FileClose => (global::System.Drawing.Bitmap)ResourceManager.GetObject("FileClose");
        internal static global::System.Drawing.Bitmap FileMail => (global::System.Drawing.Bitmap)ResourceManager.GetObject("FileMail");
        internal static global::System.Drawing.Bitmap FilePageSetup => (global::System.Drawing.Bitmap)ResourceManager.GetObject("FilePageSetup");
        internal static global::System.Drawing.Bitmap FilePreview => (global::System.Drawing.Bitmap)ResourceManager.GetObject("FilePreview");
        internal static global::System.Drawing.Bitmap FilePrint => (global::System.Drawing.Bitmap)ResourceManager.GetObject("FilePrint");
        internal static global::System.Drawing.Bitmap FileSave => (global::System.Drawing.Bitmap)ResourceManager.GetObject("FileSave");
        internal static global::System.Drawing.Bitmap FilterClear => (global::System.Drawing.Bitmap)ResourceManager.GetObject("FilterClear");
        internal static global::System.Drawing.Bitmap GroupCaptionBar => (global::System.Drawing.Bitmap)ResourceManager.GetObject("GroupCaptionBar");
        internal static global::System.Drawing.Bitmap Hourglass => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Hourglass");
        internal static global::System.Drawing.Bitmap ImportImage => (global::System.Drawing.Bitmap)ResourceManager.GetObject("ImportImage");
        internal static string InfoTipTemplate => ResourceManager.GetString("InfoTipTemplate");
        internal static global::System.Drawing.Bitmap LockButton => (global::System.Drawing.Bitmap)ResourceManager.GetObject("LockButton");
        internal static global::System.Drawing.Bitmap MetalGroupBoxBG => (global::System.Drawing.Bitmap)ResourceManager.GetObject("MetalGroupBoxBG");
        internal static global::System.Drawing.Bitmap MetalSliderHandle4 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("MetalSliderHandle4");
        internal static global::System.Drawing.Bitmap NodeCollapsed => (global::System.Drawing.Bitmap)ResourceManager.GetObject("NodeCollapsed");
        internal static global::System.Drawing.Bitmap NodeCollapsedWhite => (global::System.Drawing.Bitmap)ResourceManager.GetObject("NodeCollapsedWhite");
        internal static global::System.Drawing.Bitmap NodeExpanded => (global::System.Drawing.Bitmap)ResourceManager.GetObject("NodeExpanded");
        internal static global::System.Drawing.Bitmap NodeExpandedWhite => (global::System.Drawing.Bitmap)ResourceManager.GetObject("NodeExpandedWhite");
        internal static string OperatorsXML => ResourceManager.GetString("OperatorsXML");
        internal static global::System.Drawing.Bitmap OrderBuilderAdd => (global::System.Drawing.Bitmap)ResourceManager.GetObject("OrderBuilderAdd");
        internal static global::System.Drawing.Bitmap OrderBuilderCombo => (global::System.Drawing.Bitmap)ResourceManager.GetObject("OrderBuilderCombo");
        internal static global::System.Drawing.Bitmap pdf => (global::System.Drawing.Bitmap)ResourceManager.GetObject("pdf");
        internal static global::System.Drawing.Bitmap Pencil => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Pencil");
        internal static global::System.Drawing.Bitmap PlasticDockBG => (global::System.Drawing.Bitmap)ResourceManager.GetObject("PlasticDockBG");
        internal static global::System.Drawing.Bitmap Recent => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Recent");
        internal static global::System.Drawing.Bitmap Refresh => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Refresh");
        internal static global::System.Drawing.Bitmap SendTo => (global::System.Drawing.Bitmap)ResourceManager.GetObject("SendTo");
        internal static global::System.Drawing.Bitmap SmallDeleteGrey => (global::System.Drawing.Bitmap)ResourceManager.GetObject("SmallDeleteGrey");
        internal static global::System.Drawing.Bitmap SMStyleColor => (global::System.Drawing.Bitmap)ResourceManager.GetObject("SMStyleColor");
        internal static global::System.Drawing.Bitmap SortArrowAsc => (global::System.Drawing.Bitmap)ResourceManager.GetObject("SortArrowAsc");
        internal static global::System.Drawing.Bitmap SortArrowDESC => (global::System.Drawing.Bitmap)ResourceManager.GetObject("SortArrowDESC");
        internal static global::System.Drawing.Bitmap SortArrowRemove => (global::System.Drawing.Bitmap)ResourceManager.GetObject("SortArrowRemove");
        internal static string Stylesheet => ResourceManager.GetString("Stylesheet");
        internal static global::System.Drawing.Bitmap ToolGroupMoreButton => (global::System.Drawing.Bitmap)ResourceManager.GetObject("ToolGroupMoreButton");
        internal static global::System.Drawing.Bitmap TransPat => (global::System.Drawing.Bitmap)ResourceManager.GetObject("TransPat");
        internal static string treeCSS => ResourceManager.GetString("treeCSS");
        internal static global::System.Drawing.Bitmap Warning => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Warning");
        internal static global::System.Drawing.Bitmap Word => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Word");
        internal static global::System.Drawing.Bitmap World => (global::System.Drawing.Bitmap)ResourceManager.GetObject("World");
    }
}
