/*
 * Drives Microsoft Visio through COM interop to draw the relation diagram. The constructor starts
 * Visio, opens a flowchart template, the standard stencil and a custom stencil, and adds a blank
 * page. Callers then drop one shape per node id, connect pairs of stored shapes with styled
 * dynamic connectors, and finally call PageLayout to arrange and fit the page. shapeDic ties node
 * ids to dropped shapes and must hold both ends before ConnectObjects looks them up.
 */
using Mimerex.GenerateNodeRelationshipDiagram.Properties;
using Microsoft.Data.SqlClient;
using Microsoft.Office.Interop.Visio;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;

namespace Mimerex.GenerateNodeRelationshipDiagram
{
    class ProcessFlowDrawer
    {
        /// <summary>
        /// The names ending in 14 are chosen when Visio reports version 12,0 or 14,0; every other
        /// version uses the names without that suffix.
        /// </summary>
        private const string templateNameU14 = "BASFLO_M.VST";

        private const string stencilNameU14 = "BASFLO_M.VSS";

        private const string templateNameU = "BASFLO_M.VSTX";

        private const string stencilNameU = "BASFLO_M.VSSX";
        private const string stencilCustomNameU = "MIMEREX_stencil_nodeRelationship.vssx";
        private const string stencilCustomNameU14 = "MIMEREX_stencil_nodeRelationship.vss";

        private const string dynamicConnectorMasterU = "Dynamic Connector";
        private const string NodeMasterU = "Node";
        private enum LineEnding { NoArrow, FullArrow };
        /// <summary>
        /// Values are formulas written into a connector's EndArrow cell.
        /// </summary>
        private static Dictionary<LineEnding, string> LineEndings = new Dictionary<LineEnding, string>()
        {
            { LineEnding.NoArrow, "=0" },
                    { LineEnding.FullArrow, "=5" },
        };
        private const string MESSAGE_NOT_SAME_PAGE = "Both the shapes are not on the same page.";


        private Application app;
        private Document doc;
        private Document stencil;
        private Document stencilCustom;
        private Documents docs;
        private Masters masters, mastersCustom;
        private Master masterInStencil;
        private Shape connector;
        private Cell beginXCell, endXCell;
        private Page page;




        /// <summary>
        /// Sets the page's placement, routing and connector-blocking styles before Layout so the
        /// automatic layout uses them, then fits the page to its shapes. Under version 12,0 it also
        /// turns on automatic layout and lays out again.
        /// </summary>
        public void PageLayout()
        {
            //Přizpůsobí stránku objektům

            //Nastaví podmínky spojovacích čar
            page.PageSheet.CellsSRC[(short)VisSectionIndices.visSectionObject, (short)VisRowIndices.visRowPageLayout, (short)VisCellIndices.visPLOPlaceStyle].FormulaU = "2";
            page.PageSheet.CellsSRC[(short)VisSectionIndices.visSectionObject, (short)VisRowIndices.visRowPageLayout, (short)VisCellIndices.visPLORouteStyle].FormulaU = "6";
            page.PageSheet.CellsSRC[(short)VisSectionIndices.visSectionObject, (short)VisRowIndices.visRowPageLayout, (short)VisCellIndices.visPLOBlockConnectors].FormulaU = "2";
            page.Layout();

            page.ResizeToFitContents();

            if (app.Version.CompareTo("12,0") == 0)
            {
                page.PageSheet.CellsSRC[(short)VisSectionIndices.visSectionObject, (short)VisRowIndices.visRowPageLayout, (short)VisCellIndices.visPLOAutoLayout].FormulaU = "TRUE";
                page.Layout();
            }
        }

        public Dictionary<int, Shape> shapeDic = new Dictionary<int, Shape>();
        /// <summary>
        /// Position for the next dropped shape. x stays fixed and y grows by one per new node, so
        /// shapes start in a column until PageLayout rearranges them.
        /// </summary>
        private int x = 2, y = 1;

