/*
 * Turns an XML document describing stored variables into a DataTable, with one typed column per
 * variable and one row per value position. The file-path and XML-string overloads each load an
 * XmlDocument and pass it to the XmlDocument overload, which does all the work. That overload
 * collects variable elements by type, builds a column for each, gathers each variable's child
 * values into a list keyed by column name, and then fills the rows from those lists.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;

// IWHelper - IntelliWedge Helper
namespace SYTAREX.Services {
  public class IWHelper {

    public static DataTable FPObjectStorageObjectFileToDataTable(string FileName) {
      XmlDocument Doc = new XmlDocument();
      // With no resolver set, the loader does not fetch external resources such as DTDs or
      // external entities referenced by the XML.
      Doc.XmlResolver = null;
      Doc.Load(FileName);

      return FPObjectStorageObjectToDataTable(Doc);
    }

    public static DataTable FPObjectStorageObjectToDataTable(string XML) {
      XmlDocument Doc = new XmlDocument();
      Doc.XmlResolver = null;
      Doc.LoadXml(XML);

      return FPObjectStorageObjectToDataTable(Doc);
    }

    public static DataTable FPObjectStorageObjectToDataTable(XmlDocument doc) {
      DataTable Table = new DataTable();
      DataColumn column;

      // Dictionary contains the column name and an array of the variable contents
      Dictionary<string, List<string>> dc = new Dictionary<string, List<string>>();

      XmlElement el = doc.DocumentElement;
      // If the root element is not named "Variables" with Type "Storage Object", the method
      // returns an empty table with no columns.
      if (el.GetAttribute("Name") == "Variables" &&
          el.GetAttribute("Type") == "Storage Object") {
        // Collect a List of all Variable nodes
        var nl = new List<XmlNodeList>();
        // The "//" queries match elements at any depth. Columns are added in this order, so they
        // are grouped by element type: String, Double, Bool, Int32, Int16, then Float.
        nl.Add(doc.SelectNodes("//String"));
        nl.Add(doc.SelectNodes("//Double"));
        nl.Add(doc.SelectNodes("//Bool"));
        nl.Add(doc.SelectNodes("//Int32"));
        nl.Add(doc.SelectNodes("//Int16"));
        nl.Add(doc.SelectNodes("//Float"));

        // Iterate over all variables
        foreach (XmlNodeList nodeList in nl) {
          foreach (XmlElement node in nodeList) {
            // Out of range variables (max # allowd by fp) are ignored
            if (node.GetAttribute("Style") != "0") {
              string varName = node.GetAttribute("Name");
              Type varType;
              switch (node.Name) {
                case "Int16":
                // Int16 values share the Int32 column type. Only String elements reach the default
                // branch.
                case "Int32":
                  varType = typeof(Int32);
                  break;
                case "Float":
                  varType = typeof(Single);
                  break;
                case "Double":
                  varType = typeof(Double);
                  break;
                case "Bool":
                  varType = typeof(Boolean);
                  break;
                default:
                  varType = typeof(String);
                  break;
              }
              column = new DataColumn(varName, varType);
              // A second variable with the same Name makes Columns.Add throw
              // DuplicateNameException.
              Table.Columns.Add(column);

              // Create the Value list
              List<string> varValues = new List<string>();

              // Every child node counts as one value, text nodes included, and its InnerText is
              // stored.
              foreach (XmlNode valueItem in node.SelectNodes("child::node()")) {
                varValues.Add(valueItem.InnerText);
              }
              dc.Add(column.ColumnName, varValues);
            }
          }
        }

        // Finally we can create the rows with value
        int rowCount = dc.Count > 0 ? dc.First().Value.Count : 0;

        // The row count comes from the first collected variable. Every other variable needs at
        // least that many values, or indexing at ctr throws.
        for (int ctr = 0; ctr < rowCount; ctr++) {
          DataRow row = Table.NewRow();
          foreach (DataColumn col in Table.Columns) {
            // The text is converted to the column's type when it is assigned; for example, "5"
            // becomes 5 in an Int32 column. Text that cannot be converted throws.
            row[col.ColumnName] = dc[col.ColumnName][ctr];
          }
          Table.Rows.Add(row);
        }
      }

      return Table;
    }

  }
}
