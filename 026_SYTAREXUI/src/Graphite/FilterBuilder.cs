/*
 * A WinForms control that keeps a vertical stack of filter rows (FilterBuilderItem), each tied to
 * one registered field, and combines them into a where clause. Fields are registered first through
 * AddField; rows then come from AddCriteria, SetCriteria, the XML property or LoadCriteriaString,
 * and all of them are looked up by name in _colFields. The Controls collection is the only list of
 * rows and also holds a trailing add-new row and any filter extenders, so enumeration order there
 * decides both the display order and the order of where parts. Rows report edits through
 * FilterItemChanged, which raises Changed. UpdateListState keeps the add-new row last and raises
 * FilterHightChanged so the host can resize to FilterHeight.
 */
using SYTAREX.Extensions;
using SYTAREX.Services;
using SYTAREX.UI.Containers;
using SYTAREX.UI.Properties;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.Layout;
using System.Xml;

namespace SYTAREX.UI.Graphite
{
    /// <summary>
    /// Needs ClearCriteria to have run, which the constructor does, before UpdateListState or any
    /// loader touches _itemAddNew.
    /// </summary>
    public class FilterBuilder : UserControl
    {

        public event SimpleEventHandler Changed;
        public event SimpleEventHandler EnterPressed;
        public event SimpleEventHandler FilterHightChanged;
        public event GenericMessageHandler GenericMessage;



        private const string XML_NODE_NAME = "FilterBuilderCriteria";
        /// <summary>
        /// Created on first read of LayoutEngine and reused afterwards.
        /// </summary>
        private LayoutEngine _layoutEngine;
        /// <summary>
        /// The row built with a null field; each ClearCriteria(false) replaces it with a new one.
        /// </summary>
        private FilterBuilderItem _itemAddNew;

        /// <summary>
        /// Keyed by field name; Dictionary.Add throws when the same name is registered twice.
        /// </summary>
        internal Dictionary<string, FilterBuilderField> _colFields = new Dictionary<string, FilterBuilderField>();
        /// <summary>
        /// Parsed once per control from the OperatorsXML resource.
        /// </summary>
        internal XmlDocument _docOperators;


        public FilterBuilder()
        {
            InitializeComponent();

            // The operator document is loaded before ClearCriteria creates the first row.
            _docOperators = new XmlDocument();
            _docOperators.LoadXml(Resources.OperatorsXML);
            ClearCriteria();
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            BackColor = System.Drawing.Color.Silver;
            Name = "FilterBuilder";
            Padding = new System.Windows.Forms.Padding(1);
            Size = new System.Drawing.Size(1011, 150);
            ResumeLayout(false);
        }

        protected override void Dispose(bool disposing)
        {

            // Runs whatever the disposing flag is; passing true removes and disposes the rows
            // without creating a new add-new row.
            ClearCriteria(true);
            base.Dispose(disposing);
        }

        public override LayoutEngine LayoutEngine
        {
            get
            {
                return _layoutEngine ?? (_layoutEngine = new StackLayoutEngine());
            }
        }



        /// <summary>
        /// Picks a field type from the column, checked in order. For example, an int column named
        /// "OrderDate" becomes DateInt, while a decimal column with the same name falls through to
        /// Number.
        /// </summary>
        public FilterBuilderField AddField(DataColumn Column, string Caption = "")
        {
            FieldTypes _type;
            // Real date types win over the name test.
            if (Column.DataType == typeof(DateTime) || Column.DataType == typeof(DateTimeOffset))
            {
                _type = FieldTypes.DateType;
            }
            else if (Column.ColumnName.ToLower().Contains("date")
                && (Column.DataType == typeof(int) || Column.DataType == typeof(short) || Column.DataType == typeof(int) || Column.DataType == typeof(long)))
            {
                _type = FieldTypes.DateInt;
            }
            else if (Column.DataType == typeof(bool))
            {
                _type = FieldTypes.Bool;
            }
            else if (Column.DataType == typeof(int) || Column.DataType == typeof(short) || Column.DataType == typeof(decimal) || Column.DataType == typeof(byte) || Column.DataType == typeof(long) || Column.DataType == typeof(float) || Column.DataType == typeof(double))
            {
                _type = FieldTypes.Number;
            }
            else
            {
                _type = FieldTypes.Text;
            }

            return AddField(Column.ColumnName, _type, Caption);
        }

