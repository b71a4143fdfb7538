// Stand-in for System.Windows.Forms.DataVisualization.Charting (Chart, Series, Legend, ChartArea),
// whose Mono build is broken at run time (Legends is null, Points.AddXY and ChartAreas.Add throw,
// nothing is painted). Only what 003_MonitorSUGEF calls: a pie of the first series, its values
// as labels and a legend, painted with System.Drawing.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum SeriesChartType
    {
        Pie
    }

    public class DataPoint
    {
        public string AxisLabel { get; set; }
        public double[] YValues { get; set; }
    }

    public class DataPointCollection : Collection<DataPoint>
    {
        public int AddXY(object xValue, params object[] yValue)
        {
            Add(new DataPoint { AxisLabel = Convert.ToString(xValue), YValues = yValue.Select(Convert.ToDouble).ToArray() });
            return Count - 1;
        }
    }

    public class Series
    {
        public Series(string name)
        {
            Name = name;
        }

        public string Name { get; set; }
        public SeriesChartType ChartType { get; set; }
        public bool IsValueShownAsLabel { get; set; }
        public DataPointCollection Points { get; } = new DataPointCollection();
    }

    public class Legend
    {
        public Legend(string name)
        {
            Name = name;
        }

        public string Name { get; set; }
    }

    public class ChartArea
    {
        public ChartArea(string name)
        {
            Name = name;
        }

        public string Name { get; set; }
    }

    public class Chart : Control
    {
        private static readonly Color[] Palette = { Color.SteelBlue, Color.Orange, Color.SeaGreen, Color.IndianRed, Color.MediumPurple, Color.Goldenrod };

        public Chart()
        {
            DoubleBuffered = true;
            BackColor = Color.White;
        }

        public Collection<Series> Series { get; } = new Collection<Series>();
        public Collection<ChartArea> ChartAreas { get; } = new Collection<ChartArea>();
        public Collection<Legend> Legends { get; } = new Collection<Legend>();

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var series = Series.FirstOrDefault();
            if (series == null || ChartAreas.Count == 0)
            {
                return;
            }

            var points = series.Points.Where(p => p.YValues.Length > 0 && p.YValues[0] > 0).ToList();
            double total = points.Sum(p => p.YValues[0]);
            if (total <= 0)
            {
                return;
            }

            var g = e.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            int legendWidth = Legends.Count > 0 ? 110 : 0;
            int size = Math.Max(10, Math.Min(Width - legendWidth, Height) - 10);
            var pie = new Rectangle(5, (Height - size) / 2, size, size);
            float start = -90;
            for (int i = 0; i < points.Count; i++)
            {
                float sweep = (float)(points[i].YValues[0] / total * 360);
                using (var brush = new SolidBrush(Palette[i % Palette.Length]))
                {
                    g.FillPie(brush, pie, start, sweep);
                }

                if (series.IsValueShownAsLabel)
                {
                    double middle = (start + sweep / 2) * Math.PI / 180;
                    string text = points[i].YValues[0].ToString();
                    var textSize = g.MeasureString(text, Font);
                    float x = pie.X + pie.Width / 2f + (float)(Math.Cos(middle) * pie.Width / 3) - textSize.Width / 2;
                    float y = pie.Y + pie.Height / 2f + (float)(Math.Sin(middle) * pie.Height / 3) - textSize.Height / 2;
                    g.DrawString(text, Font, Brushes.Black, x, y);
                }

                if (legendWidth > 0)
                {
                    int y = pie.Y + i * (Font.Height + 4);
                    using (var brush = new SolidBrush(Palette[i % Palette.Length]))
                    {
                        g.FillRectangle(brush, pie.Right + 10, y, Font.Height, Font.Height);
                    }

                    g.DrawString(points[i].AxisLabel, Font, Brushes.Black, pie.Right + 14 + Font.Height, y);
                }

                start += sweep;
            }
        }
    }
}
