using ImageProcessor.Imaging.Formats;
using Newtonsoft.Json;
using OpenQA.Selenium;
using OpenQA.Selenium.Chrome;
using OpenQA.Selenium.Remote;
using OpenQA.Selenium.Support.UI;
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading.Tasks;
using static System.Windows.Forms.VisualStyles.VisualStyleElement;
using System.Linq;
using System.Collections.Generic;
using OpenQA.Selenium.Support.Extensions;
using MonitorSUGEF.classes.Services.Gaudi;
using OpenQA.Selenium.DevTools;
using static System.Net.WebRequestMethods;
using File = System.IO.File;
using HtmlAgilityPack;


namespace MonitorSUGEF.classes
{
    internal partial class Utils
    {
        /// <summary>
        /// Joins fileName onto baseFolder and refuses any result that resolves outside that folder.
        /// The resolved root gets a trailing separator, so a sibling folder such as C:\rep2 cannot
        /// pass a prefix test against C:\rep. Example: base C:\rep with au-1.pdf resolves to
        /// C:\rep\au-1.pdf, which starts with C:\rep\, so it is returned; ..\x.pdf resolves to
        /// C:\x.pdf and throws. A null or empty base is checked against the current directory. The
        /// comparison ignores case, and the combined path is returned as built, not the resolved
        /// full path.
        /// </summary>
        private static string CombineStorageFilePath(string baseFolder, string fileName)
        {
            // The null base becomes an empty string so Path.Combine does not throw, leaving
            // fileName relative to the current directory.
            var path = Path.Combine(baseFolder ?? string.Empty, fileName);
            var root = Path.GetFullPath(string.IsNullOrEmpty(baseFolder) ? "." : baseFolder);
            if (!root.EndsWith(Path.DirectorySeparatorChar))
                root += Path.DirectorySeparatorChar;
            // Resolving the combined path with GetFullPath collapses any .. segments taken from
            // fileName before the prefix test, which is what catches identification values that
            // would climb out of the folder.
            if (!Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase))
                throw new InvalidOperationException("La ruta del archivo queda fuera de la carpeta de almacenamiento: " + fileName);
            return path;
        }

