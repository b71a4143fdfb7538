using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Threading;
using System.Xml;
using SYTAREX.Extensions;
using SYTAREX.Services;
using Xunit;

namespace Security.Tests.Sytarex
{
    // 025_SYTAREX: the conversions, the XML (de)serialization and the registry settings the other
    // parts rest on.
    public class ServicesTests
    {
        [Fact]
        public void ConversionsFollowTheirRules()
        {
            Assert.True(SafeDataCaster.ToBool("10"));
            Assert.False(SafeDataCaster.ToBool("0.5", true));
            Assert.False(SafeDataCaster.ToBool(-1, true));
            Assert.True(SafeDataCaster.ToBool("yes", true));
            Assert.Equal(1, SafeDataCaster.ToInt(4294967297L));
            Assert.Equal(3m, SafeDataCaster.ToDecimal("", 3));
            Assert.Equal(new DateTime(2024, 3, 5), SafeDataCaster.ToDateTime(20240305));
            Assert.Equal(DateTime.MinValue, SafeDataCaster.ToDateTime("2024-03-05"));
            Assert.Equal(new DateTime(2024, 3, 5), SafeDataCaster.ToDate(new DateTime(2024, 3, 5, 14, 30, 0)).DateTime);
        }

        [Fact]
        public void NoDateGivesTheMinimumOffsetInAZoneAheadOfUtc()
        {
            var tz = Environment.GetEnvironmentVariable("TZ");
            Environment.SetEnvironmentVariable("TZ", "Asia/Tokyo");
            TimeZoneInfo.ClearCachedData();
            try
            {
                Assert.Equal(DateTimeOffset.MinValue, SafeDataCaster.ToDateTimeOffset(null));
                Assert.Equal(DateTimeOffset.MinValue, SafeDataCaster.ToDateTimeOffset("2024-03-05"));
            }
            finally
            {
                Environment.SetEnvironmentVariable("TZ", tz);
                TimeZoneInfo.ClearCachedData();
            }
        }

        public class Sample
        {
            public int Count { get; set; }
            public short Small { get; set; }
            public long Big { get; set; }
            public float Ratio { get; set; }
            public double Depth { get; set; }
            public decimal Price { get; set; }
            public bool Active { get; set; }
            [XMLSerializeName("label")]
            public string Name { get; set; }
            [XMLDoNotSerialize]
            public string Secret { get; set; }
            public string ReadOnly => "not stored";
        }

        [Fact]
        public void ObjectRoundTripsThroughXmlAttributes()
        {
            var doc = new XmlDocument();
            var node = (XmlElement)doc.AppendChild(doc.CreateElement("Sample"));
            node.SerializeObject(new Sample { Count = 7, Small = -3, Big = 9000000000L, Ratio = 0.5f, Depth = 2.25, Price = 19.99m, Active = true, Name = "weld", Secret = "s" });

            Assert.Equal("weld", node.GetAttribute("label"));
            Assert.False(node.HasAttribute("Secret"));
            Assert.False(node.HasAttribute("ReadOnly"));

            var back = new Sample { Secret = "kept" };
            node.DeSerializeObject(back);
            Assert.Equal(7, back.Count);
            Assert.Equal(-3, back.Small);
            Assert.Equal(9000000000L, back.Big);
            Assert.Equal(0.5f, back.Ratio);
            Assert.Equal(2.25, back.Depth);
            Assert.Equal(19.99m, back.Price);
            Assert.True(back.Active);
            Assert.Equal("weld", back.Name);
            Assert.Equal("kept", back.Secret);

            // Missing attributes read as the type's zero or empty value.
            node.RemoveAllAttributes();
            node.DeSerializeObject(back);
            Assert.Equal(0, back.Count);
            Assert.Equal(0L, back.Big);
            Assert.False(back.Active);
            Assert.Equal("", back.Name);
        }

