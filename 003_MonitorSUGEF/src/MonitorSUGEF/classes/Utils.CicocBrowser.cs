/*
 * Drives the authorization flow on the CICOC web portal through Selenium and then stores the
 * report it returns. The flow runs in order: upload the signed authorization file, sign the
 * declaration with a short on-screen code, generate the report, then save it. Each step ends by
 * waiting for the control the next step needs: the upload waits for the sign button, and signing
 * waits for the generate button. The code is handed to the GAUDI coordinator or written with the
 * pin to a text file named after it. Shared helpers wait for elements, trace slow waits, treat
 * only displayed elements as present, and recover an expired session.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using HtmlAgilityPack;
using OpenQA.Selenium;
using OpenQA.Selenium.Support.UI;
using SeleniumExtras.WaitHelpers;

namespace MonitorSUGEF.classes
{
    internal partial class Utils
    {
        /// <summary>
        /// Makes up to five attempts, two seconds apart, to type the file path into the file input,
        /// which is how Selenium attaches a file. A missing input only leads to another attempt,
        /// but the blank initial search form throws at once. On a normal return the sign button has
        /// been seen, so the page is ready for CicocSignAuthorization.
        /// </summary>
        private static void CicocUploadAuthorization(IWebDriver driver, string filePath, string serialNumber)
        {
            AddLog("CICOC Selenium V2: subiendo autorizacion firmada", serialNumber);
            // The file is checked before any browser work, so a missing file fails with
            // FileNotFoundException rather than as an upload error.
            if (!File.Exists(filePath))
            {
                throw new FileNotFoundException("No existe el archivo de autorizacion CICOC.", filePath);
            }

            bool uploaded = false;
            for (int i = 0; i < 5; i++)
            {
                try
                {
                    // This check runs inside each attempt, and its exception is not a
                    // NoSuchElementException, so it leaves the loop at once instead of being
                    // retried.
                    if (CicocLooksLikeInitialSearchForm(driver))
                    {
                        throw new Exception("CICOC devolvio el formulario inicial despues de validar credito; no se genero el paso de autorizacion.");
                    }

                    driver.FindElement(By.Id("archivoFormularioAutorizacion")).SendKeys(filePath);
                    uploaded = true;
                    AddLog("CICOC Selenium V2: archivo de autorizacion subido.", serialNumber);
                    break;
                }
                catch (NoSuchElementException)
                {
                    AddLog("CICOC Selenium V2: campo archivoFormularioAutorizacion no encontrado.", serialNumber);
                    Thread.Sleep(2000);
                }
            }

            // uploaded stays false only when all five attempts hit NoSuchElementException, which
            // is about ten seconds of sleeping in total.
            if (!uploaded)
            {
                throw new Exception("CICOC no mostro el campo para subir la autorizacion firmada.");
            }

            bool submitted = false;
            // The loop uses <=, so the submit button gets six attempts, 500 ms apart.
            for (int i = 0; i <= 5; i++)
            {
                try
                {
                    driver.FindElement(By.XPath("//button[@onclick='ValidarFormularioDeAutorizacion()']")).Click();
                    submitted = true;
                    AddLog("CICOC Selenium V2: clic Siguiente autorizacion.", serialNumber);
                    break;
                }
                catch (NoSuchElementException)
                {
                    AddLog("CICOC Selenium V2: boton ValidarFormularioDeAutorizacion no encontrado.", serialNumber);
                    Thread.Sleep(500);
                    // After a miss, a page on the portal's error address is sent back to the
                    // new-authorization page so the next try can find the button; the uploaded
                    // file is not sent again in this loop.
                    if (driver.Url.Contains("https://cic.sugef.fi.cr/CICOC/Error/", StringComparison.OrdinalIgnoreCase))
                    {
                        driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CICOC/Autorizaciones/IncluirNuevaAutorizacion");
                    }
                }
            }

            if (!submitted)
            {
                throw new Exception("CICOC no permitio enviar la autorizacion firmada.");
            }

            // The page source is read right after the click with no wait, so only an error text
            // already present at that moment is caught.
            if (driver.PageSource.Contains("error validando el formulario de autorizac", StringComparison.OrdinalIgnoreCase))
            {
                throw new Exception("CICOC reporto error validando el formulario de autorizacion.");
            }

            // Success means the sign button became displayed within 30 seconds.
            // CicocWaitAnyVisible returns false rather than throwing, so this exception is what
            // reports the timeout.
            if (!CicocWaitAnyVisible(driver, 30,
                By.Id("btnFirmarDeclaracionJurada")))
            {
                throw new Exception("CICOC no mostro el boton de firma digital despues de subir la autorizacion.");
            }
        }
        /// <summary>
        /// Clicks the sign button (five tries, two seconds apart), then polls for the code shown by
        /// the page and passes it with the pin to CicocWritePinCode. Only a code of exactly three
        /// characters is used; anything else is logged and read again after 1.5 seconds. The method
        /// ends by waiting up to 60 seconds for the generate button, which CicocGenerateReport
        /// needs.
        /// </summary>
        private static void CicocSignAuthorization(IWebDriver driver, string pin, string serialNumber)
        {
            bool firmaInicialEncontrada = false;
            for (int i = 0; i < 5; i++)
            {
                try
                {
                    driver.FindElement(By.Id("btnFirmarDeclaracionJurada")).Click();
                    firmaInicialEncontrada = true;
                    AddLog("CICOC Selenium V2: clic Firmar Declaracion Jurada.", serialNumber);
                    break;
                }
                catch (NoSuchElementException)
                {
                    AddLog("CICOC Selenium V2: boton btnFirmarDeclaracionJurada no encontrado.", serialNumber);
                    Thread.Sleep(2000);
                }
            }

            if (!firmaInicialEncontrada)
            {
                throw new Exception("CICOC no mostro el boton para firmar la declaracion jurada.");
            }
            else if (firmaInicialEncontrada)
            {
                bool codigoCaptured = false;
                for (int i = 0; i < 5; i++)
                {
                    try
                    {
                        // The code may be split across several span elements, so their texts are
                        // joined: spans "4", "7" and "2" give "472". When the markup holds no
                        // spans, the element's visible text is used instead.
                        var fvaCodigos = driver.FindElement(By.ClassName("fvaCodigo"));
                        var html = fvaCodigos.GetAttribute("innerHTML");

                        HtmlDocument htmlDoc = new HtmlDocument();
                        htmlDoc.LoadHtml(html);

                        var spans = htmlDoc.DocumentNode.SelectNodes("//span");
                        string codigo = spans != null
                            ? string.Join("", spans.Select(span => span.InnerText)).Trim()
                            : fvaCodigos.Text?.Trim() ?? string.Empty;
                        if (codigo.Length == 3)
                        {
                            // A failed hand-off throws CicocNonRetryableException. It is not a
                            // NoSuchElementException, so it leaves the loop at once instead of
                            // asking the page for a second code.
                            if (!CicocWritePinCode(codigo, pin, "firma declaracion CICOC", TimeSpan.FromSeconds(45)))
                            {
                                throw new CicocNonRetryableException("GAUDI integrado no confirmo la firma de declaracion CICOC; no se reintentara para evitar una solicitud FVA duplicada o pendiente.");
                            }
                            codigoCaptured = true;
                            AddLog("CICOC Selenium V2: codigo GAUDI/FVA declaracion capturado " + codigo, serialNumber);
                            break;
                        }
                        AddLog("CICOC Selenium V2: codigo GAUDI/FVA declaracion aun no valido.", serialNumber);
                        Thread.Sleep(1500);
                    }
                    catch (NoSuchElementException)
                    {
                        AddLog("CICOC Selenium V2: codigo GAUDI/FVA declaracion no encontrado.", serialNumber);
                        Thread.Sleep(2000);
                        // When the page already says the signature could not be made, polling
                        // stops early. codigoCaptured is still false at that point, so the capture
                        // exception below follows.
                        if (driver.PageSource.Contains("No se puede firmar la", StringComparison.OrdinalIgnoreCase)
                            || driver.PageSource.Contains("No se logró realizar la firma", StringComparison.OrdinalIgnoreCase))
                        {
                            break;
                        }
                    }
                }

                if (!codigoCaptured)
                {
                    throw new Exception("No se pudo capturar el codigo GAUDI/FVA para firmar la declaracion CICOC.");
                }
            }

            if (!CicocWaitAnyVisible(driver, 60,
                By.XPath("//button[@onclick='ObtenerReporteCrediticio()']")))
            {
                throw new Exception("CICOC no habilito el boton para generar reporte despues de la firma.");
            }
        }
        /// <summary>
        /// Runs up to five rounds. Each round waits 20 seconds for the generate button to be
        /// enabled and displayed, clicks it, then waits 20 seconds for the report container's
        /// outerHTML to reach 200 characters. The kind of click changes by round: a native click
        /// first, a script click on the second and third rounds, and from the fourth round the
        /// page's own function if it exists, with a script click as the fallback. A timeout or a
        /// missing element sleeps three seconds and starts the next round.
        /// </summary>
        private static string CicocGenerateReport(IWebDriver driver, string serialNumber)
        {
            AddLog("CICOC Selenium V2: generando reporte", serialNumber);
            Exception? ultimoError = null;
            for (int generarIntento = 0; generarIntento < 5; generarIntento++)
            {
                // Checked before each round, so a signing failure shown on the page ends the
                // method at once instead of using up the remaining rounds.
                if (driver.PageSource.Contains("No se logró realizar la firma", StringComparison.OrdinalIgnoreCase)
                    || driver.PageSource.Contains("No se puede firmar la", StringComparison.OrdinalIgnoreCase))
                {
                    throw new Exception("CICOC reporto que no se pudo firmar la declaracion.");
                }

                try
                {
                    // Returning null keeps WebDriverWait polling, so a button that exists but is
                    // disabled or hidden is waited on rather than clicked.
                    var generarBtn = new WebDriverWait(driver, TimeSpan.FromSeconds(20)).Until(drv =>
                    {
                        var btn = drv.FindElement(By.XPath("//button[@onclick='ObtenerReporteCrediticio()']"));
                        return btn.Enabled && btn.Displayed ? btn : null;
                    });

                    ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].scrollIntoView({block:'center'});", generarBtn);
                    // Only the first round uses a native click; later rounds click through script,
                    // which does not depend on where the element sits on screen.
                    if (generarIntento == 0)
                    {
                        generarBtn.Click();
                        AddLog($"CICOC Selenium V2: clic Generar Reporte Crediticio ({generarIntento + 1}/5).", serialNumber);
                    }
                    else if (generarIntento < 3)
                    {
                        ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].click();", generarBtn);
                        AddLog($"CICOC Selenium V2: clic JS Generar Reporte Crediticio ({generarIntento + 1}/5).", serialNumber);
                    }
                    else
                    {
                        var invocoFuncionDirecta = ((IJavaScriptExecutor)driver).ExecuteScript(@"
                            if (typeof ObtenerReporteCrediticio === 'function') {
                                ObtenerReporteCrediticio();
                                return true;
                            }
                            arguments[0].click();
                            return false;", generarBtn);
                        AddLog($"CICOC Selenium V2: invoca ObtenerReporteCrediticio ({generarIntento + 1}/5), funcionDirecta={invocoFuncionDirecta}.", serialNumber);
                    }

                    // A container shorter than 200 characters counts as not filled yet, so an
                    // empty placeholder div is never returned as the report. Missing or stale
                    // elements during re-rendering just keep the wait polling.
                    var reporteContenido = new WebDriverWait(driver, TimeSpan.FromSeconds(20)).Until(drv =>
                    {
                        try
                        {
                            var contenidoReporte = drv.FindElement(By.Id("divReporteCrediticio")).GetAttribute("outerHTML");
                            return !string.IsNullOrWhiteSpace(contenidoReporte) && contenidoReporte.Length >= 200
                                ? contenidoReporte
                                : null;
                        }
                        catch (NoSuchElementException)
                        {
                            return null;
                        }
                        catch (StaleElementReferenceException)
                        {
                            return null;
                        }
                    });

                    // The markup is loaded into HtmlAgilityPack and read back through OuterHtml,
                    // so the caller gets the parser's serialization of the container rather than
                    // the raw string.
                    var reportDoc = new HtmlDocument();
                    reportDoc.LoadHtml(reporteContenido);
                    return reportDoc.DocumentNode.OuterHtml;
                }
                catch (WebDriverTimeoutException)
                {
                    // Only the last round's error is kept; it becomes the inner exception of the
                    // final throw.
                    ultimoError = new Exception($"CICOC no devolvio contenido de reporte crediticio en el intento {generarIntento + 1}.");
                    AddLog("CICOC Selenium V2: boton/reporte ObtenerReporteCrediticio no disponible aun.", serialNumber);
                    Thread.Sleep(3000);
                }
                catch (NoSuchElementException)
                {
                    ultimoError = new Exception($"CICOC no encontro el boton ObtenerReporteCrediticio en el intento {generarIntento + 1}.");
                    AddLog("CICOC Selenium V2: boton ObtenerReporteCrediticio no encontrado.", serialNumber);
                    Thread.Sleep(3000);
                }
            }
            // Reached only after all five rounds ended in a timeout or a missing element.
            throw new Exception("CICOC no devolvio contenido de reporte crediticio despues de varios intentos.", ultimoError);
        }
        /// <summary>
        /// Builds a Reporte from the HTML, records a billing entry, and writes the HTML and a PDF
        /// rendering to the configured report folder. It then mails them together with the
        /// identification and authorization PDFs that share the folder and the identification-based
        /// names. Any exception turns into a log line and false, and steps already completed, such
        /// as the billing entry or files already written, are not undone.
        /// </summary>
        private static bool SaveCicocReportFromHtml(CICOCRequest cicocRequest, string reportHtml, string pSerialNumber, long internalCustomerId, string codigoCliente)
        {
            try
            {
                // long.Parse throws on a non-numeric codigoCliente. The catch below turns that
                // into false before any billing entry is made.
                Reporte reporte = new Reporte(reportHtml, pSerialNumber, long.Parse(codigoCliente), cicocRequest.SignedDocument, ParsingMethod.CICOC, cicocRequest.RequestID.ToString());

                cicocRequest.ContenidoReporte = reporte.ReporteRaw;
                AddFacturacion(internalCustomerId, cicocRequest.Identification, cicocRequest.IdentificationType, cicocRequest.RequestID.ToString(), pSerialNumber,1);

                string rutaReportes = ValidarRuta(ConfigurationClient.Instance.RutaReporteAlmacenamiento);
                // Files are named by identification only, for example "123-reporte.html", so a
                // later report for the same identification overwrites the earlier files.
                string htmlPath = Path.Combine(rutaReportes, $"{cicocRequest.Identification}-reporte.html");
                string pdfPath = Path.Combine(rutaReportes, $"{cicocRequest.Identification}-reporte.pdf");

                // File.WriteAllText with Encoding.UTF8 writes a byte order mark before the HTML.
                File.WriteAllText(htmlPath, reportHtml, Encoding.UTF8);
                File.WriteAllBytes(pdfPath, CreatePDF(reportHtml));
                // The identification and authorization paths are only built here; this method does
                // not check that those files exist.
                SendReportsByMail(cicocRequest.UserEmail, cicocRequest.Identification, Path.Combine(rutaReportes, $"{cicocRequest.Identification}-identificacion.pdf"), Path.Combine(rutaReportes, $"{cicocRequest.Identification}-autorizacion.pdf"), htmlPath, pdfPath);
                return true;
            }
            catch (Exception ex)
            {
                AddLog($"Error guardando reporte CICOC Selenium {cicocRequest.RequestID.ToString()}: {ex.Message}", pSerialNumber);
                return false;
            }
        }
        /// <summary>
        /// Any one signal counts as logged in: the page text, the entity-selection address, or a
        /// displayed menu, user dropdown or new-authorization link. CicocExists counts only
        /// displayed elements and swallows driver errors, so a failing check reads as false.
        /// </summary>
        private static bool CicocIsLoggedIn(IWebDriver driver)
        {
            return driver.PageSource.Contains("Incluir Autori", StringComparison.OrdinalIgnoreCase)
                || driver.Url.Contains("/CICOC/Usuario/SeleccionarEntidad", StringComparison.OrdinalIgnoreCase)
                || CicocExists(driver, By.Id("MenuAutorizaciones"))
                || CicocExists(driver, By.Id("userDropdown"))
                || CicocExists(driver, By.CssSelector("a[href='/CICOC/Autorizaciones/IncluirNuevaAutorizacion']"));
        }

        /// <summary>
        /// Sends a page stuck on the portal's error address back to the portal root. Every path
        /// returns true, so the result does not report whether anything happened.
        /// </summary>
        private static bool CicocValidarSesion(IWebDriver driver)
        {
            if (driver.Url.Contains("https://cic.sugef.fi.cr/CICOC/Error/", StringComparison.OrdinalIgnoreCase))
            {
                driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CICOC/");   
            }

            return true;
        }

        /// <summary>
        /// Returns false without touching the browser when no expiry text is found. Otherwise it
        /// prefers the page's displayed and enabled redirect button, with a native click and a
        /// script click as the fallback. It goes to the login address directly only when that
        /// button is absent or clicking it throws. Either way it waits up to five seconds for the
        /// document to load and returns true.
        /// </summary>
        private static bool CicocRecoverExpiredSession(IWebDriver driver, string serialNumber)
        {
            if (!CicocHasExpiredSession(driver))
            {
                return false;
            }

            // From here on the method returns true on every path, so a true result means a new
            // login was started, not that it succeeded.
            AddLog("CICOC Selenium: sesión caducada detectada; se reinicia login.", serialNumber);

            try
            {
                var btnRedirectLogin = driver.FindElements(By.Id("btnRedirectLogin"))
                    .FirstOrDefault(x => x.Displayed && x.Enabled);

                if (btnRedirectLogin != null)
                {
                    try
                    {
                        btnRedirectLogin.Click();
                    }
                    catch
                    {
                        ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].click();", btnRedirectLogin);
                    }

                    CicocWaitDocumentReady(driver, 5);
                    return true;
                }
            }
            catch
            {
            }

            // Reached when no usable redirect button was found or when locating or clicking it
            // threw.
            driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CICOC/Home/Login");
            CicocWaitDocumentReady(driver, 5);
            return true;
        }

        /// <summary>
        /// Both parts must match: the expiry fragment, plus either the Spanish or the English
        /// session fragment, all case-insensitive. Matching fragments lets accented and unaccented
        /// spellings both match. An error while reading the page counts as not expired.
        /// </summary>
        private static bool CicocHasExpiredSession(IWebDriver driver)
        {
            try
            {
                string pageSource = driver.PageSource ?? string.Empty;
                return pageSource.Contains("caducad", StringComparison.OrdinalIgnoreCase)
                       && (pageSource.Contains("sesi", StringComparison.OrdinalIgnoreCase)
                           || pageSource.Contains("session", StringComparison.OrdinalIgnoreCase));
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Waits until document.readyState is complete. A timeout or a script error is swallowed,
        /// so the caller goes on after at most the given seconds whether or not loading finished.
        /// </summary>
        private static void CicocWaitDocumentReady(IWebDriver driver, int seconds)
        {
            try
            {
                new WebDriverWait(driver, TimeSpan.FromSeconds(seconds))
                    .Until(d => (bool)((IJavaScriptExecutor)d).ExecuteScript("return document.readyState == 'complete'"));
            }
            catch
            {
            }
        }

        /// <summary>
        /// Waits up to 15 seconds for visibility, then clears the field and types into it. Unlike
        /// CicocSetValue, it sends no events and lets every failure propagate.
        /// </summary>
        private static void CicocSetInput(IWebDriver driver, By by, string value)
        {
            var element = CicocWaitVisible(driver, by, 15);
            element.Clear();
            element.SendKeys(value);
        }

        /// <summary>
        /// Typing is tried first and its errors are ignored. The value is then forced through
        /// script, and input, change and blur events are dispatched, so page listeners see the
        /// value even when keystrokes fail. A null value is set as an empty string.
        /// </summary>
        private static void CicocSetValue(IWebDriver driver, By by, string value, int seconds)
        {
            var element = CicocWaitVisible(driver, by, seconds);
            try
            {
                element.Clear();
                element.SendKeys(value);
            }
            catch
            {
            }

            ((IJavaScriptExecutor)driver).ExecuteScript(
                "arguments[0].value = arguments[1];" +
                "arguments[0].dispatchEvent(new Event('input', { bubbles: true }));" +
                "arguments[0].dispatchEvent(new Event('change', { bubbles: true }));" +
                "arguments[0].dispatchEvent(new Event('blur', { bubbles: true }));",
                element,
                value ?? string.Empty);
        }

        /// <summary>
        /// Polls the options every 250 ms, building SelectElement again each round so options the
        /// page adds later are seen. The visibility wait and this loop each use the full seconds,
        /// so the call can take about twice that. When nothing matches, the exception lists each
        /// option as value or value:text, for example "A:Alpha, B".
        /// </summary>
        private static void CicocSelectByValue(IWebDriver driver, By by, string value, int seconds)
        {
            var element = CicocWaitVisible(driver, by, seconds);
            var select = new SelectElement(element);
            var stopwatch = Stopwatch.StartNew();

            while (stopwatch.Elapsed < TimeSpan.FromSeconds(seconds))
            {
                select = new SelectElement(element);
                // The value is matched without regard to case, and the page's own value of the
                // matching option is passed to SelectByValue, which needs an exact match.
                var opcionEncontrada = select.Options.FirstOrDefault(x => string.Equals(x.GetAttribute("value"), value, StringComparison.OrdinalIgnoreCase));
                if (opcionEncontrada != null)
                {
                    select.SelectByValue(opcionEncontrada.GetAttribute("value"));
                    ((IJavaScriptExecutor)driver).ExecuteScript(
                        "arguments[0].dispatchEvent(new Event('change', { bubbles: true }));" +
                        "arguments[0].dispatchEvent(new Event('blur', { bubbles: true }));",
                        element);
                    return;
                }

                Thread.Sleep(250);
            }

            var opciones = string.Join(", ", select.Options.Select(x =>
            {
                var optionValue = x.GetAttribute("value") ?? "";
                var optionText = x.Text?.Trim() ?? "";
                return string.IsNullOrWhiteSpace(optionText) ? optionValue : $"{optionValue}:{optionText}";
            }));
            throw new NoSuchElementException($"CICOC no encontro la opcion value '{value}' en {by}. Opciones disponibles: [{opciones}]");
        }

        /// <summary>
        /// Picks the first option whose text contains the given text, ignoring case, then selects
        /// it by its full text with an exact match. For example, "juri" finds "Juridica". There is
        /// no polling, so the options must already be loaded once the element is visible.
        /// </summary>
        private static void CicocSelectByTextContains(IWebDriver driver, By by, string text, int seconds)
        {
            var element = CicocWaitVisible(driver, by, seconds);
            var select = new SelectElement(element);
            var option = select.Options.FirstOrDefault(x => (x.Text ?? "").Contains(text, StringComparison.OrdinalIgnoreCase));
            if (option == null)
            {
                throw new NoSuchElementException($"CICOC no encontro una opcion que contenga '{text}' en {by}.");
            }

            select.SelectByText(option.Text, false);
            ((IJavaScriptExecutor)driver).ExecuteScript(
                "arguments[0].dispatchEvent(new Event('change', { bubbles: true }));" +
                "arguments[0].dispatchEvent(new Event('blur', { bubbles: true }));",
                element);
        }

        /// <summary>
        /// A native click is tried first. Any exception, such as another element covering the
        /// target, falls back to a script click on the same element.
        /// </summary>
        private static void CicocClick(IWebDriver driver, By by, int seconds)
        {
            var element = CicocWaitClickable(driver, by, seconds);
            try
            {
                element.Click();
            }
            catch
            {
                ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].click();", element);
            }
        }

        /// <summary>
        /// Traces the wait's timing both on success and on failure, then rethrows the wait's
        /// exception unchanged.
        /// </summary>
        private static IWebElement CicocWaitVisible(IWebDriver driver, By by, int seconds)
        {
            var stopwatch = Stopwatch.StartNew();
            try
            {
                var element = new WebDriverWait(driver, TimeSpan.FromSeconds(seconds)).Until(ExpectedConditions.ElementIsVisible(by));
                CicocTraceWait("visible", by, seconds, stopwatch.Elapsed, true);
                return element;
            }
            catch
            {
                CicocTraceWait("visible", by, seconds, stopwatch.Elapsed, false);
                throw;
            }
        }

        /// <summary>
        /// Same pattern as CicocWaitVisible, except that the element must also be enabled for
        /// Selenium to count it as clickable.
        /// </summary>
        private static IWebElement CicocWaitClickable(IWebDriver driver, By by, int seconds)
        {
            var stopwatch = Stopwatch.StartNew();
            try
            {
                var element = new WebDriverWait(driver, TimeSpan.FromSeconds(seconds)).Until(ExpectedConditions.ElementToBeClickable(by));
                CicocTraceWait("clickable", by, seconds, stopwatch.Elapsed, true);
                return element;
            }
            catch
            {
                CicocTraceWait("clickable", by, seconds, stopwatch.Elapsed, false);
                throw;
            }
        }

        /// <summary>
        /// Polls every 500 ms until the deadline, checking the locators in the given order and
        /// returning true on the first displayed match. A timeout returns false rather than
        /// throwing. The joined XPath locator built at the end only feeds the trace text.
        /// </summary>
        private static bool CicocWaitAnyVisible(IWebDriver driver, int seconds, params By[] bys)
        {
            var stopwatch = Stopwatch.StartNew();
            DateTime limit = DateTime.Now.AddSeconds(seconds);
            // With an empty bys array, the loop just sleeps until the deadline and then returns
            // false.
            while (DateTime.Now < limit)
            {
                foreach (var by in bys)
                {
                    if (CicocExists(driver, by))
                    {
                        CicocTraceWait("any-visible", by, seconds, stopwatch.Elapsed, true);
                        return true;
                    }
                }

                Thread.Sleep(500);
            }

            CicocTraceWait("any-visible", By.XPath(string.Join(" | ", bys.Select(x => x.ToString()))), seconds, stopwatch.Elapsed, false);
            return false;
        }

        /// <summary>
        /// Traces the result and rethrows the timeout. CicocWaitUntilTrue below turns every failure
        /// into false instead.
        /// </summary>
        private static void CicocWaitUntil(IWebDriver driver, Func<IWebDriver, bool> condition, int seconds)
        {
            var stopwatch = Stopwatch.StartNew();
            try
            {
                new WebDriverWait(driver, TimeSpan.FromSeconds(seconds)).Until(condition);
                CicocTraceWait("condition", null, seconds, stopwatch.Elapsed, true);
            }
            catch
            {
                CicocTraceWait("condition", null, seconds, stopwatch.Elapsed, false);
                throw;
            }
        }

        private static bool CicocWaitUntilTrue(IWebDriver driver, Func<IWebDriver, bool> condition, int seconds)
        {
            var stopwatch = Stopwatch.StartNew();
            try
            {
                // WebDriverWait keeps polling while the condition returns false, so result is true
                // whenever Until returns.
                bool result = new WebDriverWait(driver, TimeSpan.FromSeconds(seconds)).Until(condition);
                CicocTraceWait("condition-bool", null, seconds, stopwatch.Elapsed, result);
                return result;
            }
            catch
            {
                CicocTraceWait("condition-bool", null, seconds, stopwatch.Elapsed, false);
                return false;
            }
        }

        /// <summary>
        /// Writes a trace only when debug is on, and skips successes that took under one second, so
        /// the log holds slow waits and every timeout. Example: a visible wait that finished after
        /// 2.3456 s of 15 logs "2.346s de max 15s".
        /// </summary>
        private static void CicocTraceWait(string kind, By by, int timeoutSeconds, TimeSpan elapsed, bool success)
        {
            if (!ConfigurationClient.Instance.Debug)
            {
                return;
            }

            if (success && elapsed.TotalSeconds < 1)
            {
                return;
            }

            var status = success ? "OK" : "TIMEOUT";
            var selector = by != null ? $" | {by}" : string.Empty;
            TraceProcessingDebug($"[CICOC WAIT] {kind}{selector} | {status} | {elapsed.TotalSeconds:0.###}s de max {timeoutSeconds}s");
        }

        /// <summary>
        /// Counts only displayed elements. Any driver error, including a stale element, reads as
        /// absent.
        /// </summary>
        private static bool CicocExists(IWebDriver driver, By by)
        {
            try
            {
                return driver.FindElements(by).Any(x => x.Displayed);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// True only when all three search-form fields are displayed, none of the upload, sign or
        /// generate controls is displayed, and the identification field is empty. Errors give
        /// false. This tells a page that went back to the blank search form apart from one where
        /// the upload input simply has not appeared yet.
        /// </summary>
        private static bool CicocLooksLikeInitialSearchForm(IWebDriver driver)
        {
            try
            {
                bool pageHasSearchForm = CicocExists(driver, By.Id("IdentificacionID"))
                    && CicocExists(driver, By.Id("IdTipoPersona"))
                    && CicocExists(driver, By.Id("btnBuscarAutorizaciones"));
                bool pageHasWorkflowControls = CicocExists(driver, By.Id("archivoFormularioAutorizacion"))
                    || CicocExists(driver, By.Id("btnFirmarDeclaracionJurada"))
                    || CicocExists(driver, By.XPath("//button[@onclick='ObtenerReporteCrediticio()']"));

                if (!pageHasSearchForm || pageHasWorkflowControls)
                {
                    return false;
                }

                string? identificationValue = driver.FindElement(By.Id("IdentificacionID")).GetAttribute("value");
                return string.IsNullOrWhiteSpace(identificationValue);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Waits for a visible notify container and returns its message text. A timeout or a
        /// missing message span gives an empty string, so an empty result cannot tell "no message"
        /// from a blank one.
        /// </summary>
        private static string CicocTryGetNotifyMessage(IWebDriver driver, int seconds)
        {
            try
            {
                var alert = new WebDriverWait(driver, TimeSpan.FromSeconds(seconds))
                    .Until(ExpectedConditions.ElementIsVisible(By.CssSelector("div[data-notify='container']")));
                return alert.FindElement(By.CssSelector("span[data-notify='message']")).Text;
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Polls once a second for a three-character code, first from the visible text and then
        /// from the joined span texts. The signature-in-process text throws
        /// InvalidOperationException, which the first catch rethrows so it leaves the loop. Every
        /// other error is swallowed, and polling goes on until the deadline.
        /// </summary>
        private static string CicocWaitFvaCode(IWebDriver driver, int seconds)
        {
            var limit = DateTime.Now.AddSeconds(seconds);
            while (DateTime.Now < limit)
            {
                try
                {
                    if ((driver.PageSource ?? string.Empty).Contains("Existe una solicitud de firma en proceso", StringComparison.OrdinalIgnoreCase))
                    {
                        throw new InvalidOperationException("FVA/GAUDI reporta una solicitud de firma en proceso para este suscriptor. Espere a que venza o cambie de modo limpiamente antes de reintentar.");
                    }

                    var fvaCodigos = driver.FindElement(By.ClassName("fvaCodigo"));
                    var codigo = fvaCodigos.Text?.Trim() ?? string.Empty;
                    if (codigo.Length != 3)
                    {
                        var html = fvaCodigos.GetAttribute("innerHTML");
                        var htmlDoc = new HtmlDocument();
                        htmlDoc.LoadHtml(html);
                        var spans = htmlDoc.DocumentNode.SelectNodes("//span");
                        if (spans != null)
                        {
                            codigo = string.Join("", spans.Select(span => span.InnerText)).Trim();
                        }
                    }

                    if (codigo.Length == 3)
                    {
                        return codigo;
                    }
                }
                catch (InvalidOperationException)
                {
                    throw;
                }
                catch
                {
                }

                Thread.Sleep(1000);
            }
            throw new Exception("No se pudo capturar el codigo FVA de CICOC.");
        }

        /// <summary>
        /// In integrated mode, the code is published to the GAUDI coordinator, and it counts only
        /// if that task finishes within the timeout and yields true. Otherwise the pin is written
        /// to a text file named after the code, such as "472.txt" in the configured folder, and
        /// true is returned without any confirmation.
        /// </summary>
        private static bool CicocWritePinCode(string code, string pin, string source, TimeSpan integratedTimeout)
        {
            if (Services.Gaudi.GaudiAuthorizationCoordinator.IsIntegratedModeEnabled)
            {
                var publication = Services.Gaudi.GaudiAuthorizationCoordinator.PublishAuthorizationCode(code, source);
                // Result is read only after Wait has returned true, so the task is already
                // complete when it is read.
                return publication.Wait(integratedTimeout) && publication.Result;
            }

            string rutaArchivos = ValidarRuta(ConfigurationClient.Instance.RutaCodigoAutorizacion);
            // The file name carries the code and the content carries the pin, written as UTF-8
            // with a byte order mark.
            File.WriteAllText(Path.Combine(rutaArchivos, code + ".txt"), pin, Encoding.UTF8);
            return true;
        }

        /// <summary>
        /// Deletes every .txt file in the configured code folder, not only the ones written by
        /// CicocWritePinCode. In integrated mode, where no such files are written, it does nothing.
        /// </summary>
        private static void CicocDeleteTxtFiles()
        {
            if (Services.Gaudi.GaudiAuthorizationCoordinator.IsIntegratedModeEnabled)
            {
                return;
            }

            string rutaArchivos = ValidarRuta(ConfigurationClient.Instance.RutaCodigoAutorizacion);
            string[] files = Directory.GetFiles(rutaArchivos, "*.txt");
            foreach (string file in files)
            {
                File.Delete(file);
            }
        }

        /// <summary>
        /// &amp;&amp; binds tighter than ||, so there are three alternatives: front, back and
        /// signature; signed document and identification document; or signed document with front
        /// and back.
        /// </summary>
        private static bool HasCicocDocuments(CICOCRequest request)
        {
            return request.IdDocumentFront != null && request.IdDocumentBack != null && request.Signature != null
                || request.SignedDocument != null && request.IdentificationDocument != null
                || request.SignedDocument != null && request.IdDocumentBack != null && request.IdDocumentFront != null;
        }

        /// <summary>
        /// True only for a non-empty page that contains neither the access-denied text nor the
        /// session-expired text. Matching is ordinal and case-sensitive, unlike the fragment checks
        /// in CicocHasExpiredSession.
        /// </summary>
        public static bool ValidarHtmlErrores(string pagina)
        {
            return !string.IsNullOrEmpty(pagina) &&
                  !pagina.Contains("Acceso Denegado") &&
                  !pagina.Contains("Su sesión ha caducado");
        }
    }
}
