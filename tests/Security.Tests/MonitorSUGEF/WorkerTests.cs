using System;
using System.IO;
using System.Linq;
using System.Net.Http;
using MonitorSUGEF.classes;
using Xunit;

namespace Security.Tests.MonitorSUGEF
{
    public class WorkerTests
    {
        [Fact]
        public void WorkerSignsInTakesARequestRegistersTheAuthorizationAndSavesTheParsedReport()
        {
            using (var standIns = new SugefStandIns())
            {
                string reqid = standIns.NewCicRequest(7);

                standIns.Run(TakeAndProcessOneRequest);

                var request = standIns.Api(HttpMethod.Get, "/api/request/cic/" + reqid);
                Assert.Equal(5, (int)request["Status"]);
                Assert.Contains("<div class=\"contenido\">", File.ReadAllText(Path.Combine(standIns.ReportFolder, "reporte-" + SugefStandIns.Person + ".html")));
                Assert.Equal("%PDF", new string(File.ReadAllBytes(Path.Combine(standIns.ReportFolder, SugefStandIns.Person + "-reporte.pdf")).Take(4).Select(b => (char)b).ToArray()));
                Assert.Equal("BANCO UNO", (string)standIns.Api(HttpMethod.Get, "/api/report/" + reqid)["Operaciones"][0]["Entidad"]);
            }
        }

        [Fact]
        public void KeepAliveReloadsTheCicHomeOfAnIdleWorkerAndReportsAnEmptySlot()
        {
            using (var standIns = new SugefStandIns())
            {
                var domain = standIns.Run(SignInThenKeepAlive);

                Assert.Equal("True|https://cic.sugef.fi.cr/CIC_Externo/|True|False", domain.GetData("keepAlive"));
            }
        }

        [Fact]
        public void CicocFlowSignsInAuthorizesSignsTheDeclarationAndSavesTheReport()
        {
            using (var standIns = new SugefStandIns(refusedUploads: 1))
            {
                string reqid = (string)standIns.Api(HttpMethod.Post, "/api/request/cicoc", new
                {
                    SugefStandIns.CustomerId, Identification = SugefStandIns.Person, IdentificationType = 1, UserEmail = "ana@example.com",
                    RequesterCellPhone = "+506 8888-1234", RequesterEmail = "ana@example.com", CreditType = 1, Currency = 1, Amount = 1500000, EffectiveRate = 12.5, NominalRate = 11, Periods = 36,
                    Signature = SugefStandIns.Image("firma"), IdDocumentFront = SugefStandIns.Image("frente"), IdDocumentBack = SugefStandIns.Image("reverso")
                })["RequestID"];

                standIns.Run(ProcessCicoc, ("reqid", reqid));

                var request = standIns.Api(HttpMethod.Get, "/api/request/cicoc/" + reqid);
                Assert.Equal(5, (int)request["Status"]);
                Assert.Equal("50688881234", (string)request["RequesterCellPhone"]);
                Assert.True(File.Exists(Path.Combine(standIns.ReportFolder, SugefStandIns.Person + "-reporte.pdf")));
                Assert.Equal("ANA MORA SOTO", (string)standIns.Api(HttpMethod.Get, "/api/report/" + reqid)["Nombre"]);
            }
        }

        [Fact]
        public void QuotaMessageReturnsTheRequestAndHoldsNewWorkUntilTheThrottleIsSwitchedOff()
        {
            using (var standIns = new SugefStandIns("Se excedió la cuota de llamadas al API. Inténtelo de nuevo dentro de 120 segundos."))
            {
                string reqid = standIns.NewCicRequest(3);

                var domain = standIns.Run(TakeProcessAndSwitchOffThrottle);

                var request = standIns.Api(HttpMethod.Get, "/api/request/cic/" + reqid);
                Assert.Equal(1, (int)request["Status"]);
                Assert.StartsWith("Reintentando - SUGEF bloqueó cuota API", (string)request["Resultado"]);
                Assert.InRange((double)domain.GetData("waitSeconds"), 60, 120);
                Assert.Equal(0.0, (double)domain.GetData("waitSecondsOff"));
            }
        }

        [Fact]
        public void ErrorPageOfThePortalSetsTheRequestToRetry()
        {
            using (var standIns = new SugefStandIns("Ocurrió un error inesperado, inténtelo de nuevo."))
            {
                string reqid = standIns.NewCicRequest(3);

                standIns.Run(TakeAndProcessOneRequest);

                var request = standIns.Api(HttpMethod.Get, "/api/request/cic/" + reqid);
                Assert.Equal(1, (int)request["Status"]);
                Assert.StartsWith("ERR REP: Ocurrió un error inesperado", (string)request["Resultado"]);
            }
        }

        // As a worker of the monitor: sign the browser in, take the next request, process it.
        private static void TakeAndProcessOneRequest()
        {
            var certificate = SugefStandIns.Certificate();
            try
            {
                Utils.CrearInstanciasDriver(certificate, "1234", 1).GetAwaiter().GetResult();
                var solicitud = new DataAccess().TomarSolicitud(ConfigurationClient.Instance.CustomerId);
                Utils.ProcessFinalizarCIC_NEW(solicitud.RequestID, certificate, "1234", Utils.GetSerialNumberFromCert(certificate), 0).GetAwaiter().GetResult();
            }
            finally
            {
                Utils.drivers[0]?.Quit();
            }
        }
    

        private static void SignInThenKeepAlive()
        {
            var certificate = SugefStandIns.Certificate();
            try
            {
                Utils.CrearInstanciasDriver(certificate, "1234", 1).GetAwaiter().GetResult();
                Utils.drivers[0].Navigate().GoToUrl("about:blank");
                bool kept = Utils.ProcessMantenerSesion(0);
                AppDomain.CurrentDomain.SetData("keepAlive", $"{kept}|{Utils.drivers[0].Url}|{Utils.drivers[0].PageSource.Contains("Cerrar Sesión")}|{Utils.ProcessMantenerSesion(1)}");
            }
            finally
            {
                Utils.drivers[0]?.Quit();
            }
        }

        private static void ProcessCicoc()
        {
            var certificate = SugefStandIns.Certificate();
            Utils.ProcessFinalizarCICOC((string)AppDomain.CurrentDomain.GetData("reqid"), "1234", Utils.GetSerialNumberFromCert(certificate), 0).GetAwaiter().GetResult();
        }

        private static void TakeProcessAndSwitchOffThrottle()
        {
            TakeAndProcessOneRequest();
            AppDomain.CurrentDomain.SetData("waitSeconds", Utils.GetSugefThrottleDelayBeforeTakingWork().TotalSeconds);
            Utils.SetSugefThrottleEnabled(false);
            AppDomain.CurrentDomain.SetData("waitSecondsOff", Utils.GetSugefThrottleDelayBeforeTakingWork().TotalSeconds);
        }
    }
}
