using System;
using System.Xml;
using SYTAREX.Extensions;
using SYTAREX.Services;

namespace SytarexServices
{
    /// <summary>
    /// Example: a few SYTAREX services at work. Converts values, writes an object's properties to
    /// XML and reads them back, keeps settings in the registry (Mono's, under ~/.mono/registry),
    /// compares version numbers, turns an HTML page into text and logs through the MessageBroker.
    /// </summary>
    class Program
    {
        public class Inspection
        {
            public string Name { get; set; }
            [XMLSerializeName("mm")]
            public double Depth { get; set; }
            public int Hits { get; set; }
            public bool Detected { get; set; }
            [XMLDoNotSerialize]
            public string Note { get; set; }
        }

        static void Main()
        {
            Console.WriteLine("ToBool(\"1\") = {0}, ToInt(\"42\") = {1}, ToDecimal(null, 7) = {2}",
                SafeDataCaster.ToBool("1"), SafeDataCaster.ToInt("42"), SafeDataCaster.ToDecimal(null, 7));
            Console.WriteLine("Date of 20240305: {0}", SafeDataCaster.ToDate(20240305).ToString("yyyy-MM-dd"));

            var doc = new XmlDocument();
            var node = doc.AppendChild(doc.CreateElement("Inspection")) as XmlElement;
            node.SerializeObject(new Inspection { Name = "Weld 7", Depth = 2.5, Hits = 3, Detected = true, Note = "not stored" });
            Console.WriteLine("XML: " + doc.OuterXml);
            var back = new Inspection();
            node.DeSerializeObject(back);
            Console.WriteLine("Read back: {0}, {1} mm, {2} hits, detected {3}, note '{4}'", back.Name, back.Depth, back.Hits, back.Detected, back.Note);

            sytarexRegistry.AppSetting.Save("LastReport", "Weld 7", "Example");
            GlobalUnits.System = UnitsSystems.Imperial;
            Console.WriteLine("Setting LastReport = {0}, units {1} (HKCU\\Software\\{2})",
                sytarexRegistry.AppSetting.Load("LastReport", "", "Example"), GlobalUnits.System, sytarexRegistry.ProductName);

            Console.WriteLine("2.1.0.5 newer than 2.0.9.0: {0}",
                Utility.VersionNumber("2.1.0.5") > Utility.VersionNumber("2.0.9.0"));

            const string page = "<html><head><title>Report &amp; notes</title></head><body><h1>Depth &gt; 2 mm</h1><p>&ldquo;Crack&rdquo; found&hellip;</p></body></html>";
            Console.WriteLine("Page title: {0}; text: {1}", sytarexWeb.Title(page), sytarexWeb.Text(page));

            var broker = new MessageBroker();
            broker.DiagLogEvent += text => Console.WriteLine("Log: " + text);
            GlobalUnits.DiagLogLevel = DiagLogLevel.Information;
            broker.DiagLog(DiagLogLevel.Error, "shown: errors pass at level Information");
            broker.DiagLog(DiagLogLevel.Debugging, "not shown: debugging is above Information");
        }
    }
}
