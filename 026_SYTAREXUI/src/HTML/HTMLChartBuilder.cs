/*
 * Writes Chart.js chart markup and script through a shared HTMLBuilder, turning DataTable or
 * DataRow contents into JavaScript config literals. The three row-chart methods append a div with
 * a canvas plus a self-contained script to a page built elsewhere. They read labels from column 0
 * of each row via AddRowLabels, then write datasets with AddRowDataSets (one per further column)
 * or AddRowDataSet (column 1 only). GeneratePieChart instead writes a whole HTML document with the
 * library inlined. Table text, titles and the chart type placed into script pass through JsString
 * or JsNumber, and canvas ids pass through HtmlAttribute.
 */
using System.Data;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Text;
using SYTAREX.Extensions;
using SYTAREX.UI.Properties;

namespace SYTAREX.UI.HTML
{
    public class HTMLChartBuilder
    {

        private HTMLBuilder _HTML;

        /// <summary>
        /// Color strings from the ChartColors resource. Datasets and slices take them by position,
        /// so the resource needs at least as many lines as the largest dataset or slice count a
        /// chart uses.
        /// </summary>
        private List<string> chartColors = new List<string>();

        public HTMLChartBuilder(HTMLBuilder HTML)
        {
            _HTML = HTML;
            // Line breaks are normalised to \n before splitting on \n, so Windows line ends leave
            // no trailing \r on a color. Blank lines are dropped, which keeps entries positional.
            StringExtensions.Split(chartColors, Resources.ChartColors.Replace("\r\n", "\n"), "\n", StringSplitOptions.RemoveEmptyEntries);
        }

        public static string ChartJSBundlePath
        {
            get
            {
                // GetTempPath already ends in a directory separator, so the file name is appended
                // directly.
                return Path.GetTempPath() + "Chart.bundle.js";
            }
        }

        /// <summary>
        /// The row-chart methods emit only new Chart(...) calls and no library code, so the page
        /// needs Chart defined, for example by including this block once.
        /// </summary>
        public static string ChartJSBundleScript
        {
            get
            {
                var builder = new StringBuilder();
                builder.AppendLine("<SCRIPT>");
                builder.AppendLine(Resources.ChartJSBundle);
                builder.AppendLine("</SCRIPT>");
                return builder.ToString();
            }
        }

        /// <summary>
        /// Bar chart of a whole table: column 0 of each row gives the x-axis labels and every other
        /// column becomes one dataset. With stacked set, both axes are marked stacked, so datasets
        /// pile on each other instead of standing side by side.
        /// </summary>
        public void GenerateBarChartRow(DataTable source, string Title = "", bool stacked = false)
        {
            string chartId = "chart-area-" + Title;
            _HTML.Div("style=`width: 100 % `");
            // HtmlAttribute also encodes backticks, the character these attribute strings put
            // around values.
            _HTML.Canvas("id=`" + HtmlAttribute(chartId) + "`");
            _HTML.Canvas_();
            _HTML.Div_();

            _HTML.Script();

            _HTML.WriteLine("(function() { var config = { type: 'bar', ");
            _HTML.WriteLine("data: {");

            // Labels must come before datasets in the data object. Both walk the rows in the same
            // order, so label n lines up with value n of every dataset.
            AddRowLabels(source);
            AddRowDataSets(source, "");

            _HTML.WriteLine("},");
            _HTML.WriteLine("options: { ");
            _HTML.WriteLine("responsive: true, ");
            _HTML.WriteLine("legend: { position: 'right' },");
            // Doubled braces are format escapes for literal braces, because this line takes the
            // escaped Title as a format argument.
            _HTML.WriteLine("title: {{ display: true, fontSize: 22, text: '{0}' }},", JsString(Title));
            if (stacked)
            {
                _HTML.WriteLine("scales: { xAxes: [{ stacked: true }], yAxes: [{ stacked: true }] }");
            }
            _HTML.WriteLine("}");
            _HTML.WriteLine("};");

            // Each chart keeps its config in its own scope and adds its own load listener, so
            // several charts can share one page.
            _HTML.WriteLine("window.addEventListener('load', function() {");
            _HTML.WriteLine("    var ctx = document.getElementById('" + JsString(chartId) + "').getContext('2d');");
            _HTML.WriteLine("    window.myPie = new Chart(ctx, config);");
            _HTML.WriteLine("});");
            _HTML.WriteLine("})();");
            _HTML.WriteLine("");

            _HTML.Script_();
        }

