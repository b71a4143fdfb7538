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
    }
}
