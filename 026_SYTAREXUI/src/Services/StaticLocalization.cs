/*
 * Loads string tables from locale XML and applies them to forms, controls, tool strips, grids,
 * galleries and components that localize themselves. A locale's root element names a default
 * Locale. That default is loaded first, and the requested Locale then overwrites matching IDs, so
 * a missing translation falls back to the default. Text beginning with "$" is treated as a string
 * ID, and any other text passes through unchanged. StaticLocalization routes every call to one
 * shared instance and also holds global number and unit settings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SYTAREX.Extensions;
using SYTAREX.UI.Extensions;
using SYTAREX.Services;

namespace SYTAREX.UI.Services
{
    public static class StaticLocalization
    {
        /// <summary>
        /// One shared instance, so every static call sees the same loaded strings and font.
        /// </summary>
        static sytarexLocalization _srvLocalize = new sytarexLocalization();

        /// <summary>
        /// For 3, the properties below return "###" and "000". Zero or a negative value gives an
        /// empty string.
        /// </summary>
        public static int ExtraDecimalPoints = 0;
        public static string ExtraDecimalPointStringHash
        { get
            {
                if (ExtraDecimalPoints <= 0)
                    return string.Empty;
                else
                    return new string('#',ExtraDecimalPoints);
            }
        }
        public static string ExtraDecimalPointStringZeros
        {
            get
            {
                if (ExtraDecimalPoints <= 0)
                    return string.Empty;
                else
                    return new string('0', ExtraDecimalPoints);
            }
        }
        /// <summary>
        /// A public mutable default shared process-wide; Imperial unless a caller changes it.
        /// </summary>
        public static UnitsSystems UnitSystem = UnitsSystems.Imperial;


        public static string[] AvailableLocales()
        {
       
            // Lists IDs from the most recently loaded document, so a locale must be loaded first.
            return _srvLocalize.AvailableLocales(); ;
        }

        public static string GetLocalizedString(string Source)
        {
            return _srvLocalize.GetLocalizedString(Source);
        }
        /// <summary>
        /// Decides design mode only by whether the executing assembly's path contains
        /// "VisualStudio".
        /// </summary>
        public static bool IsInDesignMode()
        {
            return System.Reflection.Assembly.GetExecutingAssembly().Location.Contains("VisualStudio");
        }

        public static void LoadLocale(string LocaleFile, string LocaleID)
        {
           _srvLocalize.LoadLocale(LocaleFile, LocaleID);
        }
        public static void LoadLocaleXML(string LocaleXML, string LocaleID)
        {
            _srvLocalize.LoadLocaleXML(LocaleXML, LocaleID);
        }
        public static void LocalizeComponents(System.ComponentModel.IContainer Parent)
        {
            _srvLocalize.LocalizeComponents(Parent);
        }
        public static void LocalizeControls(System.Windows.Forms.Form form, Object toolTipProvider = null)
        {
            // A form hosted in the designer is left unlocalized, so designer-serialized text keeps
            // its IDs.
            if (form.IsDesignerHosted())
                return;

            _srvLocalize.LocalizeControls(form, toolTipProvider);
        }
        public static void LocalizeControls(System.Windows.Forms.Control parent, Object toolTipProvider = null)
        {
            if (parent == null)
                return;

            if (parent.IsDesignerHosted())
                return;

            _srvLocalize.LocalizeControls(parent, toolTipProvider);
        }

    }

    public class sytarexLocalization
    {
        /// <summary>
        /// Maps string ID to text. Loads accumulate: a later load overwrites the same IDs and adds
        /// new ones.
        /// </summary>
        private Dictionary<string, string> astrStrings = new Dictionary<string, string>();
        /// <summary>
        /// Keeps the last loaded XML for AvailableLocales. LoadLocaleXML replaces it.
        /// </summary>
        private System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
        /// <summary>
        /// Font family name taken from the requested Locale. When empty, control fonts are left as
        /// they are.
        /// </summary>
        private string mstrFont = string.Empty;

        public sytarexLocalization()
        {

        }

        public sytarexLocalization(string LocaleFile, string LocaleID)
        {
            LoadLocale(LocaleFile, LocaleID);
        }

        public string GetLocalizedString(string Source)
        {
            // Null, empty and whitespace input is returned unchanged.
            if (string.IsNullOrWhiteSpace(Source))
                return Source;

            // Check for String and then process
            string strID;
            string strString = Source;
            if (Source.StartsWith("$"))
            {
                // "$Save Save file" has a space at index 5, so Substring(1,5) is "Save ", trimmed
                // to the ID "Save". "$Title" has no space and gives "Title".
                if (!Source.Contains(" "))
                    strID = Source.Substring(1);
                else
                    strID = Source.Substring(1, Source.IndexOf(" ")).Trim();

                strString = GetString(strID);

                // On a missing ID, the text after the first space is returned: "Save file" above.
                // With no space, IndexOf gives -1 and +1 is 0, so the whole "$Title" comes back.
                if (strString.Length == 0)
                {
                    return Source.Substring(Source.IndexOf(" ") + 1).Trim();
                }
            }            

            return strString.TrimCRLF();
        }

        public void LoadLocale(string LocaleFile, string LocaleID)
        {
            System.IO.TextReader xmlStrm;
            // The reader is closed as soon as the text has been read.
            string strTxt;
            // The reader is disposed before parsing, so the file is not held open during the load.
            using (xmlStrm = System.IO.File.OpenText(LocaleFile))
            {
                strTxt = xmlStrm.ReadToEnd();
            }
            LoadLocaleXML(strTxt, LocaleID);
        }


        public void LoadLocaleXML(string LocaleXML, string LocaleID)
        {
            doc.LoadXml(LocaleXML);

            // Uses the document's root element, so an XML declaration or comment before it is
            // skipped.
            System.Xml.XmlElement Languages = doc.DocumentElement;

            //  Load Default <Locale> info
            string strDefaultLocale = Languages.GetAttribute("Default");
            // The root's Default attribute must name an existing Locale. Its strings are loaded
            // before the requested locale so that they can be overwritten.
            LoadLocaleNode(FindLocale(Languages, strDefaultLocale));

            //  Next, load <Locale> info
            System.Xml.XmlElement Locale = FindLocale(Languages, LocaleID);
            // An unknown requested ID leaves only the default strings loaded and keeps the
            // previous font.
            if (Locale == null)
                return;

            // On a Locale, the Default attribute is read as the font name, not as a locale ID.
            mstrFont = Locale.GetAttribute("Default");

            LoadLocaleNode(Locale);
        }

        //  Local
        private System.Xml.XmlElement FindLocale(System.Xml.XmlElement Languages, string LocaleID)
        {
            // "//Locale" searches the whole document rather than only direct children, and the
            // first Locale with a matching ID wins.
            foreach (System.Xml.XmlNode LocaleNode in Languages.SelectNodes("//Locale"))
            {
                System.Xml.XmlElement Locale = LocaleNode as System.Xml.XmlElement;
                if (Locale != null && Locale.HasAttribute("ID") && Locale.GetAttribute("ID") == LocaleID)
                    return Locale;
            }

            return null;
        }
        /// <summary>
        /// Collects String elements at any depth below the node. Each one must carry ID and Value
        /// attributes, and a later duplicate ID overwrites an earlier one.
        /// </summary>
        private void LoadLocaleNode(System.Xml.XmlNode Parent)
        {
            foreach (System.Xml.XmlNode oNode in Parent.ChildNodes)
            {
                if (oNode.Name == "String")
                {
                    string ID = oNode.Attributes.GetNamedItem("ID").Value;
                    if (astrStrings.ContainsKey(ID))
                    {
                        astrStrings[ID] = oNode.Attributes.GetNamedItem("Value").Value;
                    }
                    else
                    {
                        astrStrings.Add(ID, oNode.Attributes.GetNamedItem("Value").Value);
                    }
                }
                LoadLocaleNode(oNode);
            }
        }

        //  Reporting
        public string[] AvailableLocales()
        {
            // Lists IDs in document order, duplicates included. Every Locale element must have an
            // ID attribute.
            System.Xml.XmlElement Languages = doc.DocumentElement;

            List<string> strLocales = new List<string>();

            System.Xml.XmlNodeList LocaleNodes = Languages.SelectNodes("//Locale");
            foreach (System.Xml.XmlNode LocaleNode in LocaleNodes)
            {
                strLocales.Add(LocaleNode.Attributes.GetNamedItem("ID").Value);
            }

            return strLocales.ToArray();
        }

        public string GetString(string ID)
        {
            // Values are trimmed, and an unknown ID gives "", which GetLocalizedString treats as
            // missing.
            if (astrStrings.ContainsKey(ID))
                return astrStrings[ID].Trim();
            else
                return string.Empty;
        }

        //  Reporting
        public void LocalizeComponents(System.ComponentModel.IContainer parent)
        {
            // Components that are Controls get the full control walk. A Control that also
            // implements ILocalize reaches Localize both through that walk and through the check
            // below.
            if (parent == null)
                return;

            if (parent is System.Windows.Forms.Control && ((System.Windows.Forms.Control)parent).IsDesignerHosted())
                return;

            try
            {
                foreach (object c in parent.Components)
                {
                    if (c is System.Windows.Forms.Control)
                        LocalizeControls((System.Windows.Forms.Control)c);

                    if (c is ILocalize)
                        ((ILocalize)c).Localize(this);
                }
            }
            catch
            {
                return;
            }
        }
        public void LocalizeControls(System.Windows.Forms.Form form, Object toolTipProvider = null)
        {
            if (form == null)
                return;

            if (form.IsDesignerHosted())
                return;

            // Layout is suspended so that text and font changes across the form do not cause a
            // relayout for each control.
            form.SuspendLayout();
            LocalizeControls((System.Windows.Forms.Control)form, toolTipProvider);
            form.ResumeLayout();
        }
        public void LocalizeControls(System.Windows.Forms.Control parent, Object toolTipProvider = null)
        {
            if (parent == null)
                return;

            if (parent.IsDesignerHosted())
                return;

            try
            {
                // The parent's own text, font, tooltip and custom properties are handled before
                // its items and children.
                LocalizeControl(parent, toolTipProvider);

                if (parent is SYTAREX.UI.Lists.GalleryDropDown)
                {
                    // Gallery is a special case, call this first.  It also will localize its child controls
                    LocalizeGalleryDropDown((SYTAREX.UI.Lists.GalleryDropDown)parent, toolTipProvider);
                }

                // Check for childern
                if (parent is System.Windows.Forms.ToolStrip)
                    LocalizeToolStrip((System.Windows.Forms.ToolStrip)parent, toolTipProvider);

                // A ContextMenuStrip is also a ToolStrip, so its items are localized twice. The
                // second pass leaves translated text unchanged unless that text itself starts with
                // "$".
                if (parent is System.Windows.Forms.ContextMenuStrip)
                    LocalizeContextMenuStrip((System.Windows.Forms.ContextMenuStrip)parent, toolTipProvider);

                if (parent is System.Windows.Forms.DataGridView)
                    LocalizeDataGridView((System.Windows.Forms.DataGridView)parent, toolTipProvider);

                // Check for sub-controls
                foreach (System.Windows.Forms.Control theControl in parent.Controls)
                {
                    // If not localizable go inside
                    if (!(theControl is ILocalize))
                        LocalizeControls(theControl, toolTipProvider);
                }
            }
            catch
            {
                return;
            }
        }

        //  Helper
        private void LocalizeContextMenuStrip(System.Windows.Forms.ContextMenuStrip menu, Object ToolTipProvider)
        {
            // Covers each item's text and tooltip, then descends into nested menu items.
            foreach (System.Windows.Forms.ToolStripItem mItem in menu.Items)
            {
                mItem.Text = GetLocalizedString(mItem.Text);
                mItem.ToolTipText = GetLocalizedString(mItem.ToolTipText);

                if (mItem is System.Windows.Forms.ToolStripMenuItem)
                    LocalizeToolStripDropDownItem((System.Windows.Forms.ToolStripMenuItem)mItem, ToolTipProvider);
            }
        }
        private void LocalizeControl(System.Windows.Forms.Control theControl, Object ToolTipProvider)
        {
            // Only the family changes; size and style are kept. An unknown font name is ignored.
            if (this.mstrFont.Length > 0)
            {
                try
                {
                    theControl.Font = new System.Drawing.Font(this.mstrFont, theControl.Font.Size, theControl.Font.Style);
                }
                catch (System.Exception ex)
                {
                }
            }
            try
            {
                if (theControl.Text != null && theControl.Text.Length > 0)
                {
                    theControl.Text = this.GetLocalizedString(theControl.Text);
                }
            }
            catch (System.Exception ex)
            {
            }

            // Either tooltip provider type is supported; any other provider object is ignored.
            if (ToolTipProvider is System.Windows.Forms.ToolTip)
            {
                System.Windows.Forms.ToolTip toolTipValue = (System.Windows.Forms.ToolTip)ToolTipProvider;
                try
                {
                    toolTipValue.SetToolTip(theControl, this.GetLocalizedString(toolTipValue.GetToolTip(theControl)));
                }
                catch (System.Exception ex)
                {
                }
            }
            if (ToolTipProvider is SYTAREX.UI.Popups.SuperTooltip)
            {
                SYTAREX.UI.Popups.SuperTooltip toolTipValue = (SYTAREX.UI.Popups.SuperTooltip)ToolTipProvider;
                try
                {
                    toolTipValue.SetToolTip(theControl, this.GetLocalizedString(toolTipValue.GetToolTip(theControl)));
                }
                catch (System.Exception ex)
                {
                }
            }

            //  Look for Caption (custom - for gallery properties of toolstrip buttons)
            try
            {
                // Any control type with a public Caption property is localized through reflection.
                // GetPropertyValue returns "" on failure, which GetLocalizedString passes through.
                System.Reflection.PropertyInfo pi = GetProperty(theControl, "Caption");
                if (pi != null)
                {
                    SetPropertyValue(pi, theControl, "Caption", this.GetLocalizedString(GetPropertyValue(pi, theControl, "Caption")));
                }
            }
            catch
            {

            }

            //  Look for Description (custom - for gallery properties of toolstrip buttons)
            try
            {
                System.Reflection.PropertyInfo pi = GetProperty(theControl, "Description");
                if (pi != null)
                {
                    SetPropertyValue(pi, theControl, "Description", this.GetLocalizedString(GetPropertyValue(pi, theControl, "Description")));
                }
            }
            catch
            {

            }

            // ILocalize runs last, so a control can override what the generic steps set.
            if (theControl is ILocalize)
                ((ILocalize)theControl).Localize(this);
        }
        private void LocalizeDataGridView(System.Windows.Forms.DataGridView dgv, Object ToolTipProvider)
        {
            foreach (System.Windows.Forms.DataGridViewColumn dgvColumn in dgv.Columns)
            {
                // Both header text and tooltip go through the same "$ID" lookup.
                dgvColumn.HeaderText = this.GetLocalizedString(dgvColumn.HeaderText);
                dgvColumn.ToolTipText = this.GetLocalizedString(dgvColumn.ToolTipText);
            }
        }
        private void LocalizeGalleryDropDown(SYTAREX.UI.Lists.GalleryDropDown gallery, Object ToolTipProvider)
        {
            foreach (SYTAREX.UI.Lists.GalleryItem galleryItem in gallery.Items)
            {
                galleryItem.Caption = this.GetLocalizedString(galleryItem.Caption);
                galleryItem.Description = this.GetLocalizedString(galleryItem.Description);
            }
        }
        private void LocalizeToolStrip(System.Windows.Forms.ToolStrip strip, Object ToolTipProvider)
        {
            foreach (System.Windows.Forms.ToolStripItem item in strip.Items)
            {
                item.Text = this.GetLocalizedString(item.Text);

                // A ToolStripDropDownButton is also a ToolStripDropDownItem, so it passes through
                // both branches: its drop-down is walked as a control and its items are handled
                // directly.
                if (item is System.Windows.Forms.ToolStripDropDownButton)
                    LocalizeToolStripDropDownButton((System.Windows.Forms.ToolStripDropDownButton)item, ToolTipProvider);

                if (item is System.Windows.Forms.ToolStripDropDownItem)
                    LocalizeToolStripDropDownItem((System.Windows.Forms.ToolStripDropDownItem)item, ToolTipProvider);
            }
        }
        private void LocalizeToolStripDropDownButton(System.Windows.Forms.ToolStripDropDownButton button, Object ToolTipProvider)
        {
            // The drop-down is localized without a tooltip provider, so control tooltips inside it
            // are left as they were.
            LocalizeControls(button.DropDown, null);
        }
        private void LocalizeToolStripDropDownItem(System.Windows.Forms.ToolStripDropDownItem menu, Object ToolTipProvider)
        {
            foreach (System.Windows.Forms.ToolStripItem mItem in menu.DropDownItems)
            {
                mItem.Text = this.GetLocalizedString(mItem.Text);
                mItem.ToolTipText = this.GetLocalizedString(mItem.ToolTipText);

                if (mItem is System.Windows.Forms.ToolStripMenuItem)
                    LocalizeToolStripDropDownItem((System.Windows.Forms.ToolStripMenuItem)mItem, ToolTipProvider);
            }
        }

        //  Reflection
        private System.Reflection.PropertyInfo GetProperty(Object theObject, string PropertyName)
        {
            System.Type typ = theObject.GetType() ;

            System.Reflection.PropertyInfo pi = null;

            try
            {
                // Type.GetProperty throws when several properties share the name. That case is
                // caught and treated like a missing property.
                pi = typ.GetProperty(PropertyName);
            }
            catch
            {

            }

            return pi;

        }
        private string GetPropertyValue(System.Reflection.PropertyInfo theProperty, Object theObject, string PropertyName)
        {
            string Value = string.Empty;
            try
            {
                Value = theProperty.GetValue(theObject, null).ToString();
            }
            catch
            {

            }

            return Value;
        }
        private void SetPropertyValue(System.Reflection.PropertyInfo theProperty, Object theObject, string PropertyName, string Value)
        {
            // The property must accept a string. Errors propagate to the caller's catch.
            theProperty.SetValue(theObject, Value, null);
        }
    }
}
