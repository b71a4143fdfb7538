using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Xml.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Security.Tests.MonitorSUGEF
{
    /// <summary>
    /// 003's outside services as their stand-ins (stubs/servers: the SUGEF portals, the BCCR
    /// sign-in and the backend) on free ports, and an AppDomain whose MonitorSUGEF configuration
    /// points at them, where 003's code runs as the program runs it.
    /// </summary>
    public sealed class SugefStandIns : IDisposable
    {
        public const long CustomerId = 1001;
        public const string Person = "0101110111";
        private readonly List<Process> servers = new List<Process>();
        private static readonly HttpClient client = new HttpClient();

        public SugefStandIns(string personMessage = null, int refusedUploads = 0)
        {
            int portal = TestEnv.FreePort(), bccr = TestEnv.FreePort(), backend = TestEnv.FreePort();
            BackendUrl = "http://127.0.0.1:" + backend;
            var datos = new
            {
                personas = new Dictionary<string, object>
                {
                    [Person] = new { nombre = "ANA", apellido1 = "MORA", apellido2 = "SOTO", mensaje = personMessage,
                                     operaciones = new[] { new { entidad = "BANCO UNO", tipo = "Consumo", moneda = "Colones", saldo = 1500000, atraso = 0 } } }
                },
                entidades = new Dictionary<string, string> { ["3101123456"] = "FINANCIERA EJEMPLO S.A." },
                cargasRechazadas = refusedUploads
            };
            File.WriteAllText(Path.Combine(Folder, "datos.json"), JsonConvert.SerializeObject(datos));
            servers.Add(TestEnv.StartServer("bccr.py", $"--port {bccr}", bccr));
            servers.Add(TestEnv.StartServer("sugef.py", $"--port {portal} --bccr-port {bccr} --datos \"{Folder}/datos.json\"", portal));
            servers.Add(TestEnv.StartServer("backend.py", $"--port {backend} --usuario ana:clave:2:ana@example.com --cliente {CustomerId}:7", backend));
            Run("openssl", $"req -x509 -newkey rsa:2048 -nodes -days 30 -subj \"/CN=JUAN PEREZ/serialNumber=CPF-01-2345-6789\" -outform DER -out \"{Folder}/firmante.der\" -keyout \"{Folder}/firmante.key\"");

            var settings = new Dictionary<string, string>
            {
                ["CustomerId"] = CustomerId.ToString(),
                ["EndPointRoot"] = BackendUrl,
                ["RutaReporteAlmacenamiento"] = Directory.CreateDirectory(Path.Combine(Folder, "reportes")).FullName,
                ["CedulaAutorizado"] = "3101123456",
                ["NombreAutorizado"] = "FINANCIERA EJEMPLO S.A.",
                ["TipoAutorizado"] = "Persona Jurídica Nacional",
                ["GaudiIntegrado"] = "true",
                ["GaudiUrl"] = $"http://127.0.0.1:{bccr}/gaudi/confirmar",
                ["ChromeBinaryPath"] = "/usr/bin/chromium",
                ["ChromeDriverPath"] = "/usr/bin/chromedriver",
                ["ChromeArguments"] = "--headless=new;--no-sandbox;--disable-gpu;--disable-dev-shm-usage;--disable-background-networking;--disable-component-update;--disable-sync;--no-first-run;--ignore-certificate-errors;" +
                                      $"--host-resolver-rules=MAP cic.sugef.fi.cr 127.0.0.1:{portal},MAP oauth2.bccr.fi.cr 127.0.0.1:{bccr}",
                ["IntervaloConsultaSegundos"] = "1",
                ["TamanoChunkLote"] = "2",
            };
            string config = Path.Combine(Folder, "MonitorSUGEF.exe.config");
            new XElement("configuration", new XElement("appSettings", settings.Select(x => new XElement("add", new XAttribute("key", x.Key), new XAttribute("value", x.Value))))).Save(config);
            Domain = AppDomain.CreateDomain("MonitorSUGEF-" + Guid.NewGuid().ToString("N"), null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config });
        }

        public string Folder { get; } = TestEnv.NewTempDir();
        public string BackendUrl { get; }
        public AppDomain Domain { get; }

        public string ReportFolder => Path.Combine(Folder, "reportes");

        /// <summary>Runs a static method in the program's domain with the given data (read there with AppDomain.CurrentDomain.GetData), and gives back that domain.</summary>
        public AppDomain Run(CrossAppDomainDelegate callback, params (string Name, object Value)[] data)
        {
            Domain.SetData("certificado", Path.Combine(Folder, "firmante.der"));
            foreach (var (name, value) in data)
            {
                Domain.SetData(name, value);
            }

            Domain.DoCallBack(callback);
            return Domain;
        }

        /// <summary>Calls the backend stand-in and gives its JSON answer.</summary>
        public JToken Api(HttpMethod method, string path, object body = null)
        {
            var request = new HttpRequestMessage(method, BackendUrl + path);
            if (body != null)
            {
                request.Content = new StringContent(JsonConvert.SerializeObject(body), Encoding.UTF8, "application/json");
            }

            var response = client.SendAsync(request).Result;
            return JToken.Parse(response.Content.ReadAsStringAsync().Result);
        }

        /// <summary>A request as a requester makes it in the backend: a CIC request with the person's signature and identification images.</summary>
        public string NewCicRequest(int jobType)
        {
            return (string)Api(HttpMethod.Post, "/api/request/cic", new
            {
                CustomerId, JobType = jobType, Identification = Person, IdentificationType = 1, PersonName = "ANA MORA SOTO",
                Signature = Image("firma"), IdDocumentFront = Image("frente"), IdDocumentBack = Image("reverso")
            })["RequestID"];
        }

        public static byte[] Image(string text)
        {
            using (var bitmap = new Bitmap(320, 200))
            using (var graphics = Graphics.FromImage(bitmap))
            using (var stream = new MemoryStream())
            {
                graphics.Clear(Color.White);
                graphics.DrawString(text, SystemFonts.DefaultFont, Brushes.Black, 20, 80);
                bitmap.Save(stream, ImageFormat.Png);
                return stream.ToArray();
            }
        }

        /// <summary>The signer's certificate (with its SERIALNUMBER), inside the program's domain.</summary>
        public static X509Certificate2 Certificate()
        {
            return new X509Certificate2(File.ReadAllBytes((string)AppDomain.CurrentDomain.GetData("certificado")));
        }

        public void Dispose()
        {
            try { AppDomain.Unload(Domain); } catch (Exception) { }
            foreach (var server in servers)
            {
                try { server.Kill(); } catch (Exception) { }
            }
        }

        private static void Run(string program, string arguments)
        {
            using (var process = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardError = true }))
            {
                process.StandardError.ReadToEnd();
                process.WaitForExit();
            }
        }
    }
}