        /// <summary>
        /// Same layout as the bar chart, but with type 'line' and no stacking option. Each dataset
        /// gets fill: false, so lines are drawn without a filled area below them.
        /// </summary>
        public void GenerateLineChartRow(DataTable source, string Title = "")
        {
            string chartId = "chart-area-" + Title;
            _HTML.Div("style=`width: 100 % `");
            _HTML.Canvas("id=`" + HtmlAttribute(chartId) + "`");
            _HTML.Canvas_();
            _HTML.Div_();

            _HTML.Script();

            _HTML.WriteLine("(function() { var config = { type: 'line', ");
            _HTML.WriteLine("data: {");

            AddRowLabels(source);
            AddRowDataSets(source, "fill: false");

            _HTML.WriteLine("},");
            _HTML.WriteLine("options: { ");
            _HTML.WriteLine("responsive: true, ");
            _HTML.WriteLine("legend: { position: 'right' },");
            _HTML.WriteLine("title: {{ display: true, fontSize: 22, text: '{0}' }},", JsString(Title));
            _HTML.WriteLine("}");
            _HTML.WriteLine("};");

            _HTML.WriteLine("window.addEventListener('load', function() {");
            _HTML.WriteLine("    var ctx = document.getElementById('" + JsString(chartId) + "').getContext('2d');");
            _HTML.WriteLine("    window.myPie = new Chart(ctx, config);");
            _HTML.WriteLine("});");
            _HTML.WriteLine("})();");
            _HTML.WriteLine("");

            _HTML.Script_();
        }

        /// <summary>
        /// Writes a complete standalone HTML page for a single record: column names become slice
        /// labels, that row's values become slice sizes, and each column gets one color. With
        /// TestDataPieChart's row this gives labels 'In Service','Out of
        /// Calibration','Broken','Lost' and data [5,4,3,10].
        /// </summary>
        public void GeneratePieChart(DataRow source, string Title = "")
        {
            _HTML.HTMLStart();
            _HTML.Head();
            // Asks Internet Explorer based hosts to render in their newest document mode.
            _HTML.WriteLine("<meta http-equiv=\"X-UA-Compatible\" content=\"IE = edge\" /> ");
            _HTML.Head_();
            _HTML.Body();

            _HTML.Div("id=`canvas-holder` style=`width: 100 % `");
            // The id is fixed and the handler is assigned to window.onload, replacing any earlier
            // one, so this output holds a single chart.
            _HTML.Canvas("id=`chart-area`");
            _HTML.Canvas_();
            _HTML.Div_();

            _HTML.Script();

            _HTML.WriteLine("var config = { type: 'pie', ");
            _HTML.WriteLine("data: {");
            _HTML.WriteLine("labels: [{0}],", ColumnsLabelsList(source.Table));
            _HTML.WriteLine("datasets: [{");
            _HTML.WriteLine("label: 'Dataset 1',");

            List<string> list = new List<string>();
            foreach (DataColumn dc in source.Table.Columns)
            {
                // Values are read by column name in column order, matching the label order from
                // ColumnsLabelsList.
                list.Add(JsNumber(source.GetString(dc.ColumnName, "")));
            }
            _HTML.WriteLine("data: [{0}]", list.Join(","));
            _HTML.WriteLine(",{0}", BackgroundColorList(source.Table.Columns.Count));

            _HTML.WriteLine("}]");

            _HTML.WriteLine("},");
            _HTML.WriteLine("options: { responsive: true }");
            _HTML.WriteLine("};");

            _HTML.WriteLine("window.onload = function() {");
            _HTML.WriteLine("    var ctx = document.getElementById('chart-area').getContext('2d');");
            _HTML.WriteLine("    window.myPie = new Chart(ctx, config);");
            _HTML.WriteLine("};");
            _HTML.WriteLine("");

            // The library is inlined after the config. That order works because Chart is only used
            // inside the onload handler, which runs after the whole script has been evaluated.
            _HTML.WriteLine(Resources.ChartJSBundle);

            _HTML.Script_();
            _HTML.Body_();
            _HTML.HTMLEnd();
        }