        /// <summary>
        /// Returns the same header object it loaded, with Status and Resultado set on every path
        /// that reaches the site. Argument and state problems throw before any site work; past that
        /// point, failures are recorded on the header and saved instead of thrown, apart from a
        /// missing driver or a null request from the API, which throw. The caller picks the driver
        /// by timerId, so two calls with the same timerId would share one browser.
        /// </summary>
        public static async Task<CICRequest> ProcessFinalizarCIC_NEW(
            string reqid,
            X509Certificate2 pCert,
            string pPinValue,
            string pSerialNumber,
            int timerId)
        {
            // Validaciones: si algo es null acá, se indica explícitamente
            if (string.IsNullOrWhiteSpace(reqid)) throw new ArgumentException("reqid es requerido", nameof(reqid));
            if (pCert == null) throw new ArgumentNullException(nameof(pCert));

            // clientConfiguration and drivers are static state of Utils; checking them here turns
            // a later NullReferenceException into an error that names the missing piece.
            if (clientConfiguration == null)
                throw new InvalidOperationException("clientConfiguration es null");

            if (drivers == null)
                throw new InvalidOperationException("drivers es null");

            // timerId is an index into drivers, so it must lie in 0 to drivers.Length - 1; with
            // three slots, 3 and -1 both throw.
            if (timerId < 0 || timerId >= drivers.Length)
                throw new ArgumentOutOfRangeException(nameof(timerId), $"timerId inválido: {timerId}");

            // Each timer slot owns one browser. A null slot means no driver has been created yet
            // for it or it was cleared elsewhere.
            var driver = drivers[timerId];


            AddLog("Ingresa a Proceso " + reqid, pSerialNumber);
            // traceStopwatch runs for the whole call, including API and database loading, unlike
            // the stopwatch below that is restarted inside the loop and only measures site work.
            var traceStopwatch = Stopwatch.StartNew();
            var lastTraceElapsed = TimeSpan.Zero;

            // Logs the time since the start of the call and the time since the previous trace.
            // Example: traces at 120 ms and 450 ms log total=450ms delta=330ms for the second one,
            // because lastTraceElapsed is moved forward on each call.
            void TraceStage(string label)
            {
                var elapsed = traceStopwatch.Elapsed;
                var delta = elapsed - lastTraceElapsed;
                lastTraceElapsed = elapsed;

                AddLog(
                    $"TRACE {reqid}: {label} total={elapsed.TotalMilliseconds:F0}ms delta={delta.TotalMilliseconds:F0}ms",
                    pSerialNumber);
            }

            TraceStage("Inicio proceso");

            // Creates the driver lazily and stores it back in the slot, so the next request on
            // this timerId reuses the same browser and its CIC session.
            if (driver == null)
            {
                driver = GetNewDriver();
                drivers[timerId] = driver;
            }

            TraceStage(driver == null ? "Driver no disponible" : "Driver listo");

            // If GetNewDriver also returned null, nothing later can drive the browser, so the call
            // stops with the timer and request identifiers in the message.
            if (driver == null)
            {
                throw new InvalidOperationException($"GetNewDriver devolvió null. timerId={timerId}, reqid={reqid}");
            }


            DataAccess da = new DataAccess();
            var dtBegin = DateTime.Now;

            // Missing authorized-person settings become empty strings, so the declaration text
            // later gets blanks rather than a null failure. These three values are read again
            // before the declaration is built.
            AddLog("Carga variables de AppSettings " + reqid, pSerialNumber);
            var cedulaAutorizado = clientConfiguration.CedulaAutorizado ?? string.Empty;
            string nombreAutorizado;
            string tipoAutorizado;
            // The customer id is kept as text and parsed back to long where a number is needed,
            // here for the internal id lookup and at the end for the Reporte client code.
            string cic_codigocliente = clientConfiguration.CustomerId.ToString();
            
            var cCICLONVersion = clientConfiguration.CICLONVersion.ToString();
            var intCustomerId = da.GetInternalCustomerId(long.Parse(cic_codigocliente));
            nombreAutorizado = clientConfiguration.NombreAutorizado ?? string.Empty;
            tipoAutorizado = clientConfiguration.TipoAutorizado ?? string.Empty;
            TraceStage("Configuracion e InternalCustomerId cargados");


            // The request header comes from the API; every later change to Status and Resultado is
            // persisted through SaveAsync on this same object.
            var o_reqhdr = await CICRequest.GetCICRequestFromAPIAsync(reqid);
            if (o_reqhdr == null)
            {
                throw new InvalidOperationException($"CICRequest vino null. timerId={timerId}, reqid={reqid}");
            }
            TraceStage("Request CIC cargado");
            // A blank Lote is shown as sin lote so the log line reads the same with or without a
            // batch.
            var loteLog = string.IsNullOrWhiteSpace(o_reqhdr.Lote) ? "sin lote" : $"lote {o_reqhdr.Lote}";
            TraceMonitorInfo($"Hilo {timerId}: request {reqid} cargado ({loteLog}), identificación {o_reqhdr.Identification}, tipo trabajo {o_reqhdr.JobType}, intento {o_reqhdr.Processing}.");

            AddLog("Obtuvo datos de " + reqid + " (" + loteLog + ")", pSerialNumber);

            // When neither the integrated GAUDI mode nor the external signer is available, the
            // header is returned as loaded, with no status change and no save, so the request is
            // left as it was.
            if (!GaudiAuthorizationCoordinator.IsIntegratedModeEnabled && !IsFirmadorRunning())
            {
                return o_reqhdr;
            }

            AddLog((GaudiAuthorizationCoordinator.IsIntegratedModeEnabled ? "GAUDI integrado activo " : "Firmador corriendo ") + reqid, pSerialNumber);
            TraceStage(GaudiAuthorizationCoordinator.IsIntegratedModeEnabled ? "GAUDI integrado validado" : "Firmador validado");
            if (driver == null)
            {
                driver = GetNewDriver();
                drivers[timerId] = driver;
            }


            // Recording the signer serial and CICLON version and saving before any site work lets
            // the stored record show which instance took the request even if the process dies
            // midway.
            o_reqhdr.Resultado = "Procesando con " + pSerialNumber + " " + cCICLONVersion;
            await o_reqhdr.SaveAsync();
            TraceStage("Status procesando actualizado");

            // stopwatch times the site work reported in every Resultado; stageWatch and perfStages
            // collect per-stage durations through AddPerfStage for TraceCicPerfSummary on success.
            var stopwatch = new System.Diagnostics.Stopwatch();
            var stageWatch = new System.Diagnostics.Stopwatch();
            var perfStages = new List<string>();
            var reint = 0;

            // The body runs once per call: every path through the final parse block returns.
            while (reint < 1)
            {
                stopwatch.Restart();
                stageWatch.Restart();
                perfStages.Clear();
                // step records the last point reached, so a caught exception can be reported as,
                // for example, ERR s209 for a failure around the Buscar click.
                var step = 0;
                TraceStage("Inicia sesion");
                // Up to two tries: a confirmed session from the home page ends the loop at once;
                // otherwise a login with the certificate subject and PIN is attempted and the
                // session page checked again. No failure is raised here even if both tries end
                // without a session.
                for (var i = 0; i < 2; i++)
                {
                    step = 100 + i;
                    if (EnsureCicSessionFromHome(driver, reqid, timerId))
                    {
                        break;
                    }

                    TraceMonitorInfo($"Hilo {timerId}: CIC redirigió a login para {reqid}; se intentará login.");
                    await CicHelper.LoginCIC(driver, pCert.Subject, pPinValue);

                    if (IsCicSessionPageLoaded(driver))
                    {
                        TraceMonitorInfo($"Hilo {timerId}: sesión CIC recuperada para {reqid}.");
                        break;
                    }

                }
                AddPerfStage(perfStages, stageWatch, "sesion");
                TraceStage("Finaliza sesion");

                // Customer 999 with JobType 7 is only logged here; JobType is not changed, the
                // authorization block below is skipped by its own condition, and the report type
                // chosen later is 3 instead of 2.
                if (o_reqhdr.JobType == 7 && clientConfiguration.CustomerId == 999)
                {
                    var convertedMessage = "Cliente 999: request " + reqid + " se procesará como reporte público durante esta ejecución, sin modificar JobType.";
                    AddLog(convertedMessage, pSerialNumber);
                    TraceMonitorInfo($"Hilo {timerId}: {convertedMessage}");
                    TraceStage("JobType 7 tratado como 3 por cliente 999 solo en ejecucion");
                }

                // Authorization filing applies only to JobType 7 for customers other than 999. Its
                // success or already-authorized outcome lets the flow continue to the report form;
                // every other outcome saves and returns.
                if (o_reqhdr.JobType == 7 && clientConfiguration.CustomerId != 999)
                {
                    TraceStage("Inicia autorizacion");
                    var autorizacionOk = false;
                    var yaAutorizado = false;

                    // The authorization page is opened once before the loop; the steps below
                    // assume it is showing.
                    driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/cic_externo/Autorizacion/IncluirAutorizacion");

                    // The body ends with a break and each failure inside returns, so one pass that
                    // gets through completes the authorization stage.
                    for (var i = 0; i < 2; i++)
                    {
                        try
                        {
                            step = 201;

                            // Each missing element throws, and the catch below turns the exception
                            // into a saved ERR s20x result with the step number.
                            var ddlTipoAut = WaitVisible(driver, By.Id("IdTipoAutorizacion"), 10);
                            if (ddlTipoAut == null)
                            {
                                throw new Exception("No se encontró IdTipoAutorizacion");
                            }

                            step = 202;
                            // Selects the option whose value is 3 in IdTipoAutorizacion, retrying
                            // up to 4 times with a 10 second wait; a false result is turned into
                            // an exception.
                            var okTipoAut = TrySelectByValueRobust(driver, By.Id("IdTipoAutorizacion"), "3", timeoutSec: 10, retries: 4);
                            if (!okTipoAut)
                            {
                                throw new Exception("No fue posible seleccionar IdTipoAutorizacion=3");
                            }

                            step = 203;
                            var ddlTipoPersona = WaitVisible(driver, By.Id("TipoPersona"), 10);
                            if (ddlTipoPersona == null)
                            {
                                throw new Exception("No se encontró TipoPersona");
                            }

                            step = 204;
                            // ToString on IdentificationType is guarded so a failing conversion
                            // becomes an empty value, which is then reported as IdentificationType
                            // vacío under step 204.
                            string tipoPersonaValue = string.Empty;
                            try
                            {
                                tipoPersonaValue = o_reqhdr.IdentificationType.ToString();
                            }
                            catch
                            {
                                tipoPersonaValue = string.Empty;
                            }

                            if (string.IsNullOrWhiteSpace(tipoPersonaValue))
                            {
                                throw new Exception("IdentificationType vacío");
                            }

                            var okTipoPersona = TrySelectByValueRobust(driver, By.Id("TipoPersona"), tipoPersonaValue, timeoutSec: 10, retries: 4);
                            if (!okTipoPersona)
                            {
                                throw new Exception("No fue posible seleccionar TipoPersona=" + tipoPersonaValue);
                            }

                            step = 205;
                            var txtIdentificacion = WaitVisible(driver, By.Id("IdentificacionID"), 10);
                            if (txtIdentificacion == null)
                            {
                                throw new Exception("No se encontró IdentificacionID");
                            }

                            step = 206;
                            // The field is cleared first so leftover text from an earlier request
                            // is not kept; a blank Identification leaves it empty and the search
                            // is still sent.
                            txtIdentificacion.Clear();

                            step = 207;
                            if (!string.IsNullOrWhiteSpace(o_reqhdr.Identification))
                            {
                                txtIdentificacion.SendKeys(o_reqhdr.Identification);
                            }

                            step = 208;
                            var btnBuscar = WaitClickable(driver, By.XPath("//button[span[contains(text(), 'Buscar')]]"), 10);
                            if (btnBuscar == null)
                            {
                                throw new Exception("No se encontró botón Buscar");
                            }

                            step = 209;
                            // Before any click that sends a request to the site, the deferral
                            // check runs first; when it returns true the header is returned at
                            // once without clicking. Otherwise the slot wait is awaited, then the
                            // click is made.
                            if (await DeferRequestForSugefWaitAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, "Buscar autorización"))
                            {
                                return o_reqhdr;
                            }
                            await WaitForSugefRequestSlotAsync(reqid, pSerialNumber, "Buscar autorización", timerId);
                            ClickElementRobust(driver, btnBuscar);

                            step = 210;
                            var siguiente = true;

                            step = 211;
                            // Waits up to 8 seconds for either the documents table or a file
                            // input, or for a site message. A message that the person already has
                            // an active authorization means the upload is skipped and the stage
                            // counts as done.
                            var resultadoBusqueda = WaitForCicPageResult(
                                driver,
                                8,
                                By.Id("tbDocumentos"),
                                By.XPath("//input[@type='file']"));

                            if (resultadoBusqueda.Kind == CicPageResultKind.Message)
                            {
                                var mensajeBusqueda = resultadoBusqueda.Message;
                                if (mensajeBusqueda.Contains("ya tiene una autorización activa", StringComparison.OrdinalIgnoreCase))
                                {
                                    siguiente = false;
                                    yaAutorizado = true;
                                    autorizacionOk = true;
                                }
                                else
                                {
                                    stopwatch.Stop();
                                    // Retry rule used throughout: Processing below 10 gives
                                    // Pendiente, 10 or more gives Cancelado. Example: Processing 3
                                    // leaves the request pending for another pass, Processing 10
                                    // cancels it.
                                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                    o_reqhdr.Resultado = $"ERR AUT: {SafeShort(mensajeBusqueda)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                    await o_reqhdr.SaveAsync();
                                    return o_reqhdr;
                                }
                            }

                            if (siguiente)
                            {
                                step = 212;
                                // Reaching here without the target means neither the upload
                                // section nor a message appeared within the wait, which is
                                // reported as the documents section not loading.
                                if (resultadoBusqueda.Kind != CicPageResultKind.Target)
                                {
                                    stopwatch.Stop();
                                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                    o_reqhdr.Resultado = $"ERR AUT: No cargó sección de documentos - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                    await o_reqhdr.SaveAsync();
                                    return o_reqhdr;
                                }

                                step = 213;
                                var rutaReporteAlmacenamiento = clientConfiguration.RutaReporteAlmacenamiento;
                                // Identification becomes part of the file names, so the storage
                                // path check rejects values that would place au- or id- files
                                // outside the report folder.
                                var pathAuDoc = CombineStorageFilePath(rutaReporteAlmacenamiento, "au-" + o_reqhdr.Identification + ".pdf");

                                step = 214;
                                var pathIdDoc = CombineStorageFilePath(rutaReporteAlmacenamiento, "id-" + o_reqhdr.Identification + ".pdf");

                                step = 215;
                                // The identification PDF is built only when the header has none.
                                // Its inputs are the front and back images, or the front bytes
                                // used as is when they are already a PDF. With neither image
                                // present nothing is built here, and the missing document is
                                // reported further down.
                                if (o_reqhdr.IdentificationDocument == null)
                                {
                                    AddLog("Creando documento de Identificacion paso 1: " + reqid, pSerialNumber);
                                    if (o_reqhdr.IdDocumentFront != null || o_reqhdr.IdDocumentBack != null)
                                    {
                                        // The type test is a substring check on this comma list,
                                        // so a type such as PNG matches.
                                        var idfiletypes = "JPEG,PNG,GIF";
                                        AddLog("Creando documento de Identificacion paso 2: " + reqid, pSerialNumber);

                                        step = 216;
                                        if (o_reqhdr.IdDocumentFront != null && o_reqhdr.IdDocumentFront.Length > 0)
                                        {
                                            step = 217;
                                            var filetype = IdentifyFileType(o_reqhdr.IdDocumentFront);
                                            if (!string.IsNullOrWhiteSpace(filetype) && idfiletypes.Contains(filetype))
                                            {
                                                // Each pass re-encodes as JPEG and scales width and
                                                // height by 0.8, until the bytes are at most 750000.
                                                // Example: a 2000x1500 image becomes 1600x1200, then
                                                // 1280x960 if still too large. An exception ends the
                                                // loop and keeps the bytes from the last successful
                                                // pass, or the originals if the first pass failed.
                                                do
                                                {
                                                    // Resize image
                                                    using (var inStream = new MemoryStream(o_reqhdr.IdDocumentFront))
                                                    using (var outStream = new MemoryStream())
                                                    {
                                                        try
                                                        {
                                                            step = 218;
                                                            AddLog("Creando documento de Identificacion paso 3: " + reqid, pSerialNumber);
                                                            using (ImageProcessor.ImageFactory imageFactory = new ImageProcessor.ImageFactory(true))
                                                            {
                                                                // Load, resize, set the format and save an image.
                                                                imageFactory.Load(inStream);

                                                                // An image that fails to load would otherwise throw
                                                                // on Width below; the explicit exception lands in
                                                                // the catch, which ends the resize loop.
                                                                if (imageFactory.Image == null)
                                                                    throw new Exception("ImageFactory.Image es null en frente");

                                                                imageFactory
                                                                    .Format(new JpegFormat())
                                                                    .Resize(new Size((int)(imageFactory.Image.Width * 0.8), (int)(imageFactory.Image.Height * 0.8)))
                                                                    .Save(outStream);
                                                            }

                                                            o_reqhdr.IdDocumentFront = outStream.ToArray();
                                                            AddLog("Creando documento de Identificacion paso 4: " + reqid, pSerialNumber);
                                                        }
                                                        catch
                                                        {
                                                            break;
                                                        }
                                                    }

                                                    if (o_reqhdr.IdDocumentFront == null) break;
                                                }
                                                while (o_reqhdr.IdDocumentFront.Length > 750000);
                                            }
                                            else if (string.Equals(filetype, "PDF", StringComparison.OrdinalIgnoreCase))
                                            {
                                                step = 219;
                                                // A front that is already a PDF becomes the
                                                // identification document directly and the front is
                                                // cleared, so it is not also placed into the
                                                // generated image page.
                                                o_reqhdr.IdentificationDocument = o_reqhdr.IdDocumentFront;
                                                o_reqhdr.IdDocumentFront = null;
                                            }
                                        }

                                        step = 220;
                                        if (o_reqhdr.IdDocumentBack != null && o_reqhdr.IdDocumentBack.Length > 0)
                                        {
                                            step = 221;
                                            var filetype = IdentifyFileType(o_reqhdr.IdDocumentBack);
                                            // Same shrinking loop as the front; the while
                                            // condition also tests for null because a failed pass
                                            // can end the loop with the bytes unchanged.
                                            if (!string.IsNullOrWhiteSpace(filetype) && idfiletypes.Contains(filetype))
                                            {
                                                do
                                                {
                                                    // Resize image
                                                    using (var inStream2 = new MemoryStream(o_reqhdr.IdDocumentBack))
                                                    using (var outStream2 = new MemoryStream())
                                                    {
                                                        try
                                                        {
                                                            step = 222;
                                                            AddLog("Creando documento de Identificacion paso 5: " + reqid, pSerialNumber);
                                                            using (ImageProcessor.ImageFactory imageFactory = new ImageProcessor.ImageFactory(true))
                                                            {
                                                                AddLog("Creando documento de Identificacion paso 6: " + reqid, pSerialNumber);
                                                                // Load, resize, set the format and save an image.
                                                                imageFactory.Load(inStream2);

                                                                if (imageFactory.Image == null)
                                                                    throw new Exception("ImageFactory.Image es null en atrás");

                                                                imageFactory
                                                                    .Format(new JpegFormat())
                                                                    .Resize(new Size((int)(imageFactory.Image.Width * 0.8), (int)(imageFactory.Image.Height * 0.8)))
                                                                    .Save(outStream2);

                                                                AddLog("Creando documento de Identificacion paso 7: " + reqid, pSerialNumber);
                                                            }
                                                            o_reqhdr.IdDocumentBack = outStream2.ToArray();
                                                        }
                                                        catch
                                                        {
                                                            break;
                                                        }
                                                    }
                                                }
                                                while (o_reqhdr.IdDocumentBack != null && o_reqhdr.IdDocumentBack.Length > 750000);
                                            }
                                        }

                                        step = 223;
                                        // Still null means the front was not a PDF, so a page is
                                        // built from whichever images remain; either image may be
                                        // null but not both.
                                        if (o_reqhdr.IdentificationDocument == null)
                                        {
                                            if ((o_reqhdr.IdDocumentFront == null || o_reqhdr.IdDocumentFront.Length == 0) &&
                                                (o_reqhdr.IdDocumentBack == null || o_reqhdr.IdDocumentBack.Length == 0))
                                                throw new Exception("No hay imágenes de identificación para generar PDF");

                                            step = 224;
                                            // The image page is rendered to HTML and then to PDF
                                            // with CreatePDF; an empty HTML or PDF result throws
                                            // so the catch records the step that failed.
                                            var IdDocumentHtml = CreateDocumentoIdentificacion(o_reqhdr.IdDocumentFront, o_reqhdr.IdDocumentBack);
                                            if (string.IsNullOrWhiteSpace(IdDocumentHtml))
                                                throw new Exception("IdDocumentHtml vacío");

                                            AddLog("Creando documento PDF de Identificacion paso 8: " + reqid, pSerialNumber);
                                            step = 225;
                                            o_reqhdr.IdentificationDocument = CreatePDF(IdDocumentHtml);
                                            if (o_reqhdr.IdentificationDocument == null || o_reqhdr.IdentificationDocument.Length == 0)
                                                throw new Exception("IdentificationDocument vacío");
                                        }
                                        else
                                        {
                                            // The identification document is already set, from a
                                            // PDF front, so the front field is cleared.
                                            step = 226;
                                            o_reqhdr.IdDocumentFront = null;
                                        }
                                    }
                                }

                                step = 227;
                                // The declaration PDF is built only when the header has none, and
                                // needs a non-empty signature; without one the request fails as
                                // ERR s227.
                                if (o_reqhdr.AuthDocument == null)
                                {
                                    AddLog("Creando documento de Autorización paso 1: " + reqid, pSerialNumber);
                                    // The authorized person's values are taken from configuration
                                    // again, defaulting to empty strings, right before they go
                                    // into the declaration.
                                    cedulaAutorizado = clientConfiguration.CedulaAutorizado ?? string.Empty;
                                    nombreAutorizado = clientConfiguration.NombreAutorizado ?? string.Empty;
                                    tipoAutorizado = clientConfiguration.TipoAutorizado ?? string.Empty;

                                    if (o_reqhdr.Signature != null && o_reqhdr.Signature.Length > 0)
                                    {
                                        AddLog("Creando documento de Identificacion paso 2: " + reqid, pSerialNumber);
                                        step = 228;
                                        // The serial loses its dashes and the CPF text, then its
                                        // first character if it has more than one. Example:
                                        // A-12-34 becomes A1234, then 1234.
                                        string firstNumber = (pSerialNumber ?? string.Empty).Replace("-", "").Replace("CPF", "");
                                        if (firstNumber.Length > 1)
                                            firstNumber = firstNumber.Substring(1);

                                        step = 229;
                                        string docTypeForDeclaration;
                                        // A failing document type name lookup is reduced to an
                                        // empty string, so the declaration is still built, just
                                        // without the type.
                                        try
                                        {
                                            docTypeForDeclaration = o_reqhdr.IdentificationTypeName() ?? string.Empty;
                                        }
                                        catch
                                        {
                                            docTypeForDeclaration = string.Empty;
                                        }
                                        if (o_reqhdr.Signature == null || o_reqhdr.Signature.Length == 0)
                                            throw new Exception("Signature null o vacía antes de CreateDeclaracionJuradaCIC");

                                        step = 230;
                                        var declaracionHtml = CreateDeclaracionJuradaCIC(
                                            cedulaAutorizado,
                                            tipoAutorizado,
                                            nombreAutorizado,
                                            o_reqhdr.Identification ?? string.Empty,
                                            o_reqhdr.PersonName ?? string.Empty,
                                            docTypeForDeclaration,
                                            o_reqhdr.Signature, firstNumber);

                                        if (string.IsNullOrWhiteSpace(declaracionHtml))
                                            throw new Exception("AuthDocumentHtml vacío");

                                        step = 231;
                                        o_reqhdr.AuthDocument = CreatePDF(declaracionHtml);
                                        if (o_reqhdr.AuthDocument == null || o_reqhdr.AuthDocument.Length == 0)
                                            throw new Exception("AuthDocument vacío");
                                    }
                                    else
                                    {
                                        throw new Exception("No hay firma para generar documento de autorización");
                                    }
                                }

                                step = 232;
                                // Saving here stores the generated documents on the request, so
                                // the null checks above skip generation when the header already
                                // carries them.
                                await o_reqhdr.SaveAsync();

                                step = 233;
                                // The PDFs are written to disk because the browser's file inputs
                                // take a local path, not bytes; a missing authorization or
                                // identification document ends the stage as a saved error.
                                if (o_reqhdr.AuthDocument != null && o_reqhdr.AuthDocument.Length > 0)
                                {
                                    System.IO.File.WriteAllBytes(pathAuDoc, o_reqhdr.AuthDocument);
                                    AddLog("Creando documento de Identificacion paso 3: " + reqid, pSerialNumber);
                                }
                                else
                                {
                                    stopwatch.Stop();
                                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                    o_reqhdr.Resultado = $"ERR AUT: AuthDocument no generado - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                    await o_reqhdr.SaveAsync();
                                    return o_reqhdr;
                                }

                                step = 234;
                                if (o_reqhdr.IdentificationDocument != null && o_reqhdr.IdentificationDocument.Length > 0)
                                {
                                    AddLog("Creando documento PDF de Identificacion paso 9: " + reqid, pSerialNumber);
                                    System.IO.File.WriteAllBytes(pathIdDoc, o_reqhdr.IdentificationDocument);
                                    AddLog("Creando documento de Identificacion paso 11: " + reqid, pSerialNumber);
                                }
                                else
                                {
                                    stopwatch.Stop();
                                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                    o_reqhdr.Resultado = $"ERR AUT: IdentificationDocument no generado - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                    await o_reqhdr.SaveAsync();
                                    return o_reqhdr;
                                }

                                step = 235;
                                // The page is expected to show at least two file inputs: the first
                                // gets the identification PDF, the second the authorization PDF,
                                // so the order of the uploads matters.
                                var fileInputs = driver.FindElements(By.XPath("//input[@type='file']")).ToList();
                                if (fileInputs.Count >= 2)
                                {
                                    var js = (IJavaScriptExecutor)driver;
                                    step = 236;
                                    if (System.IO.File.Exists(pathIdDoc))
                                    {
                                        // SendKeys with a path is how Selenium fills a file input;
                                        // the input and change events are then fired with bubbling
                                        // so handlers attached to the element or its parents run.
                                        fileInputs[0].SendKeys(pathIdDoc);
                                        js.ExecuteScript("arguments[0].dispatchEvent(new Event('input', { bubbles: true }));", fileInputs[0]);
                                        js.ExecuteScript("arguments[0].dispatchEvent(new Event('change', { bubbles: true }));", fileInputs[0]);
                                    }
                                    else
                                    {
                                        stopwatch.Stop();
                                        o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                        o_reqhdr.Resultado = $"ERR AUT: No existe archivo ID para upload - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                        await o_reqhdr.SaveAsync();
                                        return o_reqhdr;
                                    }

                                    step = 237;
                                    // A wait of up to 3 seconds for an error message or a file
                                    // input, giving the page time to react between the two
                                    // uploads; its result is not checked.
                                    WaitAnyVisible(driver, 3, By.Id("MensajeError"), By.XPath("//input[@type='file']"));

                                    step = 238;
                                    if (System.IO.File.Exists(pathAuDoc))
                                    {
                                        fileInputs[1].SendKeys(pathAuDoc);
                                        js.ExecuteScript("arguments[0].dispatchEvent(new Event('input', { bubbles: true }));", fileInputs[1]);
                                        js.ExecuteScript("arguments[0].dispatchEvent(new Event('change', { bubbles: true }));", fileInputs[1]);
                                    }
                                    else
                                    {
                                        stopwatch.Stop();
                                        o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                        o_reqhdr.Resultado = $"ERR AUT: No existe archivo AUT para upload - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                        await o_reqhdr.SaveAsync();
                                        return o_reqhdr;
                                    }

                                    step = 239;
                                    // The size message is checked right after both uploads. It
                                    // cancels the request outright, whatever Processing is, since
                                    // a later pass would upload the same files again.
                                    var msgCargaNow = TryGetCicVisibleMessage(driver, 4);

                                    if (!string.IsNullOrWhiteSpace(msgCargaNow) &&
                                        msgCargaNow.Contains("El archivo no debe exceder de 3 MB.", StringComparison.OrdinalIgnoreCase))
                                    {
                                        stopwatch.Stop();
                                        o_reqhdr.Resultado = $"ERR AUT: Archivo demasiado grande - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                        o_reqhdr.Status = (int)RequestStatus.Cancelado;
                                        await o_reqhdr.SaveAsync();
                                        return o_reqhdr;
                                    }

                                    step = 240;
                                    var btnGuardar = WaitClickable(driver, By.XPath("//button[span[contains(text(), 'Guardar Autorización')]]"), 10);
                                    if (btnGuardar != null)
                                    {
                                        step = 241;
                                        // This block is only reached for customers other than 999,
                                        // so the click path is the one taken; the click follows
                                        // the same defer-then-wait order as the search.
                                        if (clientConfiguration.CustomerId != 999)
                                        {
                                            if (await DeferRequestForSugefWaitAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, "Guardar autorización"))
                                            {
                                                return o_reqhdr;
                                            }
                                            await WaitForSugefRequestSlotAsync(reqid, pSerialNumber, "Guardar autorización", timerId);
                                            ClickElementRobust(driver, btnGuardar);
                                        }
                                        else
                                        {
                                            System.Windows.Forms.MessageBox.Show("No se hizo clic en Guardar por ser cliente 999");
                                        }
                                        step = 242;
                                        // Waits up to 10 seconds for the success box or a site
                                        // message. Success needs the box to be the target and to
                                        // carry visible text; the already-active message also
                                        // counts as success.
                                        var resultadoAut = WaitForCicPageResult(driver, 10, By.Id("divIdMensajeExitoso"));

                                        step = 243;
                                        var msgAut = resultadoAut.Kind == CicPageResultKind.Message
                                            ? resultadoAut.Message
                                            : null;

                                        var okAut = !string.IsNullOrWhiteSpace(resultadoAut.Kind == CicPageResultKind.Target
                                            ? TryGetVisibleText(driver, By.Id("divIdMensajeExitoso"), 1)
                                            : null);

                                        if (okAut)
                                        {
                                            autorizacionOk = true;
                                        }
                                        else if (!string.IsNullOrWhiteSpace(msgAut))
                                        {
                                            if (msgAut.Contains("ya tiene una autorización activa", StringComparison.OrdinalIgnoreCase))
                                            {
                                                autorizacionOk = true;
                                                yaAutorizado = true;
                                            }
                                            else
                                            {
                                                stopwatch.Stop();
                                                o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                                o_reqhdr.Resultado = $"ERR AUT: {SafeShort(msgAut)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                                await o_reqhdr.SaveAsync();
                                                return o_reqhdr;
                                            }
                                        }
                                        else
                                        {
                                            // Neither a success text nor a message after the click
                                            // is treated as an unconfirmed save and follows the
                                            // retry rule.
                                            stopwatch.Stop();
                                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                            o_reqhdr.Resultado = $"ERR AUT: Sin confirmación de éxito al guardar autorización - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                            await o_reqhdr.SaveAsync();
                                            return o_reqhdr;
                                        }
                                    }
                                    else
                                    {
                                        stopwatch.Stop();
                                        o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                        o_reqhdr.Resultado = $"ERR AUT: No se encontró botón Guardar Autorización - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                        await o_reqhdr.SaveAsync();
                                        return o_reqhdr;
                                    }
                                }
                                else
                                {
                                    stopwatch.Stop();
                                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                    o_reqhdr.Resultado = $"ERR AUT: No se encontraron los campos de carga de archivos - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                    await o_reqhdr.SaveAsync();
                                    return o_reqhdr;
                                }
                            }

                            // Final guard on the flags, so the stage ends as a saved error
                            // whenever neither a confirmed save nor an active authorization was
                            // seen.
                            if (!autorizacionOk && !yaAutorizado)
                            {
                                stopwatch.Stop();
                                o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                o_reqhdr.Resultado = $"ERR AUT: La autorización no quedó confirmada - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                await o_reqhdr.SaveAsync();
                                return o_reqhdr;
                            }
                        }
                        catch (Exception ex)
                        {
                            // The exception type and message, and the inner exception's type and
                            // message, are each shortened before being joined with the step
                            // number, keeping Resultado compact.
                            var exType = ex.GetType().Name;
                            var innerType = ex.InnerException?.GetType().Name ?? string.Empty;
                            var innerMsg = ex.InnerException?.Message ?? string.Empty;

                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado =
                                $"ERR s{step} {SafeShort(exType, DefaultCicElementRecoverySeconds)} {SafeShort(ex.Message, 80)} {SafeShort(innerType, 16)} {SafeShort(innerMsg, 60)} - " +
                                $"{stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";

                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }

                        break;
                    }

                    AddPerfStage(perfStages, stageWatch, "autorizacion");
                    TraceStage("Finaliza autorizacion");
                }