        /// <summary>
        /// dirName is joined to the custom stencil file name by plain concatenation, so it must end
        /// with a directory separator, as the base directory passed by the program does.
        /// </summary>
        public ProcessFlowDrawer(string dirName = "")
        {
            app = new ApplicationClass();

            //Vytvoří novou místní dokument šablony
            if (app.Version.CompareTo("12,0") == 0 || app.Version.CompareTo("14,0") == 0)
                app.Documents.Add(templateNameU14);
            else
                app.Documents.Add(templateNameU);

            docs = app.Documents;

            //Otevře šablonu stinů / obrázků BASFLO_M.VSSX
            if (app.Version.CompareTo("12,0") == 0 || app.Version.CompareTo("14,0") == 0)
                stencil = docs.OpenEx(stencilNameU14, (short)VisOpenSaveArgs.visOpenDocked);
            else
                stencil = docs.OpenEx(stencilNameU, (short)VisOpenSaveArgs.visOpenDocked);

            masters = stencil.Masters;

            //Otevře šablonu vlastních stinů / obrázků MIMEREX_stencil_nodeRelationship.vssx"
            string fullname;
            if (app.Version.CompareTo("12,0") == 0 || app.Version.CompareTo("14,0") == 0)
                fullname = dirName + stencilCustomNameU14;
            else
                fullname = dirName + stencilCustomNameU;

            // Node shapes come only from the custom stencil, so the file must exist at fullname;
            // when it does not, stencilCustom is left null and the next line throws.
            if (System.IO.File.Exists(fullname))
                stencilCustom = docs.OpenEx(fullname, (short)VisOpenSaveArgs.visOpenDocked);

            mastersCustom = stencilCustom.Masters;

            doc = app.ActiveDocument;
            page = doc.Pages.Add();
        }



        private Master GetMaster(string mastername)
        {
            return masters.get_ItemU(mastername);
        }

        private Master GetMasterCustom(string mastername)
        {
            return mastersCustom.get_ItemU(mastername);
        }

        /// <summary>
        /// Drops a shape only the first time a node id is seen, so a node shared by many relations
        /// appears once; DropEndNodeShape does the same for the end node.
        /// </summary>
        public void DropBeginNodeShape(NodeRelation rel)
        {
            if (!shapeDic.ContainsKey(rel.BeginNodeId))
                shapeDic.Add(rel.BeginNodeId, DropNodeShape(rel.BeginName, rel.BeginClass, rel.BeginPath, x, y++));
        }

        public void DropEndNodeShape(NodeRelation rel)
        {
            if (!shapeDic.ContainsKey(rel.EndNodeId))
                shapeDic.Add(rel.EndNodeId, DropNodeShape(rel.EndName, rel.EndClass, rel.EndPath, x, y++));
        }

        /// <summary>
        /// Fills the Node master's custom properties: labels and prompts come from the localized
        /// Resources, and values are Visio string formulas in which each embedded double quote is
        /// doubled to stay inside the quoted literal.
        /// </summary>
        private Shape DropNodeShape(string name, string nodeClass, string path, double x, double y)
        {
            var nodeMaster = GetMasterCustom(NodeMasterU);
            var asset = page.Drop(nodeMaster, x, y);
            asset.Name = name;
            asset.get_CellsU("Prop.Name.Label").Formula = "\"" + Resources.Name + "\"";
            asset.get_CellsU("Prop.Class.Label").Formula = "\"" + Resources.Class + "\"";
            asset.get_CellsU("Prop.Path.Label").Formula = "\"" + Resources.Path + "\"";
            asset.get_CellsU("Prop.Name.Prompt").Formula = "\"" + Resources.NameToolTip + "\"";
            asset.get_CellsU("Prop.Class.Prompt").Formula = "\"" + Resources.ClassToolTip + "\"";
            asset.get_CellsU("Prop.Path.Prompt").Formula = "\"" + Resources.PathToolTip + "\"";
            asset.get_CellsU("Prop.Name").Formula = "\"" + name?.Replace("\"", "\"\"") + "\"";
            asset.get_CellsU("Prop.Class").Formula = "\"" + nodeClass?.Replace("\"", "\"\"") + "\"";
            string dir;
            // Paths over 30 characters keep their last 30, cut at the first slash and prefixed
            // with an ellipsis. For example, the 40-character
            // /root/folderA/folderB/folderC/folderDDDD keeps erA/folderB/folderC/folderDDDD and
            // shows .../folderB/folderC/folderDDDD. path, unlike name and nodeClass, must not be
            // null here.
            if (path.Length > 30)
            {
                string lastdir = path.Substring(path.Length - 30, 30);
                int firstDevPos = lastdir.IndexOf("/");
                dir = "..." + lastdir.Substring(firstDevPos < 0 ? 0 : firstDevPos);
            }
            else
                dir = path;
            asset.get_CellsU("Prop.Path").Formula = "\"" + dir.Replace("\"", "\"\"") + "/\"";
            // The hyperlink holds the full path while Prop.Path may hold the shortened one; both
            // get a trailing slash.
            asset.CellsSRC[(short)VisSectionIndices.visSectionObject, (short)VisRowIndices.visRowHyperlink, (short)VisCellIndices.visHLinkAddress].Formula = "\"" + path.Replace("\"", "\"\"") + "/\"";

            return asset;
        }