        /// <summary>
        /// Caption must not be null, since its Length is read; an empty caption becomes the name.
        /// The field is returned so the caller can configure it further.
        /// </summary>
        public FilterBuilderField AddField(String Name, FieldTypes Type = FieldTypes.Text, string Caption = "", List<string> ListItems = null)
        {
            if (Caption.Length == 0)
                Caption = Name;

            FilterBuilderField _field = new FilterBuilderField(Name, Caption, Type, ListItems);
            _colFields.Add(_field.Name, _field);
            return _field;
        }

        /// <summary>
        /// Only extenders that are also Controls are added; any other kind is ignored without an
        /// error.
        /// </summary>
        public void AddFilterExtender(IFilterExtender filterExtender)
        {
            Control c = filterExtender as Control;
            if (c != null)
            {
                c.Margin = c.Padding = new Padding(0);
                c.Dock = DockStyle.Top;
                Controls.Add(c);
                // Moves the extender to the front of the z-order, which is index 0 of Controls,
                // where FilterExtenderItems and GetWhere pick it up.
                c.BringToFront();
                RaiseFilterHightChanged();
            }
        }



        /// <summary>
        /// Returns the registered fields that no row uses yet, in dictionary enumeration order.
        /// </summary>
        internal List<FilterBuilderField> GetAvailableFields()
        {
            List<FilterBuilderField> _cols = new List<FilterBuilderField>();
            foreach (FilterBuilderField column in _colFields.Values)
            {
                if (!FieldInUse(column))
                {
                    _cols.Add(column);
                }
            }
            return _cols;
        }

