using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using OpenQA.Selenium;
using OpenQA.Selenium.Chrome;

namespace MonitorSUGEF.classes
{
    // The shared state of the workers (one browser per timerId), the log, the browser factory,
    // the CIC authorization declaration and the CICOC request flow.
    internal partial class Utils
    {
        private const int DefaultSugefApiHourlyLimit = 120;
        private const int DefaultSugefApiMinIntervalMs = 1500;
        private const int DefaultCicElementRecoverySeconds = 20;
        private const int DefaultCicContentRecoverySeconds = 30;
        private const int DefaultSugefTransientCooldownSeconds = 60;

        private static ConfigurationClient clientConfiguration = ConfigurationClient.Instance;
        public static readonly IWebDriver[] drivers = new IWebDriver[16];
        private static readonly DateTime[] lastSessionKeepAliveAt = new DateTime[16];
        private static bool isLoggedIn;
        private static Action<string> monitorTraceWriter;
        private static Action<string> processingTraceWriter;
        private static readonly object logSyncRoot = new object();

        private static bool _sugefThrottleEnabled = true;
        private static readonly object _sugefThrottleSyncRoot = new object();
        private static readonly Queue<DateTime> _sugefApiRequestTimes = new Queue<DateTime>();
        private static readonly SemaphoreSlim _sugefRequestSemaphore = new SemaphoreSlim(1, 1);
        private static DateTime _sugefApiBlockedUntil = DateTime.MinValue;
        private static DateTime _nextSugefRequestAt = DateTime.MinValue;
        private static DateTime _lastSugefBlockTraceAt = DateTime.MinValue;
        private static int _sugefRemoteMinIntervalMs;

        // Where the CIC pages show their messages: errors, refusals, quota notices and the
        // authorization results.
        private static readonly By[] CicMessageSelectors =
        {
            By.Id("MensajeError"),
            By.CssSelector(".alert"),
            By.CssSelector(".validation-summary-errors"),
            By.CssSelector("div[data-notify='container']")
        };

        private static By CicocFvaIdentificationInputSelector()
        {
            return By.XPath("//input[@aria-label='Entrada de texto para digitar su número de identificación']");
        }

