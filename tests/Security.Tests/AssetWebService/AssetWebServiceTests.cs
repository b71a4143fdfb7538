using System;
using System.Data;
using System.IdentityModel.Tokens.Jwt;
using System.IO;
using System.Linq;
using System.Security.Claims;
using System.Text;
using System.Xml.Linq;
using System.Xml.Serialization;
using AzureLogin;
using Microsoft.IdentityModel.Tokens;
using Xunit;

namespace Security.Tests.AssetWebService
{
    public class AssetWebServiceTests : IClassFixture<AssetWebServiceSite>
    {
        static readonly XmlSerializer Recordsets = new XmlSerializer(typeof(DataSet));
        readonly AssetWebServiceSite site;

        public AssetWebServiceTests(AssetWebServiceSite site) => this.site = site;

        static byte[] Sql(string text) => Encoding.UTF8.GetBytes(text);

        static DataSet Recordset(XElement result) => (DataSet)Recordsets.Deserialize(new MemoryStream(Convert.FromBase64String(result.Value)));

        static byte[] Bytes(DataSet recordset)
        {
            var stream = new MemoryStream();
            Recordsets.Serialize(stream, recordset);
            return stream.ToArray();
        }

        [Fact]
        public void AgentCreatesItsComputerAndUploadsThePendingDetectionToTheAutoLoadFolder()
        {
            (string, object) auth = ("auth", AssetWebServiceSite.AgentCode), computer = ("computerName", "pc-9.corp.local");
            Assert.StartsWith("AuthenticationFailed", site.Fault("NextScheduledDetection", ("auth", "wrong"), computer));
            Assert.Equal("9999-12-31T23:59:59.9999999Z", site.Call("NextScheduledDetection", auth, computer).Value);
            var node = site.Db.Query("select lintNodeId from tblProperty where txtValue = 'pc-9.corp.local'");
            Assert.Equal("New computers|/New computers", site.Db.Query($"select p.txtName, n.txtPath from tblNode n join tblNode p on p.intNodeId = n.lintParentId where n.intNodeId = {node}"));

            var detection = site.Db.Query($@"insert into tblDetect (lintDetectKindId, lintComputerNodeId, dteRqCreated) values (2, {node}, '2026-01-02 03:04:05');
insert into tblDetectOpts (lintDetectId, lintDetectMethodId, bolSwFull, txtSwInclude) values (lastval(), 7, 1, 'C:\Program Files');
select max(intDetectId) from tblDetect;");
            Assert.Equal("2026-01-02T03:04:05Z", site.Call("NextScheduledDetection", auth, ("computerName", "PC-9.corp.local")).Value);
            Assert.Equal(@"<?xml version=""1.0"" encoding=""utf-8"" standalone=""no""?><detection><software type=""full""><include>C:\Program Files</include><exclude></exclude></software></detection>",
                site.Call("BeginDetection", auth, computer).Value);

            var session = site.Call("BeginDetectionUpload", auth, computer, ("detectionKind", 2)).Value;
            site.Call("DetectionUploadPart", ("sessionId", session), ("data", Sql("<software>Office")), ("length", 16));
            site.Call("DetectionUploadPart", ("sessionId", session), ("data", Sql("</software>--")), ("length", 11));
            site.Call("DetectionUploadComplete", ("sessionId", session));
            Assert.Equal("<software>Office</software>", File.ReadAllText(Path.Combine(site.Dir, "autoload", detection + ".cxm")));
            Assert.Equal("7", site.Db.Query($"select DetectSourceMethod from tblDetect where intDetectId = {detection} and dteCreated is not null"));

            session = site.Call("BeginDetectionUpload", auth, computer, ("detectionKind", 2)).Value;
            site.Call("DetectionUploadPart", ("sessionId", session), ("data", Sql("<sw/>")), ("length", 5));
            site.Call("DetectionUploadCancel", ("sessionId", session));
            Assert.StartsWith("InvalidSession", site.Fault("DetectionUploadPart", ("sessionId", session), ("data", Sql("x")), ("length", 1)));
            Assert.Single(Directory.GetFiles(Path.Combine(site.Dir, "autoload")));

            site.Db.Query($"update tblNode set bolHidden = 1 where intNodeId = {node}");
            Assert.StartsWith("ComputerHidden", site.Fault("NextScheduledDetection", auth, computer));
        }

        [Fact]
        public void ConsoleSignsInWithPasswordOrDomainAccountRefreshesAndSignsOff()
        {
            Assert.StartsWith("AuthenticationFailed", site.Fault("LogOn", ("userName", "jana"), ("pswd", "wrong")));
            Assert.StartsWith("AuthenticationFailed", site.Fault("LogOn", ("userName", "CORP\\petr"), ("pswd", "secret")));
            Assert.StartsWith("InsufficentPermissionToLogIn", site.Fault("LogOn", ("userName", "eva"), ("pswd", "secret")));
            Assert.NotEmpty(site.Call("LogOn", ("userName", "corp\\PETR"), ("pswd", "ad-pass")).Value);

            var refresh = site.Call("LogOn", ("userName", "jana"), ("pswd", "secret")).Value;
            var renewed = site.Call("LogOnByToken", ("refreshToken", refresh)).Value;
            Assert.StartsWith("InvalidExpiredRefreshToken", site.Fault("GetAccessToken", ("refreshToken", refresh)));
            var access = site.Call("GetAccessToken", ("refreshToken", renewed)).Value;
            Assert.Equal("1", new JwtSecurityToken(access).Claims.Single(c => c.Type == "PersonId").Value);
            site.Call("LogOff", ("refreshToken", renewed));
            Assert.StartsWith("InvalidExpiredRefreshToken", site.Fault("GetAccessToken", ("refreshToken", renewed)));

            site.Db.Query("update tProperty set iPropertyValue = 0 where sProperty = 'AssetManagement.WebService.AllowConsoleConnection'");
            try
            {
                Assert.StartsWith("ConsoleConnectionIsDisabled", site.Fault("LogOn", ("userName", "jana"), ("pswd", "secret")));
            }
            finally
            {
                site.Db.Query("update tProperty set iPropertyValue = 1 where sProperty = 'AssetManagement.WebService.AllowConsoleConnection'");
            }
            Assert.Contains("2|0|User name: jana\nAuthentication: Forms\nClient address: 127.0.0.1", site.Db.Query("select MessageType, PersonId, Properties from AuditLog order by Id"));
        }

        [Fact]
        public void ConsoleSignsInWithTheAzureAccessTokenOfAzureLogin()
        {
            var options = site.Call("GetAzureApplicationOptions");
            Assert.Equal(AssetWebServiceSite.ClientId, (string)options.Element(AssetWebServiceSite.Ns + "ApplicationId"));
            Assert.Equal(AssetWebServiceSite.TenantId, (string)options.Element(AssetWebServiceSite.Ns + "TenantId"));

            var login = TestEnv.Run("AzureLogin.exe", $"{AssetWebServiceSite.ClientId} {AssetWebServiceSite.TenantId}");
            var token = new string(CipherHelper.Encrypt(new string(Convert.FromBase64String(login.Output.Trim()).Select(b => (char)b).ToArray())).Select(b => (char)b).ToArray());
            Assert.StartsWith("AuthenticationFailed: User '" + Environment.UserName + "' not found.", site.Fault("LogOnByAzureAccessToken", ("aadToken", token)));
            Assert.StartsWith("InvalidAADToken", site.Fault("LogOnByAzureAccessToken", ("aadToken", token.Substring(0, token.Length - 4) + "AAAA")));

            var objectId = new JwtSecurityToken(token).Claims.Single(c => c.Type == "oid").Value;
            site.Db.Query($"insert into tPerson (sPersonName, AzureAdObjectId) values ('Azure', '{objectId}'); insert into tPersonRole select iPersonId, 'AM', 'Reader' from tPerson where sPersonName = 'Azure';");
            var refresh = site.Call("LogOnByAzureAccessToken", ("aadToken", token)).Value;
            Assert.Equal(site.Db.Query("select iPersonId from tPerson where sPersonName = 'Azure'"), new JwtSecurityToken(refresh).Claims.Single(c => c.Type == "PersonId").Value);
        }

        [Fact]
        public void ConsoleReadsAndWritesRecordsetsAndRunsStatements()
        {
            (string, object) access = ("accessToken", site.AccessToken());
            var recordset = Recordset(site.Call("GetData", access, ("query", Sql("select intNodeId, txtName, lintClassId from tblNode where lintClassId = 1")), ("includeKeyInfo", true)));
            var nodes = recordset.Tables["tblNode"];
            Assert.Equal("Assets", nodes.Rows.Cast<DataRow>().Single()["txtName"]);
            nodes.Rows[0]["txtName"] = "All assets";
            nodes.PrimaryKey[0].AutoIncrement = true;
            nodes.PrimaryKey[0].AutoIncrementSeed = nodes.PrimaryKey[0].AutoIncrementStep = -1;
            var added = nodes.Rows.Add(null, "Brno", 1);

            var stored = Recordset(site.Call("UpdateData", access, ("data", Bytes(recordset)))).Tables["tblNode"];
            var id = stored.Rows[1]["intNodeId"];
            Assert.Equal($"1|All assets\n{id}|Brno", site.Db.Query("select intNodeId, txtName from tblNode where lintClassId = 1 order by intNodeId"));
            Assert.Equal("1", site.Call("ConExecute", access, ("query", Sql($"update tblNode set txtName = 'Ostrava' where intNodeId = {id}")), ("commandTimeout", 30)).Value);

            var operation = site.Call("GetDataAsyncStart", access).Value;
            (string, object) query = ("query", Sql("select txtName from tblNode where lintClassId = 1 order by intNodeId"));
            Assert.Equal(new object[] { "All assets", "Ostrava" }, Recordset(site.Call("GetDataAsync", access, query, ("asyncOperationId", operation))).Tables[0].Rows.Cast<DataRow>().Select(r => r[0]));
            operation = site.Call("GetDataAsyncStart", access).Value;
            site.Call("GetDataAsyncCancel", access, ("asyncOperationId", operation));
            Assert.StartsWith("Unknown: Unknown AsyncOperationId", site.Fault("GetDataAsync", access, query, ("asyncOperationId", operation)));
            operation = site.Call("GetDataAsyncStart", access).Value;
            Assert.StartsWith("SqlExecution", site.Fault("GetDataAsync", access, ("query", Sql("select txtName from tblNowhere")), ("asyncOperationId", operation)));

            var expired = new JwtSecurityTokenHandler().WriteToken(new JwtSecurityToken(claims: new[] { new Claim("PersonId", "1") }, expires: DateTime.UtcNow.AddMinutes(-10),
                signingCredentials: new SigningCredentials(new SymmetricSecurityKey(Encoding.UTF8.GetBytes(site.AccessTokenKey)), SecurityAlgorithms.HmacSha256)));
            Assert.StartsWith("AuthenticationFailed", site.Fault("GetData", ("accessToken", expired), query, ("includeKeyInfo", false)));
        }

        [Fact]
        public void ConsoleWritesAuditRecordsAsItsPerson()
        {
            site.Call("LogAuditRecord", ("accessToken", site.AccessToken()), ("messageType", 7), ("properties",
                new XElement(AssetWebServiceSite.Ns + "KeyValue", new XElement(AssetWebServiceSite.Ns + "Key", "Object"), new XElement(AssetWebServiceSite.Ns + "Value", "PC-01"))));
            Assert.Equal("1|Object: PC-01\nWS client address: 127.0.0.1", site.Db.Query("select PersonId, Properties from AuditLog where MessageType = 7"));
        }

        [Fact]
        public void ClientsGetTheVersionAndTheInstallerOfTheirApplication()
        {
            var installers = Directory.CreateDirectory(Path.Combine(site.Dir, "Installers")).FullName;
            File.WriteAllText(Path.Combine(installers, "agent.wxs"), @"<Wix xmlns='http://schemas.microsoft.com/wix/2006/wi'>
  <Product Id='*' Name='Agent' Language='1033' Version='3.1.4' Manufacturer='Mimerex' UpgradeCode='12345678-1234-1234-1234-123456789012'>
    <Package InstallerVersion='200' /><Directory Id='TARGETDIR' Name='SourceDir' /><Feature Id='Agent' Level='1' />
  </Product>
</Wix>");
            var msi = Path.Combine(installers, "MimerexAssetAgent.msi");
            Assert.Equal(0, TestEnv.Run("wixl", $"-o {msi} {installers}/agent.wxs").ExitCode);

            Assert.Equal("3.1.4", site.Call("GetAppVersion", ("appName", "AssetManagementAgent")).Value);
            Assert.Equal(File.ReadAllBytes(msi), Convert.FromBase64String(site.Call("GetAppInstaller", ("appName", "AssetManagementAgent")).Value));
            Assert.Equal("", site.Call("GetAppVersion", ("appName", "AssetManagementConsole")).Value);
            site.Db.Query("update tProperty set iPropertyValue = 0 where sProperty = 'AMAgent.AutoUpdate'");
            Assert.Equal("0.0.0", site.Call("GetAppVersion", ("appName", "AssetManagementAgent")).Value);
        }

        [Fact]
        public void ConsoleAsksTheCustomApplicationHooks()
        {
            (string, object) access = ("accessToken", site.AccessToken());
            Assert.Equal("false", site.Call("IsInterfaceActivated", access, ("interfaceName", "Helpdesk")).Value);
            site.Db.Query("insert into tProperty (sProperty, iPropertyValue) values ('CustomApps.Helpdesk.Activated', 1)");
            Assert.Equal("true", site.Call("IsInterfaceActivated", access, ("interfaceName", "Helpdesk")).Value);

            Assert.NotNull(site.Call("OnObjectPropertyModifying", access, ("propertyId", 1), ("personId", 1), ("newValue", "x")));
            Assert.NotNull(site.Call("OnObjectMoving", access, ("objectId", 3), ("newParentObjectId", 1), ("personId", 1)));
            site.Call("OnObjectPropertyModified", access, ("propertyId", 1), ("personId", 1));
            site.Call("OnObjectMoved", access, ("objectId", 3), ("oldParentObjectId", 2), ("personId", 1));
            site.Call("OnTicketChanged", access, ("ticketId", 5), ("personId", 1), ("properties", "Status"));
        }
    }
}