        /// <summary>
        /// Single-dataset chart of a table: column 0 of each row gives a label and column 1 the
        /// value; further columns are ignored. style becomes the Chart.js type, 'pie' by default,
        /// and is escaped like any other text.
        /// </summary>
        public void GeneratePieChartRow(DataTable source, string Title = "", string style = "pie")
        {
            string chartId = "chart-area-" + Title;
            _HTML.Div("");
            _HTML.Canvas("id=`" + HtmlAttribute(chartId) + "` width=`50%`");
            _HTML.Canvas_();
            _HTML.Div_();

            _HTML.Script();

            _HTML.WriteLine("(function() { var config = { type: '" + JsString(style) + "', ");
            _HTML.WriteLine("data: {");

            AddRowLabels(source);
            AddRowDataSet(source);

            _HTML.WriteLine("},");
            _HTML.WriteLine("options: { ");
            _HTML.WriteLine("responsive: true, ");
            _HTML.WriteLine("legend: { position: 'right' },");
            _HTML.WriteLine("title: {{ display: true, fontSize: 22, text: '{0}' }},", JsString(Title));
            _HTML.WriteLine("}");
            _HTML.WriteLine("};");

            _HTML.WriteLine("window.addEventListener('load', function() {");
            _HTML.WriteLine("    var ctx = document.getElementById('" + JsString(chartId) + "').getContext('2d');");
            _HTML.WriteLine("    window.myPie = new Chart(ctx, config);");
            _HTML.WriteLine("});");
            _HTML.WriteLine("})();");
            _HTML.WriteLine("");

            _HTML.Script_();
        }

        /// <summary>
        /// Sample input of one row with four integer columns, shaped for
        /// GeneratePieChart(dt.Rows[0]).
        /// </summary>
        public DataTable TestDataPieChart()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("In Service", typeof(int));
            dt.Columns.Add("Out of Calibration", typeof(int));
            dt.Columns.Add("Broken", typeof(int));
            dt.Columns.Add("Lost", typeof(int));

            dt.Rows.Add(5, 4, 3, 10);

            return dt;
        }

        /// <summary>
        /// Writes one dataset from column 1 of every row, with one background color per row so each
        /// slice differs. A table with no rows gives data: [] and backgroundColor: [].
        /// </summary>
        private void AddRowDataSet(DataTable dt)
        {
            _HTML.WriteLine("datasets: [{");

            List<string> list = new List<string>();
            foreach (DataRow dr in dt.Rows)
            {
                list.Add(JsNumber(dr.GetString(1, "")));
            }

            _HTML.WriteLine("data: [{0}]", list.Join(","));
            list.Clear();

            _HTML.WriteLine(",{0}", BackgroundColorList(dt.Rows.Count));

            _HTML.WriteLine("}]");
        }

