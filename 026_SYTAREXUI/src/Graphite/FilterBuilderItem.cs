using System.Globalization;
using System.Xml;
using SYTAREX.Services;
using SYTAREX.UI.Buttons;
using SYTAREX.UI.Properties;

namespace SYTAREX.UI.Graphite
{
    /// <summary>
    /// A column the FilterBuilder can filter on; its Type picks the operators (OperatorsXML).
    /// </summary>
    public class FilterBuilderField
    {
        public string Name;
        public string Caption;
        public FieldTypes Type;

        /// <summary>
        /// Values offered in the value box's drop-down, or null.
        /// </summary>
        public List<string> ListItems;

        public FilterBuilderField(string Name, string Caption, FieldTypes Type, List<string> ListItems = null)
        {
            this.Name = Name;
            this.Caption = Caption;
            this.Type = Type;
            this.ListItems = ListItems;
        }

        public override string ToString() => Caption;
    }

    /// <summary>
    /// One criteria row of a FilterBuilder: field, operator and value, giving one where part. The
    /// row without a field is the "add new" row, whose field list adds a row.
    /// </summary>
    public class FilterBuilderItem : UserControl
    {
        internal FilterBuilder _filterBuilder;
        private readonly ComboBox cboField = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Left, Width = 160 };
        private readonly ComboBox cboOperator = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Left, Width = 120 };
        private readonly ComboBox txtValue = new ComboBox { Dock = DockStyle.Fill };
        private readonly ToolButton cmdRemove = new ToolButton { Dock = DockStyle.Right, Width = 24, BackgroundStyle = ToolButton.ToolButtonBackground.Invisible };

        public FilterBuilderField Field { get; }

        public FilterBuilderItem(FilterBuilder filterBuilder, FilterBuilderField field)
        {
            _filterBuilder = filterBuilder;
            Field = field;
            Height = 26;
            Padding = new Padding(2);
            Controls.Add(txtValue);
            Controls.Add(cmdRemove);
            Controls.Add(cboOperator);
            Controls.Add(cboField);
            if (field == null)
            {
                cboField.DropDown += (s, e) => LoadAvailableFields();
                cboField.SelectionChangeCommitted += AddNewFieldChosen;
                cboOperator.Visible = txtValue.Visible = cmdRemove.Visible = false;
                return;
            }
            cboField.Items.Add(field);
            cboField.SelectedIndex = 0;
            cboField.Enabled = false;
            foreach (XmlElement op in GetTypeNode().SelectNodes("Operator"))
                cboOperator.Items.Add(op.GetAttribute("Name"));
            if (cboOperator.Items.Count > 0)
                cboOperator.SelectedIndex = 0;
            if (field.ListItems != null)
                txtValue.Items.AddRange(field.ListItems.ToArray());
            cmdRemove.Image = Resources.EditDelete;
            cmdRemove.Click += (s, e) => _filterBuilder?.RemoveCriteria(this);
            cboOperator.SelectedIndexChanged += (s, e) => { UpdateValueState(); RaiseChanged(); };
            txtValue.TextChanged += (s, e) => RaiseChanged();
            txtValue.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter)
                    _filterBuilder?.RaiseEnterPressed();
            };
            UpdateValueState();
        }

        public string FieldName => Field?.Name ?? string.Empty;

        /// <summary>
        /// The operator's Name, as OperatorsXML gives it.
        /// </summary>
        public string Operator
        {
            get => cboOperator.SelectedItem as string ?? string.Empty;
            set
            {
                int index = cboOperator.Items.IndexOf(value);
                if (index >= 0)
                    cboOperator.SelectedIndex = index;
            }
        }

        /// <summary>
        /// The value text; several values are separated by ";" and any of them may match.
        /// </summary>
        public string Value
        {
            get => txtValue.Text;
            set => txtValue.Text = value ?? string.Empty;
        }

        /// <summary>
        /// The Type node of OperatorsXML for this row's field type.
        /// </summary>
        public XmlElement GetTypeNode() => (XmlElement)_filterBuilder._docOperators.SelectSingleNode("Operators/Type[@Name='" + (Field?.Type ?? FieldTypes.Text) + "']");

        XmlElement OperatorNode => (XmlElement)GetTypeNode().SelectSingleNode("Operator[@Name=" + XPathLiteral(Operator) + "]");

        static string XPathLiteral(string text) => text.Contains("'") ? "\"" + text + "\"" : "'" + text + "'";

        /// <summary>
        /// The where part of this row: the operator's SQL for each value, joined with OR. Empty
        /// when there is no field or no usable value. Text is quoted with quotes doubled; numbers
        /// and dates are written from their parsed values, so the text typed never reaches the SQL.
        /// </summary>
        public string Where
        {
            get
            {
                var op = Field == null ? null : OperatorNode;
                if (op == null)
                    return string.Empty;
                string sql = op.GetAttribute("SQL");
                if (op.GetAttribute("Values") == "0")
                    return string.Format(sql, Field.Name);
                var parts = new List<string>();
                foreach (string value in Value.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    string text = value.Trim();
                    string literal, nextDay = null;
                    switch (Field.Type)
                    {
                        case FieldTypes.Number:
                            if (!decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, out decimal number))
                                continue;
                            literal = number.ToString(CultureInfo.InvariantCulture);
                            break;
                        case FieldTypes.DateType:
                        case FieldTypes.DateInt:
                            if (!DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out DateTime date))
                                continue;
                            literal = Field.Type == FieldTypes.DateInt ? SafeDataCaster.DateToValue(date).ToString() : date.Date.ToString("yyyy-MM-dd");
                            nextDay = date.Date.AddDays(1).ToString("yyyy-MM-dd");
                            break;
                        default:
                            if (text.Length == 0)
                                continue;
                            literal = text.Replace("'", "''");
                            break;
                    }
                    parts.Add(string.Format(sql, Field.Name, literal, nextDay));
                }
                if (parts.Count == 0)
                    return string.Empty;
                return parts.Count == 1 ? parts[0] : "(" + string.Join(" OR ", parts) + ")";
            }
        }

        public void XmlSave(XmlElement node)
        {
            node.SetAttribute("FieldName", FieldName);
            node.SetAttribute("Operator", Operator);
            node.SetAttribute("Value", Value);
        }

        public void XmlLoad(XmlElement node)
        {
            Operator = node.GetAttribute("Operator");
            Value = node.GetAttribute("Value");
        }

        void UpdateValueState() => txtValue.Enabled = OperatorNode?.GetAttribute("Values") != "0";

        void RaiseChanged() => _filterBuilder?.FilterItemChanged(this);

        void LoadAvailableFields()
        {
            cboField.Items.Clear();
            if (_filterBuilder != null)
                cboField.Items.AddRange(_filterBuilder.GetAvailableFields().ToArray());
        }

        void AddNewFieldChosen(object sender, EventArgs e)
        {
            if (cboField.SelectedItem is FilterBuilderField field && _filterBuilder != null)
            {
                _filterBuilder.AddCriteria(field);
                _filterBuilder.RaiseChanged();
            }
            cboField.SelectedIndex = -1;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Field == null && cboField.SelectedIndex < 0)
                TextRenderer.DrawText(e.Graphics, "Add a field to filter on", Font, new Rectangle(cboField.Right + 6, 0, Width - cboField.Right - 6, Height), SystemColors.GrayText, TextFormatFlags.VerticalCenter);
        }
    }
}
