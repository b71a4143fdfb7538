using System;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.Services;
using SYTAREX.UI;
using SYTAREX.UI.Containers;
using SYTAREX.UI.Graphite;
using SYTAREX.UI.Lists;
using SYTAREX.UI.Misc.NullableCalendar;
using SYTAREX.UI.Toolstrip;
using SYTAREX.UI.Tree;

namespace SytarexControls
{
    /// <summary>
    /// Example: a form with the main SYTAREX.UI controls. The filter and sort builders write the
    /// SQL they make into the text box below them.
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            var form = new Form { Text = "SYTAREX.UI controls", ClientSize = new Size(760, 560), BackColor = Color.White };

            var toolbar = new PlasticToolStrip { Dock = DockStyle.Top, ShowButtonAlways = true };
            toolbar.Items.Add(new ToolStripButton("Refresh"));
            toolbar.Items.Add(new ToolStripButton("Export") { Checked = true });

            var settings = new CaptionGroupBox { Caption = "Graphite editors", Style = GroupBoxStyles.Plastic };
            settings.SetBounds(10, 40, 360, 150);
            var slider = new SpinSlider { Text = "Threshold", Min = 0, Max = 100, Value = 35, UnitMode = UnitModes.Percent, CaptionWidth = 90 };
            slider.SetBounds(10, 30, 330, 20);
            var combo = new SpinCombo { Text = "Method", Value = "Wilson" };
            foreach (var method in new[] { "Wald", "Wilson", "Cheng-Iles", "Clopper-Pearson" })
                combo.AddMenuItem(method);
            combo.SetBounds(10, 60, 330, 15);
            var check = new SpinCheckbox { Text = "Show ROC", Checked = true, CaptionWidth = 90 };
            check.SetBounds(10, 85, 330, 20);
            var date = new NullableDatePicker { DateTime = new DateTime(2024, 3, 5, 14, 30, 0) };
            date.SetBounds(10, 112, 200, 22);
            settings.Controls.AddRange(new Control[] { slider, combo, check, date });

            var tree = new GraphiteTree();
            tree.SetBounds(380, 40, 370, 150);
            var root = tree.Nodes.Add("Inspections");
            root.Nodes.Add("Hit/miss");
            root.Nodes.Add("â vs a");
            root.Nodes.Add("Noise study");
            root.Expand();

            var filter = new FilterBuilder();
            filter.SetBounds(10, 200, 740, 110);
            filter.AddField("Name", FieldTypes.Text, "Name");
            filter.AddField("Depth", FieldTypes.Number, "Depth (mm)");
            filter.AddField("Inspected", FieldTypes.DateType, "Inspected");
            filter.AddField("Detected", FieldTypes.Bool, "Detected");
            filter.SetCriteria("Name", "Crack;Pit");
            filter.SetCriteria("Depth", "2.5");

            var order = new OrderBuilder { Text = "Sort:" };
            order.SetBounds(10, 320, 740, 24);
            order.AddField("Depth");
            order.AddField("Name");
            order.AddCriteria("Depth", true);
            order.AddCriteria("Name");

            var sql = new TextBox { Multiline = true, ReadOnly = true, Font = new Font(FontFamily.GenericMonospace, 9) };
            sql.SetBounds(10, 352, 740, 60);
            void ShowSql(object sender) => sql.Text = "SELECT * FROM Indications" + (filter.Where.Length > 0 ? " WHERE " + filter.Where : "") + " ORDER BY " + order.OrderBy;
            filter.Changed += ShowSql;
            order.Changed += ShowSql;
            ShowSql(null);

            var flow = new FlowList();
            flow.SetBounds(10, 420, 740, 60);
            foreach (var item in new[] { "a50", "a90", "a90/95", "POD", "ROC" })
                flow.AddItem(item, item);

            var status = new PlasticStatusStrip { Dock = DockStyle.Bottom };
            status.Items.Add(new ToolStripStatusLabel("Units: " + GlobalUnits.System));

            form.Controls.AddRange(new Control[] { settings, tree, filter, order, sql, flow, toolbar, status });
            Application.Run(form);
        }
    }
}