        /// <summary>
        /// A relation whose ends were not both dropped is reported on the console and skipped,
        /// rather than failing the whole diagram.
        /// </summary>
        public void ConnectObjects(NodeRelation rel)
        {
            Shape fromShape, toShape;
            if (!shapeDic.TryGetValue(rel.BeginNodeId, out fromShape) || !shapeDic.TryGetValue(rel.EndNodeId, out toShape))
            {
                System.Console.WriteLine("Object is not exist");
                return;
            }

            var arrow = rel.Directional ? LineEnding.FullArrow : LineEnding.NoArrow;
            // LineColor must be an HTML color such as #FF0000, which becomes the Visio formula
            // RGB(255,0,0).
            var color = ColorTranslator.FromHtml(rel.LineColor);
            var lineColor = string.Format("RGB({0},{1},{2})", color.R, color.G, color.B);

            string lineStyle;
            // Maps the relation type's style names to LinePattern values; any other or null style
            // falls back to 1.
            switch (rel.LineStyle)
            {
                case "dashed":
                    lineStyle = "2";
                    break;
                case "dotted":
                    lineStyle = "3";
                    break;
                default:
                    lineStyle = "1";
                    break;
            }
            ConnectShapes(fromShape, toShape, arrow, lineStyle, lineColor);
        }

        /// <summary>
        /// Each call drops a new connector and overwrites the connector and cell fields, so those
        /// fields hold only the last connection. Gluing the begin point to fromShape and the end
        /// point to toShape puts the arrow head, when there is one, at the end node.
        /// </summary>
        private void ConnectShapes(Shape fromShape, Shape toShape, LineEnding lineEnding, string lineStyle, string lineColor)
        {
            // Připojí shapes pomocí dynamického konektoru
            masterInStencil = masters.get_ItemU(dynamicConnectorMasterU);
            //Drop konektoru
            connector = app.ActivePage.Drop(masterInStencil, 0, 0);
            connector.get_Cells("EndArrow").Formula = LineEndings[lineEnding];
            connector.get_Cells("LineColor").FormulaU = lineColor;
            connector.get_Cells("LinePattern").FormulaU = lineStyle;
            beginXCell = connector.CellsSRC[(short)VisSectionIndices.visSectionObject, (short)VisRowIndices.visRowXForm1D, (short)VisCellIndices.vis1DBeginX];
            endXCell = connector.CellsSRC[(short)VisSectionIndices.visSectionObject, (short)VisRowIndices.visRowXForm1D, (short)VisCellIndices.vis1DEndX];
            beginXCell.GlueTo(fromShape.CellsSRC[(short)VisSectionIndices.visSectionObject,
                        (short)VisRowIndices.visRowXFormOut, (short)VisCellIndices.vis1DBeginX]);
            endXCell.GlueTo(toShape.CellsSRC[(short)VisSectionIndices.visSectionObject,
                        (short)VisRowIndices.visRowXFormOut, (short)VisCellIndices.vis1DBeginX]);
        }

        /// <summary>
        /// Scans the page's shapes in order and returns the first with an exactly matching name, or
        /// null when none matches.
        /// </summary>
        public Shape GetShapeByName(string name)
        {
            return (from Shape ashape in page.Shapes
                    where name == ashape.Name
                    select ashape).FirstOrDefault();
        }






    }
}