        /// <summary>
        /// Writes one dataset per column from index 1 on, since column 0 holds the labels. For
        /// columns Month, Sales, Cost and rows (Jan,5,3),(Feb,7,4) this gives {label 'Sales', data
        /// [5,7]} and {label 'Cost', data [3,4]}. A table with only a label column yields datasets:
        /// [].
        /// </summary>
        private void AddRowDataSets(DataTable dt, string datasetProps = "")
        {
            int i = 1;
            _HTML.WriteLine("");

            _HTML.WriteLine("datasets: [");

            for (; i < dt.Columns.Count; i++)
            {
                // A comma goes before every dataset except the first, so the array has no leading
                // or trailing separator.
                if (i > 1)
                {
                    _HTML.WriteLine(",");
                }

                _HTML.WriteLine("{");
                _HTML.WriteLine("label: '{0}',", JsString(dt.Columns[i].ColumnName));

                // Uses i - 1 so the first data column takes the first color; fill and border share
                // it.
                _HTML.WriteLine("backgroundColor: '{0}',", chartColors[i - 1]);
                _HTML.WriteLine("borderColor: '{0}',", chartColors[i - 1]);

                if (!string.IsNullOrEmpty(datasetProps))
                {
                    // datasetProps is written as raw JavaScript, unescaped, followed by a comma.
                    _HTML.WriteLine(datasetProps + ",");
                }

                List<string> list = new List<string>();
                foreach (DataRow dr in dt.Rows)
                {
                    list.Add(JsNumber(dr.GetString(i, "")));
                }
                _HTML.WriteLine("data: [{0}]", list.Join(","));
                list.Clear();

                _HTML.WriteLine("}");
            }

            _HTML.WriteLine("]");
            _HTML.WriteLine("");
        }

        /// <summary>
        /// Row labels come from column 0, each quoted and escaped, in row order.
        /// </summary>
        private void AddRowLabels(DataTable dt)
        {
            List<string> list = new List<string>();
            foreach (DataRow dr in dt.Rows)
            {
                list.Add("'" + JsString(dr.GetString(0, "")) + "'");
            }
            _HTML.WriteLine("labels: [{0}],", list.Join(","));
            list.Clear();
        }
        /// <summary>
        /// Colors are quoted but not escaped, since they come from the resource rather than the
        /// data. An entries value of 3 gives a backgroundColor array holding the first three
        /// resource colors in order.
        /// </summary>
        private string BackgroundColorList(int entries)
        {
            List<string> list = new List<string>();

            for (int i = 0; i < entries; i++)
            {
                list.Add("'" + chartColors[i] + "'");
            }

            return "backgroundColor: [" + list.Join(",") + "]";
        }

        /// <summary>
        /// Column names in table order, quoted and escaped; they pair with the per-column values in
        /// GeneratePieChart.
        /// </summary>
        private string ColumnsLabelsList(DataTable soruce)
        {
            List<string> list = new List<string>();
            foreach (DataColumn dc in soruce.Columns)
            {
                list.Add("'" + JsString(dc.ColumnName) + "'");
            }

            return list.Join(",");
        }

        private static string JsString(string value)
        {
            if (string.IsNullOrEmpty(value)) return string.Empty;
            var sb = new StringBuilder(value.Length);
            foreach (char c in value)
            {
                if (char.IsLetterOrDigit(c) || c == ' ' || c == '-' || c == '_' || c == '.' || c == ',')
                    sb.Append(c);
                else
                    sb.Append("\\u").Append(((int)c).ToString("x4"));
            }
            return sb.ToString();
        }

        /// <summary>
        /// Emits a bare JavaScript number when the value parses as an invariant-culture float
        /// (sign, decimal point, exponent and surrounding spaces allowed, no thousands separators),
        /// otherwise an escaped quoted string. So 3.5 stays 3.5, " 42 " becomes 42, and 1,5 becomes
        /// '1,5'. Null or empty is returned as is, leaving an empty slot between commas in the data
        /// array.
        /// </summary>
        private static string JsNumber(string value)
        {
            if (string.IsNullOrEmpty(value)) return value;
            double number;
            if (double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out number))
                return value.Trim();
            return "'" + JsString(value) + "'";
        }

        /// <summary>
        /// Null becomes empty; HtmlEncode covers &lt;, &gt;, &amp; and quotes, and backticks are
        /// encoded as well.
        /// </summary>
        private static string HtmlAttribute(string value)
        {
            return WebUtility.HtmlEncode(value ?? string.Empty).Replace("`", "&#96;");
        }
    }
}