                TraceStage("Inicia abrir formulario reporte");
                // The report page is opened only for JobTypes 3, 4, 6 and 7; any other job type
                // relies on the page already showing.
                if (o_reqhdr.JobType == 3 || o_reqhdr.JobType == 4 || o_reqhdr.JobType == 6 || o_reqhdr.JobType == 7)
                {
                    driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/cic_externo/InformacionCrediticia/GenerarReporte");
                }

                // All three form fields must be visible, using DefaultCicElementRecoverySeconds as
                // the wait, before anything is filled.
                if (!WaitAllVisible(driver, DefaultCicElementRecoverySeconds, By.Id("TiposPersona"), By.Id("Identificacion"), By.Id("btn_Generar")))
                {
                    stopwatch.Stop();
                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                    // The text prefix follows the status just chosen: Reintentando when the
                    // request stays pending, Cancelado otherwise. The cooldown helper runs before
                    // the save so whatever it sets is stored with the result.
                    var estado = o_reqhdr.Status == (int)RequestStatus.Pendiente ? "Reintentando" : "Cancelado";
                    o_reqhdr.Resultado = $"{estado} - formulario no disponible - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                    ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "formulario reporte no disponible", o_reqhdr.Resultado);
                    await o_reqhdr.SaveAsync();
                    return o_reqhdr;
                }

