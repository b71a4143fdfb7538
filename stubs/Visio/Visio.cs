// Stands in for Microsoft Visio as its automation types (Microsoft.Office.Interop.Visio) reach it.
// Visio is a host program that cannot run here; this plain stand-in keeps the drawings, the shapes
// dropped on their pages with their cells, and the connectors glued between them. Laying out a page
// places its shapes in rows along the connectors, and the page is shown by writing it as an SVG
// file, <drawing name>.svg (Drawing1.svg, …) in the working folder, each time it is laid out or
// resized. A stencil file's masters are read from its visio/masters/masters.xml; Visio's own
// stencils (opened by bare file name) hold the "Dynamic Connector".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Visio
{
    public enum VisSectionIndices : short { visSectionObject = 1 }

    public enum VisRowIndices : short { visRowXFormOut = 1, visRowXForm1D, visRowPageLayout, visRowHyperlink }

    public enum VisCellIndices : short { vis1DBeginX = 0, vis1DEndX = 2, visPLOPlaceStyle, visPLORouteStyle, visPLOBlockConnectors, visPLOAutoLayout, visHLinkAddress }

    public enum VisOpenSaveArgs : short { visOpenDocked = 4 }

    public class Application
    {
        public Application()
        {
            Documents = new Documents(this);
        }

        public string Version => "16.0";

        public Documents Documents { get; }

        public Document ActiveDocument { get; internal set; }

        public Page ActivePage => ActiveDocument?.ActivePage;
    }

    public class ApplicationClass : Application { }

    public class Documents
    {
        readonly Application application;
        int drawings;

        internal Documents(Application application)
        {
            this.application = application;
        }

        /// <summary>A new drawing from the template, with one page; it becomes the active document.</summary>
        public Document Add(string fileName)
        {
            var document = new Document("Drawing" + ++drawings, new Masters());
            document.Pages.Add();
            application.ActiveDocument = document;
            return document;
        }

        public Document OpenEx(string fileName, short flags)
        {
            var masters = new Masters();
            if (File.Exists(fileName))
            {
                using (var package = ZipFile.OpenRead(fileName))
                using (var stream = package.GetEntry("visio/masters/masters.xml").Open())
                    foreach (var master in XDocument.Load(stream).Descendants().Where(e => e.Name.LocalName == "Master"))
                        masters.List.Add(new Master((string)master.Attribute("NameU"), false));
            }
            else if (Path.GetFileName(fileName) == fileName)
                masters.List.Add(new Master("Dynamic Connector", true));
            else
                throw new COMException("File not found: " + fileName);
            return new Document(Path.GetFileNameWithoutExtension(fileName), masters);
        }
    }

    public class Document
    {
        internal Page ActivePage;

        internal Document(string name, Masters masters)
        {
            Name = name;
            Masters = masters;
            Pages = new Pages(this);
        }

        public string Name { get; }

        public Masters Masters { get; }

        public Pages Pages { get; }
    }

    public class Pages
    {
        readonly Document document;
        int count;

        internal Pages(Document document)
        {
            this.document = document;
        }

        /// <summary>Adds a page and shows it, so it becomes the active page.</summary>
        public Page Add()
        {
            document.ActivePage = new Page(document, "Page-" + ++count);
            return document.ActivePage;
        }
    }

    public class Masters
    {
        internal readonly List<Master> List = new List<Master>();

        public Master get_ItemU(string nameU) =>
            List.FirstOrDefault(m => string.Equals(m.NameU, nameU, StringComparison.OrdinalIgnoreCase)) ?? throw new COMException("Object name not found: " + nameU);
    }

    public class Master
    {
        internal readonly bool Connector;

        internal Master(string nameU, bool connector)
        {
            NameU = nameU;
            Connector = connector;
        }

        public string NameU { get; }
    }

    public class Page
    {
        const double Margin = 0.5, RowGap = 1.2, ColumnGap = 0.5;
        readonly Document document;
        double width = 8.5, height = 11;

        internal Page(Document document, string name)
        {
            this.document = document;
            Name = name;
            PageSheet = new Shape(null);
        }

        public string Name { get; }

        public Shape PageSheet { get; }

        public List<Shape> Shapes { get; } = new List<Shape>();

        public Shape Drop(Master master, double x, double y)
        {
            var shape = new Shape(master) { X = x, Y = y, Name = master.NameU + (Shapes.Count > 0 ? "." + (Shapes.Count + 1) : "") };
            Shapes.Add(shape);
            return shape;
        }

        /// <summary>
        /// Places the shapes in rows: a shape no connector ends at starts the first row, and each
        /// connector puts its end shape a row below its begin shape.
        /// </summary>
        public void Layout()
        {
            var nodes = Shapes.Where(s => !s.Master.Connector).ToList();
            var connectors = Shapes.Where(s => s.Master.Connector && s.Begin != null && s.End != null).ToList();
            var row = new Dictionary<Shape, int>();
            var queue = new Queue<Shape>();
            foreach (var start in nodes.Where(n => connectors.All(c => c.End != n)).Concat(nodes))
            {
                if (row.ContainsKey(start)) continue;
                row[start] = 0;
                queue.Enqueue(start);
                while (queue.Count > 0)
                {
                    var node = queue.Dequeue();
                    foreach (var next in connectors.Where(c => c.Begin == node).Select(c => c.End).Where(e => !row.ContainsKey(e)))
                    {
                        row[next] = row[node] + 1;
                        queue.Enqueue(next);
                    }
                }
            }
            foreach (var node in nodes)
            {
                node.Width = Math.Max(1.6, 0.08 * node.Lines().Max(l => l.Length) + 0.3);
                node.Height = 0.75;
            }
            var rows = nodes.GroupBy(n => row[n]).OrderBy(g => g.Key).ToList();
            double widest = rows.Max(r => r.Sum(n => n.Width + ColumnGap));
            foreach (var r in rows)
            {
                double x = (widest - r.Sum(n => n.Width + ColumnGap)) / 2;
                foreach (var node in r)
                {
                    node.X = x + node.Width / 2;
                    node.Y = r.Key * (node.Height + RowGap) + node.Height / 2;
                    x += node.Width + ColumnGap;
                }
            }
            Show();
        }

        /// <summary>Makes the page just as big as its shapes, with a margin.</summary>
        public void ResizeToFitContents()
        {
            var nodes = Shapes.Where(s => !s.Master.Connector).ToList();
            if (nodes.Count == 0) return;
            double left = nodes.Min(n => n.X - n.Width / 2), top = nodes.Min(n => n.Y - n.Height / 2);
            foreach (var node in nodes)
            {
                node.X += Margin - left;
                node.Y += Margin - top;
            }
            width = nodes.Max(n => n.X + n.Width / 2) + Margin;
            height = nodes.Max(n => n.Y + n.Height / 2) + Margin;
            Show();
        }

        /// <summary>Writes the page as an SVG file, 96 pixels an inch.</summary>
        void Show()
        {
            XNamespace svg = "http://www.w3.org/2000/svg";
            string P(double inches) => (inches * 96).ToString("0.#", CultureInfo.InvariantCulture);
            var drawing = new XElement(svg + "svg",
                new XAttribute("width", P(width)), new XAttribute("height", P(height)),
                new XAttribute("font-family", "sans-serif"), new XAttribute("font-size", "12"),
                new XElement(svg + "title", document.Name + " - " + Name),
                new XElement(svg + "rect", new XAttribute("width", "100%"), new XAttribute("height", "100%"), new XAttribute("fill", "white")));
            int arrows = 0;
            var connectors = Shapes.Where(s => s.Master.Connector && s.Begin != null && s.End != null).ToList();
            foreach (var connector in connectors)
            {
                var (x1, y1) = connector.Begin.Border(connector.End.X, connector.End.Y);
                var (x2, y2) = connector.End.Border(connector.Begin.X, connector.Begin.Y);
                // connectors between the same two shapes are drawn side by side
                var between = connectors.Where(c => c.Begin == connector.Begin && c.End == connector.End || c.Begin == connector.End && c.End == connector.Begin).ToList();
                double length = Math.Sqrt((x2 - x1) * (x2 - x1) + (y2 - y1) * (y2 - y1)), shift = (between.IndexOf(connector) - (between.Count - 1) / 2.0) * 0.15;
                if (length > 0)
                {
                    double sign = connector.Begin == between[0].Begin ? 1 : -1, dx = sign * -(y2 - y1) / length * shift, dy = sign * (x2 - x1) / length * shift;
                    x1 += dx; x2 += dx; y1 += dy; y2 += dy;
                }
                var color = connector.Cell("LineColor").Formula ?? "RGB(0,0,0)";
                color = color.StartsWith("RGB(", StringComparison.OrdinalIgnoreCase) ? "rgb" + color.Substring(3) : color;
                var line = new XElement(svg + "line", new XAttribute("x1", P(x1)), new XAttribute("y1", P(y1)), new XAttribute("x2", P(x2)), new XAttribute("y2", P(y2)),
                    new XAttribute("stroke", color), new XAttribute("stroke-width", "1.5"));
                var pattern = connector.Cell("LinePattern").Formula;
                if (pattern == "2" || pattern == "3") line.Add(new XAttribute("stroke-dasharray", pattern == "2" ? "8,4" : "2,3"));
                if (connector.Cell("EndArrow").Formula?.TrimStart('=') != "0")
                {
                    var id = "arrow" + ++arrows;
                    drawing.Add(new XElement(svg + "marker", new XAttribute("id", id), new XAttribute("viewBox", "0 0 10 10"), new XAttribute("refX", "10"), new XAttribute("refY", "5"),
                        new XAttribute("markerWidth", "8"), new XAttribute("markerHeight", "8"), new XAttribute("orient", "auto"),
                        new XElement(svg + "path", new XAttribute("d", "M0,0 L10,5 L0,10 z"), new XAttribute("fill", color))));
                    line.Add(new XAttribute("marker-end", "url(#" + id + ")"));
                }
                drawing.Add(line);
            }
            foreach (var node in Shapes.Where(s => !s.Master.Connector))
            {
                var group = new XElement(svg + "g", new XAttribute("id", node.Name),
                    new XElement(svg + "rect", new XAttribute("x", P(node.X - node.Width / 2)), new XAttribute("y", P(node.Y - node.Height / 2)),
                        new XAttribute("width", P(node.Width)), new XAttribute("height", P(node.Height)), new XAttribute("rx", "6"),
                        new XAttribute("fill", "#eef3fb"), new XAttribute("stroke", "#4a6fa5")));
                var lines = node.Lines();
                for (int i = 0; i < lines.Count; i++)
                    group.Add(new XElement(svg + "text", new XAttribute("x", P(node.X)), new XAttribute("y", P(node.Y - node.Height / 2 + 0.2 + i * 0.2)),
                        new XAttribute("text-anchor", "middle"), i == 0 ? new XAttribute("font-weight", "bold") : null, lines[i]));
                drawing.Add(group);
            }
            drawing.Save(Path.Combine(Environment.CurrentDirectory, document.Name + ".svg"));
        }
    }

    public class Shape
    {
        readonly Dictionary<string, Cell> cells = new Dictionary<string, Cell>(StringComparer.OrdinalIgnoreCase);
        internal readonly Master Master;
        internal Shape Begin, End;
        internal double X, Y, Width, Height;

        internal Shape(Master master)
        {
            Master = master;
            CellsSRC = new SectionCells(this);
        }

        public string Name { get; set; }

        public Cell get_CellsU(string localeIndependentCellName) => Cell(localeIndependentCellName);

        public Cell get_Cells(string localCellName) => Cell(localCellName);

        public SectionCells CellsSRC { get; }

        internal Cell Cell(string name)
        {
            if (!cells.TryGetValue(name, out var cell))
                cells[name] = cell = new Cell(this, name);
            return cell;
        }

        /// <summary>The shown text: the name, then the class and the path, with their labels.</summary>
        internal List<string> Lines() => new List<string>
        {
            Cell("Prop.Name").Text ?? Name,
            Cell("Prop.Class.Label").Text + ": " + Cell("Prop.Class").Text,
            Cell("Prop.Path.Label").Text + ": " + Cell("Prop.Path").Text,
        };

        /// <summary>Where the line from the centre towards (x, y) leaves the shape's box.</summary>
        internal (double, double) Border(double x, double y)
        {
            double dx = x - X, dy = y - Y;
            double t = Math.Min(dx == 0 ? double.MaxValue : Width / 2 / Math.Abs(dx), dy == 0 ? double.MaxValue : Height / 2 / Math.Abs(dy));
            return t > 1 ? (X, Y) : (X + dx * t, Y + dy * t);
        }
    }

    /// <summary>A shape's cells by section, row and cell index (Shape.CellsSRC[s, r, c]).</summary>
    public class SectionCells
    {
        readonly Shape shape;

        internal SectionCells(Shape shape)
        {
            this.shape = shape;
        }

        public Cell this[short section, short row, short column] => shape.Cell(section + "," + row + "," + column);
    }

    public class Cell
    {
        static readonly string BeginX = (short)VisSectionIndices.visSectionObject + "," + (short)VisRowIndices.visRowXForm1D + "," + (short)VisCellIndices.vis1DBeginX;
        readonly Shape shape;
        readonly string name;

        internal Cell(Shape shape, string name)
        {
            this.shape = shape;
            this.name = name;
        }

        public string Formula { get; set; }

        public string FormulaU
        {
            get => Formula;
            set => Formula = value;
        }

        /// <summary>The value of a string formula ("text"), else the formula.</summary>
        internal string Text => Formula != null && Formula.Length > 1 && Formula[0] == '"' ? Formula.Substring(1, Formula.Length - 2).Replace("\"\"", "\"") : Formula;

        /// <summary>Glues a connector's begin or end to the shape of the other cell.</summary>
        public void GlueTo(Cell cellObject)
        {
            if (name == BeginX)
                shape.Begin = cellObject.shape;
            else
                shape.End = cellObject.shape;
        }
    }
}