        /// <summary>
        /// Compares by reference, so only the registered instance counts. The add-new row has a
        /// null field and so never matches.
        /// </summary>
        internal bool FieldInUse(FilterBuilderField Field)
        {
            foreach (FilterBuilderItem item in FilterBuilderItems())
            {
                if (Object.ReferenceEquals(item.Field, Field))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Only the registry is emptied; rows already on the control keep their field objects.
        /// </summary>
        public void ClearFields()
        {
            _colFields.Clear();
        }




        /// <summary>
        /// Unlike the name overload, this adds a row even if the field already has one. SetCriteria
        /// looks for an existing row before calling it. The new row receives focus.
        /// </summary>
        public FilterBuilderItem AddCriteria(FilterBuilderField Field)
        {
            FilterBuilderItem item = new FilterBuilderItem(this, Field);
            Controls.Add(item);
            UpdateListState();
            item.Focus();
            return item;
        }

        /// <summary>
        /// Returns null for an unknown name, and also when a row with the same FieldName already
        /// exists; in that case the item built here is never added to Controls.
        /// </summary>
        public FilterBuilderItem AddCriteria(string FieldName)
        {
            if (_colFields.TryGetValue(FieldName, out FilterBuilderField _field))
            {
                FilterBuilderItem item = new FilterBuilderItem(this, _field);

                // no duplicates;
                foreach (FilterBuilderItem existingFBI in FilterBuilderItems())
                {
                    if (existingFBI.FieldName == item.FieldName)
                    {
                        return null;
                    }
                }
                Controls.Add(item);
                UpdateListState();
                return item;
            }

            return null;
        }

        /// <summary>
        /// Lazily walks Controls in index order and includes the add-new row, because it is a
        /// FilterBuilderItem too.
        /// </summary>
        public IEnumerable<FilterBuilderItem> FilterBuilderItems()
        {
            foreach (Control c in Controls)
            {
                if (c is FilterBuilderItem)
                {
                    yield return c as FilterBuilderItem;
                }
            }
        }

        public IEnumerable<IFilterExtender> FilterExtenderItems()
        {
            foreach (Control c in Controls)
            {
                if (c is IFilterExtender)
                {
                    yield return c as IFilterExtender;
                }
            }
        }

        /// <summary>
        /// The row reads its own operator and value through XmlLoad before it is added. A FieldName
        /// attribute that names no registered field gives null. There is no duplicate check here.
        /// </summary>
        public FilterBuilderItem AddCriteria(XmlElement node)
        {
            //find field
            if (_colFields.TryGetValue(node.GetAttribute("FieldName"), out FilterBuilderField _field))
            {
                FilterBuilderItem item = new FilterBuilderItem(this, _field);
                item.XmlLoad(node);
                Controls.Add(item);
                UpdateListState();
                return item;
            }
            return null;
        }


        public bool SetCriteria(string fieldName, string fieldValue)
        {
            // Returns false for an unknown field and leaves the rows unchanged.
            if (!_colFields.ContainsKey(fieldName))
            {
                return false;
            }

            FilterBuilderField _field = _colFields[fieldName];
            FilterBuilderItem item = FilterBuilderItems().FirstOrDefault(existingFBI => Object.ReferenceEquals(existingFBI.Field, _field)) ?? AddCriteria(_field);
            // An existing row for the field is reused, so repeated calls do not add duplicate rows.
            item.Value = fieldValue;
            return true;
        }

        public void RemoveCriteria(FilterBuilderItem filterBuilderItem)
        {
            // The row is removed before it is disposed, and the add-new row may reappear once a
            // field is free again.
            Controls.Remove(filterBuilderItem);
            filterBuilderItem.Dispose();
            UpdateListState();
            RaiseChanged();
        }

        public void UpdateListState()
        {
            // SendToBack moves the add-new row to the end of Controls, so it stays below every
            // real row.
            _itemAddNew.SendToBack();
            _itemAddNew.Visible = AddNewShown;
            RaiseFilterHightChanged();
        }

        // The row count less one excludes the add-new row, so it hides once every field has a row.
        private bool AddNewShown => FilterBuilderItems().Count() - 1 < _colFields.Count;

        /// <summary>
        /// The sender is not used; any row edit raises Changed for the whole control.
        /// </summary>
        internal void FilterItemChanged(object sender)
        {
            RaiseChanged();
        }

        public void ClearCriteria(bool Disposing = false)
        {
            // Clears each row's back-reference to this control before the rows are disposed.
            foreach (Control c in Controls)
            {
                if (c is FilterBuilderItem)
                {
                    (c as FilterBuilderItem)._filterBuilder = null;
                }
            }
            // This also removes and disposes the old add-new row, since it is a FilterBuilderItem.
            ClearFilterBuilderItemItems();

            //Add the last item
            if (!Disposing)
            {
                _itemAddNew = new FilterBuilderItem(this, null);
                Controls.Add(_itemAddNew);
                RaiseFilterHightChanged();
            }
        }

        private void ClearFilterBuilderItemItems()
        {
            try
            {
                SuspendLayout();
                // Walks backwards so RemoveAt does not shift the indexes still to be visited; each
                // control is disposed only after it leaves the collection.
                for (int i = Controls.Count - 1; i >= 0; i--)
                {
                    if (Controls[i] is FilterBuilderItem)
                    {
                        Control removed = Controls[i];
                        Controls.RemoveAt(i);
                        removed.Dispose();
                    }
                }
                ResumeLayout();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Keeps every row and its operator and blanks only the values, the add-new row included.
        /// </summary>
        public void ClearValues()
        {
            foreach (Control c in Controls)
            {
                if (c is FilterBuilderItem)
                {
                    (c as FilterBuilderItem).Value = "";
                }
            }
        }

        internal void RaiseChanged()
        {
            if (Changed != null)
            {
                Changed(this);
            }
        }

        internal void RaiseFilterHightChanged()
        {
            if (FilterHightChanged != null)
            {
                FilterHightChanged(this);
            }
        }

        public void RaiseEnterPressed()
        {
            if (EnterPressed != null)
            {
                EnterPressed(this);
            }
        }





        /// <summary>
        /// String form of GetWhere, built again on each read.
        /// </summary>
        public string Where
        {
            get
            {
                return GetWhere().ToString();
            }
        }

        /// <summary>
        /// Rows contribute a part only when their trimmed Where is longer than two characters, so
        /// blank or near-empty rows are dropped; for example, a part of "" or "()" is skipped.
        /// Extender parts are added after all rows, with no length check.
        /// </summary>
        public SYTAREX.Services.Where GetWhere()
        {
            SYTAREX.Services.Where _where = new SYTAREX.Services.Where();
            String Part;
            foreach (FilterBuilderItem fbItem in FilterBuilderItems())
            {
                Part = fbItem.Where.Trim();
                if (Part.Length > 2)
                {

                    _where.Add(Part);
                }
            }
            foreach (IFilterExtender filterExtender in FilterExtenderItems())
            {
                _where.Add(filterExtender.Where().Trim());
            }
            return _where;
        }



        /// <summary>
        /// The height is the sum of every child, counting rows, the add-new row while shown, and
        /// extenders, to size the host.
        /// </summary>
        [Browsable(false)]
        public int FilterHeight
        {
            get
            {
                var _Height = 0;
                foreach (Control c in Controls)
                {
                    if (c == _itemAddNew && !AddNewShown)
                        continue;
                    _Height += c.Height;
                }
                return _Height;
            }
        }

        /// <summary>
        /// Counts registered fields, not rows.
        /// </summary>
        public int NumFields
        {
            get
            {
                return _colFields.Count;
            }
        }

        /// <summary>
        /// A null source is replaced by this control, so handlers always receive a sender.
        /// </summary>
        public void SendGenericMessage(String message, object source = null)
        {
            if (source == null)
            {
                source = this;
            }
            if (GenericMessage != null)
            {
                GenericMessage(source, message);
            }
        }


        /// <summary>
        /// The getter serialises the rows into a new document whose root is FilterBuilderCriteria
        /// and returns its OuterXml.
        /// </summary>
        public string XML
        {
            get
            {
                XmlDocument doc = new XmlDocument();
                doc.AppendChild(XmlNodeSave(doc));
                return doc.OuterXml;
            }

            set
            {
                XmlDocument doc = new XmlDocument();
                // With a null XmlResolver, external DTDs and entities are not fetched while
                // parsing.
                doc.XmlResolver = null;
                doc.LoadXml(value);

                // The full FilterBuilderCriteria format is tried first, and a root named Criteria
                // is read as the simpler Field/Name/Operator/Value format. With any other root
                // nothing is loaded, but UpdateListState still runs.
                XmlElement node = (XmlElement)doc.SelectSingleNode(XML_NODE_NAME);
                if (node != null)
                {
                    XmlNodeLoad(node);
                }
                else
                {
                    node = (XmlElement)doc.SelectSingleNode("Criteria");
                    if (node != null)
                    {
                        XmlNodeLoadSimpleFilter(node);
                    }
                }
                UpdateListState();
            }
        }

        /// <summary>
        /// Does nothing unless the element is named Criteria. Fields that are unknown or repeated
        /// are skipped, because the name overload of AddCriteria returns null for them.
        /// </summary>
        public void XmlNodeLoadSimpleFilter(XmlElement node)
        {
            if (node == null)
            {
                return;
            }

            if (node.Name != "Criteria")
            {
                return;
            }
            SuspendLayout();
            ClearCriteria();
            FilterBuilderItem fbi;
            foreach (XmlElement childNode in node.SelectNodes("Field"))
            {
                fbi = AddCriteria(childNode.GetAttributeString("Name"));
                if (fbi != null)
                {
                    fbi.Operator = childNode.GetAttributeString("Operator");
                    // Both "&&" and "||" in the stored value become ";" in the row value.
                    fbi.Value = childNode.GetAttributeString("Value").Replace("&&", ";").Replace("||", ";");
                    // Moving each new row to the end in turn keeps the rows in the order of the
                    // Field elements; the add-new row is moved last after the loop.
                    fbi.SendToBack();
                }
            }

            _itemAddNew.SendToBack();
            ResumeLayout();
        }

        /// <summary>
        /// Does nothing unless the element is named FilterBuilderCriteria; existing rows are
        /// cleared before loading.
        /// </summary>
        public void XmlNodeLoad(XmlElement node)
        {
            if (node == null)
            {
                return;
            }

            if (node.Name != XML_NODE_NAME)
            {
                return;
            }
            SuspendLayout();

            ClearCriteria();
            try
            {
                foreach (XmlElement childNode in node.SelectNodes("Field"))
                {
                    // Unknown field names yield null, and the null-conditional skips them.
                    AddCriteria(childNode)?.SendToBack();
                }
            }
            catch
            { }
            _itemAddNew.SendToBack();
            ResumeLayout();
        }

        public XmlElement XmlNodeSave(XmlDocument doc)
        {

            XmlElement fbCriteriaNode = doc.CreateElement(XML_NODE_NAME);

            XmlElement fbCriteriaFieldNode;
            foreach (Control c in Controls)
            {
                FilterBuilderItem fbi = c as FilterBuilderItem;
                // Only rows with a non-empty FieldName are written, one Field element each, in
                // Controls order.
                if (fbi != null && fbi.FieldName.Length > 0)
                {
                    fbCriteriaFieldNode = doc.CreateElement("Field");
                    ((FilterBuilderItem)c).XmlSave(fbCriteriaFieldNode);
                    fbCriteriaNode.AppendChild(fbCriteriaFieldNode);
                }
            }
            return fbCriteriaNode;
        }

        /// <summary>
        /// Entries are split on ";" and empty entries are dropped, so a value cannot contain ";"
        /// until "&amp;&amp;" or "||" is turned into one after the split.
        /// </summary>
        public void LoadCriteriaString(string Criteria)
        {
            SuspendLayout();
            ClearCriteria();
            FilterBuilderItem fbi;

            string Key = null;
            string stringValue = null;
            string Value;
            string KeyValue = null;

            foreach (string criteria in Criteria.Split(new string[] { ";" }, StringSplitOptions.RemoveEmptyEntries))
            {
                Value = "";

                // ParseKey runs twice: first it splits off the field name, then the remainder into
                // an operator short name and a value.
                criteria.Trim().ParseKey(ref Key, ref KeyValue);
                KeyValue.Trim().ParseKey(ref stringValue, ref Value);
                if (!string.IsNullOrEmpty(Key))
                {

                    fbi = AddCriteria(Key);
                    if (fbi != null && !string.IsNullOrEmpty(stringValue))
                    {
                        System.Xml.XmlElement niceXML = null;
                        // The short name is matched against the ShortName attribute of the
                        // Operator nodes for the row's type, and the matching node's Name becomes
                        // the row's operator.
                        foreach (System.Xml.XmlElement operatorNode in fbi.GetTypeNode().SelectNodes("Operator"))
                        {
                            if (operatorNode.GetAttribute("ShortName") == stringValue)
                            {
                                niceXML = operatorNode;
                                break;
                            }
                        }
                        // When no operator matches, the row is kept but its operator and value are
                        // left unset.
                        if (niceXML != null)
                        {
                            fbi.Operator = niceXML.GetAttributeString("Name");
                            fbi.Value = Value.Replace("&&", ";").Replace("||", ";");
                        }
                    }
                }
            }

            _itemAddNew.SendToBack();
            ResumeLayout();
        }

        /// <summary>
        /// Focuses the first FilterBuilderItem in Controls order; with no real rows that is the
        /// add-new row.
        /// </summary>
        public void FocusFirstFilterField()
        {
            foreach (FilterBuilderItem fbi in FilterBuilderItems())
            {
                fbi.Focus();
                return;
            }
        }
    }
}