                AddPerfStage(perfStages, stageWatch, "abrir formulario reporte");
                TraceStage("Finaliza abrir formulario reporte");

                // --- LLENAR FORMULARIO REPORTE ---
                try
                {
                    string tipoPersonaReporte = string.Empty;
                    try
                    {
                        tipoPersonaReporte = o_reqhdr.IdentificationType.ToString();
                    }
                    catch
                    {
                        tipoPersonaReporte = string.Empty;
                    }

                    // A blank person type skips the selection and leaves the form's current
                    // choice. A failed selection records the available options, trimmed to 140
                    // characters, to show what the site offered.
                    if (!string.IsNullOrWhiteSpace(tipoPersonaReporte))
                    {
                        var okTipoPersonaReporte = TrySelectByValueRobust(driver, By.Id("TiposPersona"), tipoPersonaReporte, timeoutSec: 10, retries: 4);
                        if (!okTipoPersonaReporte)
                        {
                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            var optsTipoPersona = DescribeSelectOptions(driver, By.Id("TiposPersona"), 140);
                            o_reqhdr.Resultado = $"ERR REP: No fue posible seleccionar TiposPersona={tipoPersonaReporte} opts={optsTipoPersona} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "seleccionar TiposPersona", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }
                    }
                }
                catch (Exception ex)
                {
                    stopwatch.Stop();
                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                    o_reqhdr.Resultado = $"ERR REP: Falló selección TiposPersona - {SafeShort(ex.Message)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                    ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "seleccionar TiposPersona", o_reqhdr.Resultado);
                    await o_reqhdr.SaveAsync();
                    return o_reqhdr;
                }

                // Identification entry is best effort: a missing field or an error is ignored and
                // generation goes ahead with whatever the field holds.
                try
                {
                    var txtIdentificacionReporte = WaitVisible(driver, By.Id("Identificacion"), 5);
                    if (txtIdentificacionReporte != null)
                    {
                        txtIdentificacionReporte.Clear();
                        if (!string.IsNullOrWhiteSpace(o_reqhdr.Identification))
                        {
                            txtIdentificacionReporte.SendKeys(o_reqhdr.Identification);
                        }
                    }
                }
                catch
                {
                    // continuar flujo normal
                }

                try
                {
                    var reporteTipo = "";

                    step = 320;
                    // Report type by job: 3 for JobType 3 and for customer 999 with JobType 7; 2
                    // for JobTypes 4, 6 and other JobType 7 requests. Any other job type selects
                    // nothing and keeps the form default.
                    if (o_reqhdr.JobType == 3 || (clientConfiguration.CustomerId.CompareTo(999) == 0 && o_reqhdr.JobType.CompareTo(7) == 0))
                    {
                        reporteTipo = "3";
                    }
                    else if (o_reqhdr.JobType == 4 || o_reqhdr.JobType == 7)
                    {
                        reporteTipo = "2";
                    }
                    else if (o_reqhdr.JobType == 6)
                    {
                        reporteTipo = "2";   //usa tipo reporte 2 porque 6 = autorización propia con log
                    }

                    if (!string.IsNullOrWhiteSpace(reporteTipo))
                    {
                        step = 321;
                        var okReporteTipo = TrySelectByValueRobust(driver, By.Id("TiposReporte"), reporteTipo, timeoutSec: 10, retries: 4);
                        if (!okReporteTipo)
                        {
                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado = $"ERR REP: No fue posible seleccionar TiposReporte={reporteTipo} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "seleccionar TiposReporte", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }
                    }
                }
                catch (Exception ex)
                {
                    stopwatch.Stop();
                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                    o_reqhdr.Resultado = $"ERR REP s{step}: {SafeShort(ex.Message)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                    ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, $"llenar formulario reporte s{step}", o_reqhdr.Resultado);
                    await o_reqhdr.SaveAsync();
                    return o_reqhdr;
                }

                AddPerfStage(perfStages, stageWatch, "llenar formulario reporte");
                TraceStage("Finaliza llenar formulario reporte");
                // --- GENERAR REPORTE (REINTENTOS) ---
                TraceStage("Inicia generar reporte");
                // Settings are floored: at least 1 generate attempt, at least 3 seconds of element
                // recovery and at least 5 of content recovery. Example: a setting of 0 attempts
                // becomes 1, and 2 recovery seconds become 3.
                var generateAttempts = Math.Max(1, GetIntAppSetting("CicGenerateReportMaxAttempts", 1));
                var elementRecoverySeconds = Math.Max(3, GetIntAppSetting("CicElementRecoverySeconds", DefaultCicElementRecoverySeconds));
                var contentRecoverySeconds = Math.Max(5, GetIntAppSetting("CicContentRecoverySeconds", DefaultCicContentRecoverySeconds));

                // Each attempt clicks Generar and waits for the report content or a site message.
                // A missing button, no response, an empty message or an exception moves to the
                // next attempt, and on the last attempt it is saved as an error instead. Example:
                // with 2 attempts, a first timeout retries and a second timeout saves Sin
                // respuesta.
                for (var i = 0; i < generateAttempts; i++)
                {
                    try
                    {
                        step = 301;
                        var btnBuscar = WaitClickableWithRecovery(
                            driver,
                            By.Id("btn_Generar"),
                            timeoutSec: 5,
                            maxRecoverySeconds: elementRecoverySeconds,
                            reqid: reqid,
                            context: "generar reporte");

                        if (btnBuscar == null)
                        {
                            if (i == generateAttempts - 1)
                            {
                                stopwatch.Stop();
                                o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                o_reqhdr.Resultado = $"ERR REP: No se encontró btn_Generar - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "btn_Generar no encontrado", o_reqhdr.Resultado);
                                await o_reqhdr.SaveAsync();
                                return o_reqhdr;
                            }
                            continue;
                        }

                        step = 302;
                        // Same defer check, slot wait and click order as the authorization clicks,
                        // so report generation counts against the same site request pacing.
                        if (await DeferRequestForSugefWaitAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, "Generar reporte"))
                        {
                            return o_reqhdr;
                        }
                        await WaitForSugefRequestSlotAsync(reqid, pSerialNumber, "Generar reporte", timerId);
                        ClickElementRobust(driver, btnBuscar, reqid, "generar reporte");

                        step = 303;
                        // Waits 10 seconds, extended by recovery up to contentRecoverySeconds, for
                        // an element with class contenido or a site message.
                        var contenidoReporte = WaitForCicPageResultWithRecovery(
                            driver,
                            10,
                            contentRecoverySeconds,
                            reqid,
                            "después de clic generar reporte",
                            By.ClassName("contenido"));

                        if (contenidoReporte.Kind == CicPageResultKind.None)
                        {
                            if (i == generateAttempts - 1)
                            {
                                stopwatch.Stop();
                                o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                o_reqhdr.Resultado = $"ERR REP: Sin respuesta al generar reporte - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "sin respuesta al generar reporte", o_reqhdr.Resultado);
                                await o_reqhdr.SaveAsync();
                                return o_reqhdr;
                            }
                            continue;
                        }

                        step = 304;
                        // Finding the content leaves the loop; the same element is looked up again
                        // in the parse block below.
                        if (contenidoReporte.Kind == CicPageResultKind.Target)
                        {
                            break;
                        }

                        step = 305;
                        var msgReporte = contenidoReporte.Message;
                        // Quota messages are checked first, so a quota limit is handled by its own
                        // helper before any other message rule.
                        if (await TryHandleSugefQuotaMessageAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, msgReporte))
                        {
                            return o_reqhdr;
                        }

                        if (!string.IsNullOrWhiteSpace(msgReporte))
                        {
                            if (EsNoAutorizadoCic(msgReporte))
                            {
                                // A not-authorized answer for JobType 6 switches TiposReporte to
                                // value 3 and generates again. A report found this way breaks out
                                // to the normal parse; no response or a message saves an error.
                                if (o_reqhdr.JobType == 6)
                                {
                                    step = 306;
                                    var tipoReporteFallback = WaitVisibleWithRecovery(
                                        driver,
                                        By.Id("TiposReporte"),
                                        timeoutSec: 5,
                                        maxRecoverySeconds: elementRecoverySeconds,
                                        reqid: reqid,
                                        context: "fallback público TiposReporte");

                                    if (tipoReporteFallback == null)
                                    {
                                        stopwatch.Stop();
                                        o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                        o_reqhdr.Resultado = $"ERR REP: No se encontró TiposReporte para fallback público - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                        ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "TiposReporte fallback público no encontrado", o_reqhdr.Resultado);
                                        await o_reqhdr.SaveAsync();
                                        return o_reqhdr;
                                    }

                                    var okTipoPublico = TrySelectByValueRobust(driver, By.Id("TiposReporte"), "3", timeoutSec: 10, retries: 4);
                                    if (!okTipoPublico)
                                    {
                                        stopwatch.Stop();
                                        o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                        o_reqhdr.Resultado = $"ERR REP: No fue posible seleccionar fallback público - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                        ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "seleccionar fallback público", o_reqhdr.Resultado);
                                        await o_reqhdr.SaveAsync();
                                        return o_reqhdr;
                                    }

                                    step = 307;
                                    var btnBuscarFallback = WaitClickableWithRecovery(
                                        driver,
                                        By.Id("btn_Generar"),
                                        timeoutSec: 5,
                                        maxRecoverySeconds: elementRecoverySeconds,
                                        reqid: reqid,
                                        context: "fallback público generar reporte");
                                    if (btnBuscarFallback == null)
                                    {
                                        stopwatch.Stop();
                                        o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                        o_reqhdr.Resultado = $"ERR REP: No se encontró btn_Generar para fallback público - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                        ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "btn_Generar fallback público no encontrado", o_reqhdr.Resultado);
                                        await o_reqhdr.SaveAsync();
                                        return o_reqhdr;
                                    }

                                    if (await DeferRequestForSugefWaitAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, "Generar reporte fallback público"))
                                    {
                                        return o_reqhdr;
                                    }
                                    await WaitForSugefRequestSlotAsync(reqid, pSerialNumber, "Generar reporte fallback público", timerId);
                                    ClickElementRobust(driver, btnBuscarFallback, reqid, "fallback público generar reporte");

                                    step = 308;
                                    // The public report wait allows 20 seconds, plus the content
                                    // recovery time.
                                    var contenidoFallback = WaitForCicPublicReportContent(driver, 20, contentRecoverySeconds, reqid, "fallback público");
                                    if (contenidoFallback.Kind == CicPageResultKind.None)
                                    {
                                        stopwatch.Stop();
                                        o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                        o_reqhdr.Resultado = $"ERR REP: Sin respuesta en fallback público - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                        ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "sin respuesta en fallback público", o_reqhdr.Resultado);
                                        await o_reqhdr.SaveAsync();
                                        return o_reqhdr;
                                    }

                                    if (contenidoFallback.Kind == CicPageResultKind.Target)
                                    {
                                        break;
                                    }

                                    var msgFallback = contenidoFallback.Message;
                                    stopwatch.Stop();
                                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                                    o_reqhdr.Resultado = $"ERR REP FB: {SafeShort(msgFallback)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                    ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "mensaje fallback público", o_reqhdr.Resultado);
                                    await o_reqhdr.SaveAsync();
                                    return o_reqhdr;
                                }

                                // For job types other than 6, not authorized is final: the request
                                // is cancelled whatever Processing is.
                                stopwatch.Stop();
                                o_reqhdr.Resultado = $"ERR: No Autorizado - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                o_reqhdr.Status = (int)RequestStatus.Cancelado;
                                await o_reqhdr.SaveAsync();
                                return o_reqhdr;
                            }

                            // A person missing from the registry is also final and cancels the
                            // request without a retry.
                            if (msgReporte.Contains("no existe en el padrón", StringComparison.OrdinalIgnoreCase))
                            {
                                stopwatch.Stop();
                                o_reqhdr.Resultado = $"ERR: No Existe en Padrón - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                                o_reqhdr.Status = (int)RequestStatus.Cancelado;
                                await o_reqhdr.SaveAsync();
                                return o_reqhdr;
                            }

                            stopwatch.Stop();
                            o_reqhdr.Resultado = $"ERR REP: {SafeShort(msgReporte)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            // Other messages are retried only when they are judged transient and
                            // Processing is below 10; anything else cancels.
                            o_reqhdr.Status = IsTransientSugefSiteMessage(msgReporte) && o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "mensaje transitorio del sitio", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }

                        // A message result with empty text falls through to here: retried unless
                        // this was the last attempt.
                        if (i == generateAttempts - 1)
                        {
                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado = $"ERR REP: No hubo reporte ni mensaje del sitio - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "sin reporte ni mensaje del sitio", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }
                    }
                    catch (Exception ex)
                    {
                        // Exceptions are swallowed on earlier attempts so the loop tries again; on
                        // the last one step shows where it failed.
                        if (i == generateAttempts - 1)
                        {
                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado = $"ERR REP s{step}: {SafeShort(ex.Message)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, $"generar reporte s{step}", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }
                    }
                }

                AddPerfStage(perfStages, stageWatch, "generar reporte");
                TraceStage("Finaliza generar reporte");
                // --- PARSEAR CONTENIDO DIV CLASE ---
                TraceStage("Inicia parsear reporte");
                try
                {
                    // The content is awaited again with a 15 second base wait; anything other than
                    // a target with an element throws into the catch, which inspects the page for
                    // a message.
                    var resultadoReporteFinal = WaitForCicPageResultWithRecovery(
                        driver,
                        timeoutSec: 15,
                        maxRecoverySeconds: Math.Max(5, GetIntAppSetting("CicContentRecoverySeconds", DefaultCicContentRecoverySeconds)),
                        reqid: reqid,
                        context: "parsear reporte",
                        By.ClassName("contenido"));

                    if (resultadoReporteFinal.Kind != CicPageResultKind.Target ||
                        resultadoReporteFinal.Element == null)
                    {
                        throw new Exception("No se encontró el contenido del reporte");
                    }

                    // outerHTML includes the contenido element's own tag. Loading it into
                    // HtmlAgilityPack and reading OuterHtml back gives the parsed form of that
                    // markup, which is what is saved and parsed.
                    var contenidoReporte = resultadoReporteFinal.Element.GetAttribute("outerHTML");
                    var doclDiv = new HtmlAgilityPack.HtmlDocument();
                    doclDiv.LoadHtml(contenidoReporte);

                    var outservDiv = doclDiv.DocumentNode.OuterHtml;
                    AddPerfStage(perfStages, stageWatch, "leer html reporte");
                    TraceStage("Finaliza leer html reporte");

                    // Both report files are named from Identification, so a later run for the same
                    // identification writes over them.
                    var htmlPath = CombineStorageFilePath(clientConfiguration.RutaReporteAlmacenamiento, "reporte-" + o_reqhdr.Identification + ".html");
                    System.IO.File.WriteAllText(htmlPath, outservDiv, Encoding.UTF8);
                    AddPerfStage(perfStages, stageWatch, "guardar html reporte");
                    TraceStage("Finaliza guardar html reporte");
                    var pdfPath = CombineStorageFilePath(clientConfiguration.RutaReporteAlmacenamiento, o_reqhdr.Identification + "-reporte.pdf");

                    // PDF creation is optional: an exception or a null result leaves only the HTML
                    // file and the request can still finish.
                    try
                    {
                        var pdfBytes = CreatePDF(outservDiv);
                        if (pdfBytes != null)
                        {
                            File.WriteAllBytes(pdfPath, pdfBytes);
                        }
                    }
                    catch
                    {
                        // fallback silencioso si falla generación de PDF
                    }

                    AddPerfStage(perfStages, stageWatch, "crear pdf reporte");
                    TraceStage("Finaliza crear pdf reporte");
                    // Building Reporte from the HTML with the numeric client code is the step
                    // timed as parsear/guardar reporte.
                    var reporte = new Reporte(outservDiv, pSerialNumber, (double)long.Parse(cic_codigocliente), null, ParsingMethod.CIC, reqid);
                    AddPerfStage(perfStages, stageWatch, "parsear/guardar reporte");
                    TraceStage("Finaliza parsear/guardar reporte");

                    // Finalizado is saved before the stopwatch stops, so the elapsed time in
                    // Resultado is read while it is still running.
                    o_reqhdr.Status = (int)RequestStatus.Finalizado;
                    o_reqhdr.Resultado = $"Exitoso - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                    await o_reqhdr.SaveAsync();
                    AddPerfStage(perfStages, stageWatch, "guardar status final");
                    TraceStage("Status final 5 actualizado");

                    stopwatch.Stop();
                    TraceCicPerfSummary(reqid, timerId, stopwatch, perfStages);
                    return o_reqhdr;
                }
                catch
                {
                    // fallback al mensaje visible del sitio
                    var msgFinal = TryGetCicVisibleMessage(driver, 2);

                    // Any exception in the parse block lands here, including failures of Reporte
                    // or the final save; the visible site message, read with a 2 second wait,
                    // decides what happens next, starting with the quota check.
                    if (await TryHandleSugefQuotaMessageAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, msgFinal))
                    {
                        return o_reqhdr;
                    }

                    // The public fallback is repeated here for JobType 6 when the not-authorized
                    // message shows up only after generation; it follows the same select, defer,
                    // wait and click order as the in-loop fallback.
                    if (o_reqhdr.JobType == 6 && EsNoAutorizadoCic(msgFinal))
                    {
                        TraceStage("JobType 6 no autorizado en parseo; inicia fallback público");
                        var recoverySeconds = Math.Max(3, GetIntAppSetting("CicElementRecoverySeconds", DefaultCicElementRecoverySeconds));
                        var parseContentRecoverySeconds = Math.Max(5, GetIntAppSetting("CicContentRecoverySeconds", DefaultCicContentRecoverySeconds));

                        var tipoReporteFallback = WaitVisibleWithRecovery(driver, By.Id("TiposReporte"), timeoutSec: 5, maxRecoverySeconds: recoverySeconds, reqid: reqid, context: "fallback público desde parseo TiposReporte");
                        if (tipoReporteFallback == null)
                        {
                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado = $"ERR REP: No se encontró TiposReporte para fallback público desde parseo - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "TiposReporte fallback público desde parseo no encontrado", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }

                        var okTipoPublico = TrySelectByValueRobust(driver, By.Id("TiposReporte"), "3", timeoutSec: 10, retries: 4);
                        if (!okTipoPublico)
                        {
                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado = $"ERR REP: No fue posible seleccionar fallback público desde parseo - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "seleccionar fallback público desde parseo", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }

                        var btnBuscarFallback = WaitClickableWithRecovery(driver, By.Id("btn_Generar"), timeoutSec: 5, maxRecoverySeconds: recoverySeconds, reqid: reqid, context: "fallback público desde parseo generar reporte");
                        if (btnBuscarFallback == null)
                        {
                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado = $"ERR REP: No se encontró btn_Generar para fallback público desde parseo - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "btn_Generar fallback público desde parseo no encontrado", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }

                        if (await DeferRequestForSugefWaitAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, "Generar reporte fallback público desde parseo"))
                        {
                            return o_reqhdr;
                        }
                        await WaitForSugefRequestSlotAsync(reqid, pSerialNumber, "Generar reporte fallback público desde parseo", timerId);
                        ClickElementRobust(driver, btnBuscarFallback, reqid, "fallback público desde parseo generar reporte");

                        var contenidoFallback = WaitForCicPublicReportContent(driver, 20, parseContentRecoverySeconds, reqid, "fallback público desde parseo");
                        // Success here needs both the target kind and its element; otherwise the
                        // message is checked for quota and then saved under the retry rule.
                        if (contenidoFallback.Kind != CicPageResultKind.Target ||
                            contenidoFallback.Element == null)
                        {
                            var msgFallback = contenidoFallback.Message;
                            if (await TryHandleSugefQuotaMessageAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, msgFallback))
                            {
                                return o_reqhdr;
                            }

                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado = $"ERR REP FB PARSE: {SafeShort(msgFallback)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "fallback público desde parseo", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }

                        try
                        {
                            // Same HTML normalization and file naming as the main parse, so a
                            // fallback report writes over the same HTML and PDF paths.
                            var contenidoFallbackText = contenidoFallback.Element.GetAttribute("outerHTML");
                            var doclFallback = new HtmlAgilityPack.HtmlDocument();
                            doclFallback.LoadHtml(contenidoFallbackText);

                            var outservFallback = doclFallback.DocumentNode.OuterHtml;

                            var htmlFallbackPath = CombineStorageFilePath(clientConfiguration.RutaReporteAlmacenamiento, "reporte-" + o_reqhdr.Identification + ".html");
                            System.IO.File.WriteAllText(htmlFallbackPath, outservFallback, Encoding.UTF8);

                            var pdfFallbackPath = CombineStorageFilePath(clientConfiguration.RutaReporteAlmacenamiento, o_reqhdr.Identification + "-reporte.pdf");
                            try
                            {
                                var pdfFallbackBytes = CreatePDF(outservFallback);
                                if (pdfFallbackBytes != null)
                                {
                                    File.WriteAllBytes(pdfFallbackPath, pdfFallbackBytes);
                                }
                            }
                            catch
                            {
                                // continuar aunque falle PDF
                            }

                            // The result is discarded; the constructor call alone is the parse and
                            // store step for the public report.
                            _ = new Reporte(outservFallback, pSerialNumber, (double)long.Parse(cic_codigocliente), null, ParsingMethod.CIC, reqid);

                            o_reqhdr.Status = (int)RequestStatus.Finalizado;
                            o_reqhdr.Resultado = $"Exitoso público por fallback JobType 6 - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            await o_reqhdr.SaveAsync();
                            stopwatch.Stop();
                            TraceCicPerfSummary(reqid, timerId, stopwatch, perfStages);
                            return o_reqhdr;
                        }
                        catch
                        {
                            stopwatch.Stop();
                            o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                            o_reqhdr.Resultado = $"ERR PARSE FB: No se pudo parsear reporte público fallback - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                            ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "parseo fallback público", o_reqhdr.Resultado);
                            await o_reqhdr.SaveAsync();
                            return o_reqhdr;
                        }
                    }

                    // A last quota check searches the page directly, for a quota message that
                    // TryGetCicVisibleMessage did not return.
                    var msgQuota = TryFindSugefQuotaMessage(driver);
                    if (await TryHandleSugefQuotaMessageAsync(o_reqhdr, reqid, pSerialNumber, stopwatch, msgQuota))
                    {
                        return o_reqhdr;
                    }

                    stopwatch.Stop();
                    // Like the other failures, content that was not found is retried while
                    // Processing is below 10 and cancelled from then on.
                    o_reqhdr.Status = o_reqhdr.Processing < 10 ? (int)RequestStatus.Pendiente : (int)RequestStatus.Cancelado;
                    // Resultado carries the site message when there is one; otherwise it states
                    // that the content was not found.
                    if (!string.IsNullOrWhiteSpace(msgFinal))
                    {
                        o_reqhdr.Resultado = $"ERR PARSE: {SafeShort(msgFinal)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                    }
                    else
                    {
                        o_reqhdr.Resultado = $"Reintentando - contenido no encontrado - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
                    }
                    ApplySugefTransientCooldownIfRetry(o_reqhdr, reqid, pSerialNumber, "contenido no encontrado", o_reqhdr.Resultado);
                    await o_reqhdr.SaveAsync();
                    return o_reqhdr;
                }
            }

            return o_reqhdr;
        }
    }
}
