using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Threading;
using System.Xml.Linq;
using Xunit;

namespace Security.Tests.AssetWebService
{
    /// <summary>
    /// The asset web service started as the README starts it (fastcgi-mono-server4 behind nginx), on
    /// free ports, over a site folder of its own: the site's markup, its web.config pointed at a fresh
    /// database and at the Azure AD stand-in's keys, the built bin/ linked in.
    /// </summary>
    public sealed class AssetWebServiceSite : IDisposable
    {
        public const string AgentCode = "agent-code", ClientId = "6a1c2b3d-0000-4000-8000-000000000001", TenantId = "0f7e6d5c-0000-4000-8000-000000000002";
        public static readonly XNamespace Ns = "http://www.mimerex.com/webservices";
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";

        public readonly string Dir = TestEnv.NewTempDir();
        public readonly MimerexDatabase Db;
        public readonly string Url, AccessTokenKey;
        readonly Process fastCgi, nginx;

        public AssetWebServiceSite()
        {
            var site = Path.Combine(TestEnv.Root, "001_MimerexAssetWebService");
            Directory.CreateDirectory(Path.Combine(Dir, "autoload"));
            Directory.CreateDirectory(Path.Combine(Dir, "App_Data"));
            Db = new MimerexDatabase("111sp1", $@"
insert into tProperty (sProperty, sPropertyValue, iPropertyValue) values
    ('AssetManagement.WebServiceAgentAuthCode', '{AgentCode}', null), ('AssetManagement.Agent.CreateNewComputers', null, 1),
    ('AssetManagement.WebService.AllowConsoleConnection', null, 1), ('AMAgent.AutoUpdate', null, 1);
insert into tblKind (txtName, intKindCode) values ('Computer name', 3);
select spCreateNodeFromTemplate(5, 'Computer', 2, null, 0, null);
insert into tblProperty (lintNodeId, lintKindId) values (3, 1);
insert into Server (AutoLoadFolder, AutoLoadActive, IsMimerexService) values ('{Dir}/autoload', 1, 1);
insert into tPerson (sPersonName, sPersonLogin, sPersonPassword) values ('Jana', 'jana', '{PasswordHash("secret")}');
insert into tPerson (sPersonName, sPersonLogin, bPersonADAccount) values ('Petr', 'CORP\petr', 1);
insert into tPerson (sPersonName, sPersonLogin, sPersonPassword) values ('Eva', 'eva', '{PasswordHash("secret")}');
insert into tPersonRole (iPersonId, sModule, sRole) values (1, 'AM', 'Administrator'), (2, 'AM', 'Reader'), (3, 'SD', 'Operator');");

            foreach (var markup in new[] { "assetwebservice.asmx", "Global.asax" })
                File.Copy(Path.Combine(site, "src", markup), Path.Combine(Dir, markup));
            TestEnv.Run("ln", $"-s {Path.Combine(site, "src/bin")} {Path.Combine(Dir, "bin")}");
            File.WriteAllText(Path.Combine(Dir, "App_Data/ad-accounts.txt"), "CORP\\petr=ad-pass\n");
            File.WriteAllText(Path.Combine(Dir, "App_Data/aad-metadata.json"),
                $"{{\"issuer\":\"https://login.microsoftonline.com/{TenantId}/v2.0\",\"jwks_uri\":\"{Path.Combine(TestEnv.Bin, "msal-signing-key.jwks.json")}\"}}");
            var config = XDocument.Load(Path.Combine(site, "src/web.config"));
            config.Descendants("add").Single(e => (string)e.Attribute("name") == "Mimerex").SetAttributeValue("connectionString", Db.ConnectionString);
            string Setting(string key) => (string)config.Descendants("add").Single(e => (string)e.Attribute("key") == key).Attribute("value");
            void SetSetting(string key, string value) => config.Descendants("add").Single(e => (string)e.Attribute("key") == key).SetAttributeValue("value", value);
            SetSetting("AAD.ClientId", ClientId);
            SetSetting("AAD.TenantId", TenantId);
            SetSetting("AAD.MetadataAddress", "App_Data/aad-metadata.json");
            AccessTokenKey = Setting("AccessTokenSignatureKey");
            config.Save(Path.Combine(Dir, "web.config"));

            int httpPort = TestEnv.FreePort(), fastCgiPort = TestEnv.FreePort();
            File.WriteAllText(Path.Combine(Dir, "nginx.conf"), "master_process off;\n" + File.ReadAllText(Path.Combine(site, "nginx.conf"))
                .Replace("127.0.0.1:8090", "127.0.0.1:" + httpPort).Replace("127.0.0.1:9090", "127.0.0.1:" + fastCgiPort));
            fastCgi = Start("fastcgi-mono-server4", $"/applications=/:{Dir} /socket=tcp:127.0.0.1:{fastCgiPort}");
            nginx = Start("nginx", $"-p {Dir} -e stderr -c {Dir}/nginx.conf");
            Url = $"http://127.0.0.1:{httpPort}/assetwebservice.asmx";
            for (int i = 0; ; i++)
            {
                try { using (new WebClient().OpenRead(Url + "?wsdl")) break; }
                catch (WebException) when (i < 120) { Thread.Sleep(500); }
            }
        }

        /// <summary>Calls the web method over SOAP 1.1; returns its result element (null for none) or throws the fault as a SoapFault.</summary>
        public XElement Call(string method, params (string Name, object Value)[] parameters)
        {
            var request = (HttpWebRequest)WebRequest.Create(Url);
            request.Method = "POST";
            request.ContentType = "text/xml; charset=utf-8";
            request.Headers["SOAPAction"] = $"\"{Ns.NamespaceName}/{method}\"";
            request.Timeout = 120000;
            var body = new XElement(Ns + method, parameters.Select(p => new XElement(Ns + p.Name, p.Value is byte[] bytes ? Convert.ToBase64String(bytes) : p.Value is bool b ? (object)(b ? "true" : "false") : p.Value)));
            using (var stream = request.GetRequestStream())
                new XDocument(new XElement(Soap + "Envelope", new XElement(Soap + "Body", body))).Save(stream);
            WebResponse response;
            try { response = request.GetResponse(); }
            catch (WebException e) when (e.Response != null) { response = e.Response; }
            using (response)
            {
                var answer = XDocument.Load(response.GetResponseStream()).Descendants(Soap + "Body").Single().Elements().Single();
                if (answer.Name == Soap + "Fault")
                    throw new SoapFault((string)answer.Element("faultstring"));
                return answer.Element(Ns + method + "Result");
            }
        }

        /// <summary>The AmWsException the call ends with ("Type: message").</summary>
        public string Fault(string method, params (string Name, object Value)[] parameters)
        {
            var fault = Assert.Throws<SoapFault>(() => Call(method, parameters));
            var start = fault.Message.IndexOf("AmWsException: ", StringComparison.Ordinal);
            Assert.True(start >= 0, fault.Message);
            return fault.Message.Substring(start + 15).Split('\n')[0];
        }

        /// <summary>An access token of jana, signed in with her password.</summary>
        public string AccessToken() =>
            (string)Call("GetAccessToken", ("refreshToken", (string)Call("LogOn", ("userName", "jana"), ("pswd", "secret"))));

        public static string PasswordHash(string password)
        {
            var salt = Guid.NewGuid().ToByteArray();
            return Convert.ToBase64String(salt.Concat(new Rfc2898DeriveBytes(password, salt, 10000).GetBytes(32)).ToArray());
        }

        Process Start(string program, string arguments)
        {
            var start = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, WorkingDirectory = Dir };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            var process = Process.Start(start);
            process.OutputDataReceived += (s, e) => { };
            process.ErrorDataReceived += (s, e) => { };
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            return process;
        }

        public void Dispose()
        {
            foreach (var process in new[] { nginx, fastCgi })
            {
                process.Kill();
                process.WaitForExit();
            }
            Db.Dispose();
        }
    }

    public class SoapFault : Exception
    {
        public SoapFault(string message) : base(message) { }
    }
}