        [Fact]
        public void XmlFilesReadBackTheirNodesDatesAndNumbers()
        {
            var doc = new XmlDocument();
            doc.LoadXml("<?xml version=\"1.0\"?><Variables Name=\"Variables\" Type=\"Storage Object\"><!-- saved --><String Name=\"Weld\" Style=\"1\"><V>W7</V><V>W8</V></String></Variables>");
            Assert.Equal("W8", IWHelper.FPObjectStorageObjectToDataTable(doc).Rows[1]["Weld"]);
            var node = doc.DocumentElement;
            Assert.Equal("String", node.FindNode("string").Name);
            node.AddAttribute("Inspected", new DateTime(2024, 3, 5));
            Assert.Equal(new DateTime(2024, 3, 5), node.GetAttributeDate("Inspected"));

            // Read on a machine whose culture has "," as the decimal separator.
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                node.AddAttribute("Ratio", 0.5f);
                Assert.Equal(0.5f, node.GetAttributeFloat("Ratio"));
                node.SerializeObject(new Sample { Depth = 2.25, Price = 19.99m });
                var back = new Sample();
                node.DeSerializeObject(back);
                Assert.Equal(2.25, back.Depth);
                Assert.Equal(19.99m, back.Price);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void SettingsAreKeptInTheRegistry()
        {
            var key = "Test" + Guid.NewGuid().ToString("N");
            sytarexRegistry.AppSetting.Save(key, "value", "Grid");
            Assert.Equal("value", sytarexRegistry.AppSetting.Load(key, "default", "Grid"));
            Assert.Equal("default", sytarexRegistry.AppSetting.Load(key, "default"));
            sytarexRegistry.AppSetting.SaveInt(key, 12);
            Assert.Equal(12, sytarexRegistry.AppSetting.LoadInt(key));
            Assert.True(sytarexRegistry.AppSetting.SettingExists(key));

            // A colour saved the way StaticAppSettings.Set(Color) saves it reads back in a later session.
            sytarexRegistry.SaveSettingInt(key + "Color", Color.FromArgb(255, 10, 20, 30).ToArgb());
            Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), StaticAppSettings.GetColor(key + "Color").ToArgb());

            var units = GlobalUnits.System;
            GlobalUnits.System = UnitsSystems.Imperial;
            Assert.Equal("I", sytarexRegistry.LoadSetting("GlobalUnitsSystem", ""));
            GlobalUnits.System = units;
        }

        [Fact]
        public void MailThatCannotReachTheServerIsReportedUnsent()
        {
            var mail = new SMTPMail { SMTPServer = "127.0.0.1", SMTPPort = TestEnv.FreePort(), SendAsync = false, MailTo = "inspector@company.example" };
            Assert.False(mail.Send());
            Assert.False(mail.Send(new[] { "a@company.example", "b@company.example" }));
        }

