// Part of the SelectPdf stand-in: drives Debian's headless Chromium over the DevTools protocol
// (--remote-debugging-pipe: JSON messages ended by a NUL byte, read from fd 3 and written to fd 4,
// here the standard input and output of the shell that starts it) to print one page to PDF.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace SelectPdf
{
    static class Chromium
    {
        const int TimeoutMilliseconds = 120000;

        /// <summary>Sizes and margins in points; the browser window in pixels (height 0: Chromium's own).</summary>
        internal static byte[] PrintToPdf(string url, string media, int windowWidth, int windowHeight, float scale,
            float pageWidth, float pageHeight, float marginLeft, float marginRight, float marginTop, float marginBottom, out string consoleLog)
        {
            var profile = Path.Combine(Path.GetTempPath(), "selectpdf-chromium-" + Guid.NewGuid().ToString("N"));
            var command = "exec chromium --headless --no-sandbox --disable-gpu --no-first-run --disable-background-networking"
                + " --disable-component-update --disable-sync --user-data-dir=" + profile
                + " --remote-debugging-pipe 3<&0 4>&1 0</dev/null 1>/dev/null 2>/dev/null";
            var psi = new ProcessStartInfo("/bin/sh", "-c \"" + command + "\"") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
            using (var process = Process.Start(psi))
            using (new Timer(_ => Kill(process), null, TimeoutMilliseconds, Timeout.Infinite))
            {
                var session = new Session(process);
                try
                {
                    var target = (string)session.Call("Target.createTarget", new JObject { ["url"] = "about:blank" })["targetId"];
                    session.Id = (string)session.Call("Target.attachToTarget", new JObject { ["targetId"] = target, ["flatten"] = true })["sessionId"];
                    session.Call("Page.enable", new JObject());
                    session.Call("Runtime.enable", new JObject());
                    session.Call("Emulation.setEmulatedMedia", new JObject { ["media"] = media });
                    session.Call("Emulation.setDeviceMetricsOverride", new JObject { ["width"] = windowWidth, ["height"] = windowHeight, ["deviceScaleFactor"] = 1, ["mobile"] = false });
                    session.Events.Clear();
                    var navigation = session.Call("Page.navigate", new JObject { ["url"] = url });
                    if (navigation["errorText"] != null)
                        throw new Exception("Could not load " + url + ": " + navigation["errorText"]);
                    session.WaitFor("Page.loadEventFired");
                    var pdf = session.Call("Page.printToPDF", new JObject
                    {
                        ["printBackground"] = true, ["scale"] = scale,
                        ["paperWidth"] = pageWidth / 72, ["paperHeight"] = pageHeight / 72,
                        ["marginLeft"] = marginLeft / 72, ["marginRight"] = marginRight / 72,
                        ["marginTop"] = marginTop / 72, ["marginBottom"] = marginBottom / 72,
                    });
                    consoleLog = session.ConsoleLog.ToString();
                    return Convert.FromBase64String((string)pdf["data"]);
                }
                finally
                {
                    session.Id = null;
                    try { session.Send("Browser.close", new JObject()); } catch (IOException) { }
                    process.WaitForExit(10000);
                    try { Directory.Delete(profile, true); } catch (IOException) { }
                }
            }
        }

        static void Kill(Process process)
        {
            try { process.Kill(); } catch (InvalidOperationException) { }
        }

        class Session
        {
            readonly Stream input, output;
            readonly MemoryStream pending = new MemoryStream();
            int lastId;
            internal string Id;
            internal readonly StringBuilder ConsoleLog = new StringBuilder();
            internal readonly HashSet<string> Events = new HashSet<string>();

            internal Session(Process process)
            {
                input = process.StandardInput.BaseStream;
                output = new BufferedStream(process.StandardOutput.BaseStream);
            }

            internal int Send(string method, JObject parameters)
            {
                var message = new JObject { ["id"] = ++lastId, ["method"] = method, ["params"] = parameters };
                if (Id != null)
                    message["sessionId"] = Id;
                var bytes = Encoding.UTF8.GetBytes(message.ToString(Newtonsoft.Json.Formatting.None) + "\0");
                input.Write(bytes, 0, bytes.Length);
                input.Flush();
                return lastId;
            }

            internal JObject Call(string method, JObject parameters)
            {
                var id = Send(method, parameters);
                var answer = Read(message => (int?)message["id"] == id);
                if (answer["error"] != null)
                    throw new Exception(method + ": " + answer["error"]["message"]);
                return (JObject)answer["result"];
            }

            /// <summary>Returns once the event has come, also when it came while waiting for an answer.</summary>
            internal void WaitFor(string eventName)
            {
                if (!Events.Contains(eventName))
                    Read(message => (string)message["method"] == eventName);
            }

            JObject Read(Func<JObject, bool> wanted)
            {
                while (true)
                {
                    int b;
                    while ((b = output.ReadByte()) > 0)
                        pending.WriteByte((byte)b);
                    if (b < 0)
                        throw new Exception("Chromium ended without printing the page (is the Debian package chromium installed?)");
                    var message = JObject.Parse(Encoding.UTF8.GetString(pending.ToArray()));
                    pending.SetLength(0);
                    if (message["method"] != null)
                        Events.Add((string)message["method"]);
                    if ((string)message["method"] == "Runtime.consoleAPICalled")
                    {
                        ConsoleLog.Append(message["params"]["type"]).Append(':');
                        foreach (var argument in message["params"]["args"])
                            ConsoleLog.Append(' ').Append(argument["value"] ?? argument["description"]);
                        ConsoleLog.AppendLine();
                    }
                    if (wanted(message))
                        return message;
                }
            }
        }
    }
}