        /// <summary>
        /// Writes a line to the day's log (Logs beside the program) and to the processing trace:
        /// always when forced, otherwise only in Debug mode.
        /// </summary>
        public static void AddLog(string texto, string serialNumber, bool siempre = false)
        {
            if (!clientConfiguration.Debug && !siempre)
            {
                return;
            }

            string linea = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} [{serialNumber}] {texto}";
            try { processingTraceWriter?.Invoke(linea); } catch { }
            try
            {
                string carpeta = ValidarRuta(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs"));
                lock (logSyncRoot)
                {
                    File.AppendAllText(Path.Combine(carpeta, $"MonitorSUGEF-{DateTime.Now:yyyyMMdd}.log"), linea + Environment.NewLine, Encoding.UTF8);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// A new Chrome for one worker. ChromeBinaryPath and ChromeDriverPath name the browser and
        /// its driver when they are not the installed defaults; ChromeArguments holds extra
        /// browser arguments separated by ';'.
        /// </summary>
        public static IWebDriver GetNewDriver()
        {
            var options = new ChromeOptions();
            string binary = ConfigurationClient.Setting("ChromeBinaryPath", "");
            if (binary != "")
            {
                options.BinaryLocation = binary;
            }

            options.AddArguments(ConfigurationClient.Setting("ChromeArguments", "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
            string driverPath = ConfigurationClient.Setting("ChromeDriverPath", "");
            var service = driverPath == ""
                ? ChromeDriverService.CreateDefaultService()
                : ChromeDriverService.CreateDefaultService(Path.GetDirectoryName(driverPath), Path.GetFileName(driverPath));
            service.HideCommandPromptWindow = true;
            return new ChromeDriver(service, options, TimeSpan.FromSeconds(90));
        }

        /// <summary>
        /// The person's authorization for the CIC: the client (cedula, type, name of the
        /// authorized entity) may consult the person's credit information. Signed with the
        /// person's signature image; firstNumber is the identification of the signer of the query.
        /// </summary>
        private static string CreateDeclaracionJuradaCIC(string cedulaAutorizado, string tipoAutorizado, string nombreAutorizado, string identification, string personName, string docType, byte[] firma, string firstNumber)
        {
            var html = new StringBuilder();
            html.Append("<html><body>");
            html.Append(DateTime.Now.ToString("dd/MM/yyyy"));
            html.Append("<br><br><div class=\"card-body\" style=\"margin-top:100px;margin-bottom:100px;margin-right:150px;margin-left:80px;\">");
            html.Append("<h3 style=\"text-align:center;\">AUTORIZACIÓN PARA CONSULTAR INFORMACIÓN CREDITICIA DEL CIC</h3>");
            html.Append("<p>Yo: <strong>" + personName + "</strong>, tipo de persona <strong>" + docType + "</strong>, documento de identidad <strong>" + identification + "</strong>, autorizo a <strong>" + nombreAutorizado + "</strong>, tipo de persona <strong>" + tipoAutorizado + "</strong>, con número de identidad <strong>" + cedulaAutorizado + "</strong>, para que consulte mi información crediticia en el Centro de Información Crediticia de la Superintendencia General de Entidades Financieras.</p>");
            html.Append("<p style=\"text-align:center;\"><image src=\"data:image/jpeg;base64," + Convert.ToBase64String(firma) + "\" style=\"height:100px;\"></p>");
            html.Append("<p style=\"border-top:solid;width:240px;text-align:center;margin:auto;\">Firma del consultado</p>");
            html.Append("<p>Consulta tramitada por la identificación " + firstNumber + ".</p>");
            html.Append("</div></body></html>");
            return html.ToString();
        }

        /// <summary>
        /// Runs one CICOC request end to end in a browser of its own: signs in to CICOC, selects the
        /// client's entity, searches the person, builds the identification and authorization PDFs,
        /// uploads them, fills the credit conditions, signs the declaration, generates the
        /// report and saves it. Status 5 when done; a failure is retried (status 1) below ten tries
        /// and cancelled (99) from then on or when it must not be retried.
        /// </summary>
        public static async Task<CICOCRequest> ProcessFinalizarCICOC(string reqid, string pPinValue, string pSerialNumber, int timerId)
        {
            var request = await CICOCRequest.GetCICOCRequestFromAPIAsync(reqid);
            TraceMonitorInfo($"Hilo {timerId}: request CICOC {reqid} cargado, identificación {request.Identification}, intento {request.Processing}.");
            if (!HasCicocDocuments(request))
            {
                request.Resultado = "Err: La solicitud no trae los documentos requeridos";
                request.Status = (int)RequestStatus.DataWithErrors;
                request.Save();
                return request;
            }

            IWebDriver driver = null;
            try
            {
                string cicocId = clientConfiguration.CedulaAutorizado;
                request.Resultado = "Procesando con " + pSerialNumber + " " + clientConfiguration.CICLONVersion;
                request.Save();

                driver = GetNewDriver();
                CicocLogin(driver, pPinValue, pSerialNumber);
                CicocSelectEntity(driver, cicocId, pSerialNumber);
                driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CICOC/Autorizaciones/IncluirNuevaAutorizacion");
                CicocSearchPerson(driver, request, pSerialNumber);

                // The documents carry the names the portal gave for the person.
                GeneraDocumentoIdentificacionCicoc(request, pSerialNumber);
                if (request.IdentificationDocument == null)
                {
                    return request;
                }

                GeneraDocumentoAutorizacionCicoc(request, cicocId, clientConfiguration.TipoAutorizado, clientConfiguration.NombreAutorizado, pSerialNumber);
                GuardarArchivosCicoc(request, pSerialNumber);
                string rutaArchivos = ValidarRuta(clientConfiguration.RutaReporteAlmacenamiento);
                CicocUploadIdentification(driver, request, Path.Combine(rutaArchivos, request.Identification + "-identificacion.pdf"), pSerialNumber);
                CicocFillCreditData(driver, request, pSerialNumber);
                CicocUploadAuthorization(driver, Path.Combine(rutaArchivos, request.Identification + "-autorizacion.pdf"), pSerialNumber);
                CicocSignAuthorization(driver, pPinValue, pSerialNumber);
                string reportHtml = CicocGenerateReport(driver, pSerialNumber);
                long internalCustomerId = new DataAccess().GetInternalCustomerId(clientConfiguration.CustomerId);
                if (!SaveCicocReportFromHtml(request, reportHtml, pSerialNumber, internalCustomerId, clientConfiguration.CustomerId.ToString()))
                {
                    throw new Exception("No se pudo guardar el reporte CICOC.");
                }

                request.Status = (int)CICOCRequestState.Finalizado;
                request.Resultado = "Exitoso " + pSerialNumber + " " + clientConfiguration.CICLONVersion;
            }
            catch (Exception ex)
            {
                // A person the portal refused is already saved as finished with its ERR result.
                if (request.Status == (int)CICOCRequestState.Finalizado)
                {
                    return request;
                }

                request.Status = ex is CicocNonRetryableException || request.Processing >= 10 ? (int)RequestStatus.Cancelado : (int)RequestStatus.Pendiente;
                request.Resultado = "ERR CICOC: " + ex.Message + " " + pSerialNumber + " " + clientConfiguration.CICLONVersion;
                if (driver != null)
                {
                    CicocCaptureDebugEvidence(driver, "error", pSerialNumber);
                }
            }
            finally
            {
                CicocDeleteTxtFiles();
                CicocDisposeDriver(driver);
            }

            request.Save();
            return request;
        }

        /// <summary>
        /// Signs in to CICOC with FVA: types the signer's identification, submits it, hands the code
        /// the page shows and the PIN to the signer, and waits for the session. Three tries.
        /// </summary>
        private static void CicocLogin(IWebDriver driver, string pin, string serialNumber)
        {
            for (int attempt = 1; attempt <= 3; attempt++)
            {
                driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CICOC/Home/Login");
                CicocValidarSesion(driver);
                if (CicocIsLoggedIn(driver))
                {
                    return;
                }

                var identificationInput = CicocFindFvaIdentificationInput(driver, 20);
                identificationInput.Clear();
                identificationInput.SendKeys(CicocKeepAsciiDigitsOnly(serialNumber));
                CicocSubmitFvaAuthentication(driver, identificationInput, serialNumber);
                string code = CicocWaitFvaCode(driver, 30);
                AddLog("CICOC Selenium: codigo FVA de login " + code, serialNumber);
                if (!CicocWritePinCode(code, pin, "login CICOC", TimeSpan.FromSeconds(45)))
                {
                    throw new CicocNonRetryableException("GAUDI integrado no confirmo el login CICOC.");
                }

                if (CicocWaitUntilTrue(driver, CicocIsLoggedIn, 30))
                {
                    return;
                }

                if (CicocPageLooksLikeFirmadorNotReady(driver) && !CicocConfirmFvaAuthenticationRetry(serialNumber, attempt, 3))
                {
                    break;
                }

                CicocRecoverExpiredSession(driver, serialNumber);
            }

            throw new Exception("No se pudo iniciar sesion en CICOC. Url=" + CicocSafeCurrentUrl(driver));
        }
    }
}