        [Fact]
        public void MailWithTheDefaultSettingsSendsNoLoginOverAPlainConnection()
        {
            var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            var lines = new List<string>();
            var server = System.Threading.Tasks.Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                using (var reader = new System.IO.StreamReader(client.GetStream()))
                using (var writer = new System.IO.StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\r\n" })
                {
                    writer.WriteLine("220 mail");
                    for (string line; (line = reader.ReadLine()) != null; lines.Add(line))
                        writer.WriteLine(line.StartsWith("EHLO") ? "250-mail\r\n250 AUTH PLAIN" : "502 no");
                }
            });
            new SMTPMail { SMTPServer = "127.0.0.1", SMTPPort = ((System.Net.IPEndPoint)listener.LocalEndpoint).Port, SendAsync = false, MailTo = "inspector@company.example" }.Send();
            server.Wait(10000);
            listener.Stop();
            Assert.DoesNotContain(lines, line => line.StartsWith("AUTH"));
        }

        [Fact]
        public void RecentFilesAreKeptWithoutAMenu()
        {
            var list = new RecentFileList();
            list.AddRecentFile("/tmp/weld.csv");
            Assert.Equal("/tmp/weld.csv", sytarexRegistry.LoadSetting("RecentFile1", "", "RecentFiles"));
            list.RemoveRecentFile("/tmp/weld.csv");
            Assert.Equal("", sytarexRegistry.LoadSetting("RecentFile1", "", "RecentFiles"));
        }

        [Fact]
        public void DiagnosticsPassAtOrBelowTheGlobalLevel()
        {
            var broker = new MessageBroker();
            var lines = new List<string>();
            broker.DiagLogEvent += lines.Add;
            var level = GlobalUnits.DiagLogLevel;
            GlobalUnits.DiagLogLevel = DiagLogLevel.Information;
            broker.DiagLog(DiagLogLevel.Error, "error");
            broker.DiagLog(DiagLogLevel.Information, "information");
            broker.DiagLog(DiagLogLevel.Debugging, "debugging");
            GlobalUnits.DiagLogLevel = level;
            Assert.Equal(new[] { "error", "information" }, lines);
        }

        [Fact]
        public void WebPageTextHasEntitiesInPlainText()
        {
            Assert.Equal("Depth > 2 mm & \"Crack\" - found...",
                sytarexWeb.Text("<html><body><h1>Depth &gt; 2 mm &amp; &ldquo;Crack&rdquo; &ndash; found&hellip;</h1><script>x()</script></body></html>"));
        }

        // Points the web proxy at the local listener while run runs, then puts it back and stops the listener.
        static void ThroughLocalProxy(System.Net.Sockets.TcpListener listener, Action run)
        {
            var defaultProxy = System.Net.WebRequest.DefaultWebProxy;
            System.Net.WebRequest.DefaultWebProxy = new System.Net.WebProxy("127.0.0.1", ((System.Net.IPEndPoint)listener.LocalEndpoint).Port);
            try
            {
                run();
            }
            finally
            {
                System.Net.WebRequest.DefaultWebProxy = defaultProxy;
                listener.Stop();
            }
        }

        [Fact]
        public void TranslationSendsTheWholeTextInTheQuery()
        {
            // A local listener stands in as the web proxy, so no request leaves the machine.
            var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            string requestLine = null;
            var proxy = System.Threading.Tasks.Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                using (var reader = new System.IO.StreamReader(client.GetStream()))
                {
                    requestLine = reader.ReadLine();
                    var reply = System.Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: 0\r\nConnection: close\r\n\r\n");
                    client.GetStream().Write(reply, 0, reply.Length);
                }
            });
            ThroughLocalProxy(listener, () =>
            {
                sytarexWeb.Translate("Weld #7 & crack + pit", sytarexWeb.LangPair.EnglishToGerman);
                proxy.Wait(10000);
            });
            Assert.Contains("?text=Weld%20%237%20%26%20crack%20%2B%20pit&langpair=en%7Cde ", requestLine);
        }

        [Fact]
        public void PagesDownloadOneAfterAnotherOnAKeptAliveConnection()
        {
            // A local listener stands in as the web proxy and keeps each connection open after its reply.
            var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            System.Threading.Tasks.Task.Run(() =>
            {
                while (true)
                {
                    var client = listener.AcceptTcpClient();
                    System.Threading.Tasks.Task.Run(() =>
                    {
                        var reader = new System.IO.StreamReader(client.GetStream());
                        var reply = System.Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: 6\r\n\r\nWeld 7");
                        for (string line; (line = reader.ReadLine()) != null; )
                            if (line == "")
                                client.GetStream().Write(reply, 0, reply.Length);
                    });
                }
            });
            ThroughLocalProxy(listener, () =>
            {
                var downloads = System.Threading.Tasks.Task.Run(() => sytarexWeb.DownloadURL("http://weld.example/a") + sytarexWeb.DownloadURL("http://weld.example/b") + sytarexWeb.DownloadURL("http://weld.example/c"));
                Assert.True(downloads.Wait(10000));
                Assert.Equal("Weld 7Weld 7Weld 7", downloads.Result);
            });
        }

        [Fact]
        public void ReplySentInTwoPiecesIsReadWhole()
        {
            // The service listens on its fixed local port.
            var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 750);
            listener.Start();
            var server = System.Threading.Tasks.Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                {
                    var stream = client.GetStream();
                    var buffer = new byte[256];
                    stream.Read(buffer, 0, buffer.Length);
                    stream.Write(System.Text.Encoding.ASCII.GetBytes("{Weld = 7,"), 0, 10);
                    Thread.Sleep(20);
                    stream.Write(System.Text.Encoding.ASCII.GetBytes(" Depth = 2}"), 0, 11);
                    while (stream.Read(buffer, 0, buffer.Length) > 0) { }
                }
            });
            var service = new SocketService();
            try
            {
                Assert.True(service.Connect());
                service.Send(null, "{Get Weld, Depth}");
                service.Receive();
                service.Wait();
                Assert.Equal("{Weld = 7, Depth = 2}", service.GetCurrentData());
            }
            finally
            {
                service.Disconnect();
                server.Wait(10000);
                listener.Stop();
            }
        }

        [Fact]
        public void SafeSetterTakesANull()
        {
            var sample = new Sample { Name = "weld", Count = 7 };
            Munger.SetPropertySafe(sample, "Name", null);
            Munger.SetPropertySafe(sample, "Count", null);
            Assert.Null(sample.Name);
            Assert.Equal(0, sample.Count);
        }

        [Fact]
        public void CsvLinesSplitAtTheFirstCommaAndTrim()
        {
            var dictionary = new Dictionary<string, string>();
            dictionary.LoadFromCSVString("name , Weld 7\r\nnote, a, b\nempty");
            Assert.Equal("Weld 7", dictionary["name"]);
            Assert.Equal("a, b", dictionary["note"]);
            Assert.Equal("", dictionary["empty"]);

            // NotIn drops repeats, CSV leads with a comma.
            Assert.Equal(",b,a", new UUIDList("b", "a", "b", "c").NotIn(new UUIDList("c")).CSV());
        }

        [Fact]
        public void PatternTextBetweenKeysIsMatchedLiterally()
        {
            var parts = new PatternMatcherDictionary("{name} ({size}).{ext}", "Weld 7 (2 mm).csv");
            Assert.Equal("Weld 7", parts["name"]);
            Assert.Equal("2 mm", parts["size"]);
            Assert.Equal("csv", parts["ext"]);
        }
    }
}
