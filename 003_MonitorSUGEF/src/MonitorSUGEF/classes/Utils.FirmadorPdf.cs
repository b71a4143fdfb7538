/*
 * Helpers that drive a Selenium browser session, manage a local signer process, and build or
 * convert documents. The browser helpers poll the page with short waits that swallow element
 * errors, pick select options while ignoring leading zeros, click with a script fallback, and sort
 * a report page into content, message or timeout. The process helpers find, kill and start the
 * signer executable in the configured folder, and reload the shared clientConfiguration field from
 * ConfigurationClient.Instance before reading its path. The remaining helpers read a serial from a
 * certificate subject, build an HTML page from two images, and turn HTML into PDF locally with a
 * remote fallback. ParseDocumentApi and API_CreatePDF read clientConfiguration.EndPointRoot
 * without assigning the field themselves.
 */
using Newtonsoft.Json;
using OpenQA.Selenium.Support.UI;
using OpenQA.Selenium;
using System;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Net.Http;
using System.Net;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.IO;
using Newtonsoft.Json.Linq;

namespace MonitorSUGEF.classes
{
    partial class Utils
    {
        /// <summary>
        /// Polls every 250 ms until any locator yields a displayed element or the deadline passes.
        /// Within each round the locators are checked in the order given. A failing lookup for one
        /// locator is swallowed so the next one is still tried. An empty bys array just sleeps
        /// until the deadline and returns false, and a seconds value of zero or less skips the loop
        /// and returns false at once.
        /// </summary>
        private static bool WaitAnyVisible(IWebDriver driver, int seconds, params By[] bys)
        {
            // The stopwatch only feeds the trace. The loop itself ends on the UtcNow deadline.
            Stopwatch sw = Stopwatch.StartNew();
            var end = DateTime.UtcNow.AddSeconds(seconds);
            while (DateTime.UtcNow < end)
            {
                foreach (var by in bys)
                {
                    try
                    {
                        var found = driver.FindElements(by);
                        // Displayed can throw when the element goes stale between lookup and
                        // check; that element then counts as not visible instead of ending the
                        // wait.
                        if (found.Any(e => { try { return e.Displayed; } catch { return false; } }))
                        {
                            TraceCicWait("any-visible", bys, seconds, sw.Elapsed, "OK");
                            return true;
                        }
                    }
                    catch { }
                }
                Thread.Sleep(250);
            }
            TraceCicWait("any-visible", bys, seconds, sw.Elapsed, "TIMEOUT");
            return false;
        }

        /// <summary>
        /// Until only returns once the condition yields true, so the success path reports OK. A
        /// timeout, or an exception thrown by the condition, lands in the catch and is reported as
        /// TIMEOUT with false.
        /// </summary>
        private static bool WaitUntilTrue(IWebDriver driver, Func<IWebDriver, bool> condition, int seconds)
        {
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                bool ok = new WebDriverWait(driver, TimeSpan.FromSeconds(seconds)).Until(condition);
                TraceCicWait("condition-bool", null, seconds, sw.Elapsed, ok ? "OK" : "FALSE");
                return ok;
            }
            catch
            {
                TraceCicWait("condition-bool", null, seconds, sw.Elapsed, "TIMEOUT");
                return false;
            }
        }

        /// <summary>
        /// Waits for the first displayed element under the locator whose text is not blank, and
        /// returns that text trimmed. Returning null from the lambda keeps the wait polling. A
        /// timeout or any other failure returns null, so callers cannot tell "never appeared" from
        /// "errored".
        /// </summary>
        private static string TryGetVisibleText(IWebDriver driver, By by, int seconds)
        {
            try
            {
                var val = new WebDriverWait(driver, TimeSpan.FromSeconds(seconds)).Until(d =>
                {
                    try
                    {
                        var el = d.FindElements(by).FirstOrDefault(x =>
                        {
                            try { return x.Displayed && !string.IsNullOrWhiteSpace(x.Text); }
                            catch { return false; }
                        });
                        return el?.Text;
                    }
                    catch { return null; }
                });

                return string.IsNullOrWhiteSpace(val) ? null : val.Trim();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Always returns exactly len characters: longer text is cut, and shorter text is padded
        /// with underscores. For example, "abc" with len 5 gives "abc__", and null with len 3 gives
        /// "___". Because the padding is underscores, a later Trim does not remove it.
        /// </summary>
        private static string SafeShort(string text, int len = 100)
        {
            text = text ?? string.Empty;
            if (text.Length >= len) return text.Substring(0, len);
            return (text + new string('_', len)).Substring(0, len);
        }

        /// <summary>
        /// Makes up to retries attempts. Each attempt waits up to timeoutSec for a visible,
        /// enabled select that already shows the value or offers a matching option, selects it,
        /// then waits again for the selection to read back. One attempt can therefore take about
        /// twice timeoutSec. A retries of zero or less returns false without touching the page.
        /// </summary>
        private static bool TrySelectByValueRobust(IWebDriver driver, By by, string value, int timeoutSec = 10, int retries = 3)
        {
            // With the default of 3 retries and 10 seconds, a select that never shows the value
            // can block for roughly a minute, because each attempt can hit both waits.
            for (int attempt = 1; attempt <= retries; attempt++)
            {
                try
                {
                    var wait = new WebDriverWait(driver, TimeSpan.FromSeconds(timeoutSec));

                    // Returning null keeps polling. If the select never shows the value or a
                    // matching option, the timeout throws into the outer catch and uses up this
                    // attempt.
                    var selectEl = wait.Until(d =>
                    {
                        try
                        {
                            var el = FindDisplayedEnabledSelect(d, by);
                            if (el == null) return null;

                            var sel = new SelectElement(el);
                            // A select that already shows the value is still selected and
                            // re-verified below, so the change events are dispatched even when
                            // nothing changed.
                            if (SelectOptionValueMatches(sel.SelectedOption?.GetAttribute("value"), value)) return el;

                            bool existeOpcion = sel.Options.Any(o => SelectOptionValueMatches(o.GetAttribute("value"), value));
                            return existeOpcion ? el : null;
                        }
                        catch { return null; }
                    });

                    try
                    {
                        var sel = new SelectElement(selectEl);
                        // Uses the option's own value string, so an expected "1" selects an option
                        // whose value is "001". If no option matches, it falls back to the raw
                        // expected value.
                        string matchedValue = sel.Options
                            .Select(o => o.GetAttribute("value"))
                            .FirstOrDefault(v => SelectOptionValueMatches(v, value)) ?? value;
                        sel.SelectByValue(matchedValue);
                    }
                    catch
                    {
                        // If SelectByValue fails, the value property is assigned directly by
                        // script with the raw expected value, bypassing the option lookup.
                        var js = (IJavaScriptExecutor)driver;
                        js.ExecuteScript("arguments[0].value = arguments[1];", selectEl, value);
                    }

                    try
                    {
                        var js = (IJavaScriptExecutor)driver;
                        // Assigning the property by script fires no events, so change and input
                        // are dispatched explicitly with bubbling, which lets page listeners
                        // react. Failures here are ignored and left to the read-back check.
                        js.ExecuteScript("arguments[0].scrollIntoView({block: 'center', inline: 'nearest'});", selectEl);
                        js.ExecuteScript("arguments[0].dispatchEvent(new Event('change', { bubbles: true }));", selectEl);
                        js.ExecuteScript("arguments[0].dispatchEvent(new Event('input', { bubbles: true }));", selectEl);
                    }
                    catch { }

                    // The select is looked up again rather than reusing selectEl, because the page
                    // may re-render it after the change. A timeout throws into the catch and moves
                    // on to the next attempt.
                    bool ok = wait.Until(d =>
                    {
                        try
                        {
                            var current = FindDisplayedEnabledSelect(d, by);
                            if (current == null) return false;

                            var sel = new SelectElement(current);
                            return SelectOptionValueMatches(sel.SelectedOption?.GetAttribute("value"), value);
                        }
                        catch { return false; }
                    });

                    if (ok) return true;
                }
                catch
                {
                }
            }

            return false;
        }

        /// <summary>
        /// Skips hidden or disabled duplicates that match the same locator, and returns null when
        /// none qualifies. An element that throws while being checked counts as not qualifying.
        /// </summary>
        private static IWebElement FindDisplayedEnabledSelect(IWebDriver driver, By by)
        {
            return driver.FindElements(by).FirstOrDefault(e =>
            {
                try { return e.Displayed && e.Enabled; }
                catch { return false; }
            });
        }

        /// <summary>
        /// Both sides are trimmed and compared without regard to case. If that fails, they are
        /// compared again with leading zeros removed, so " 007" matches "7" and "AB" matches "ab".
        /// </summary>
        private static bool SelectOptionValueMatches(string actual, string expected)
        {
            actual = NormalizeSelectValue(actual);
            expected = NormalizeSelectValue(expected);

            if (string.Equals(actual, expected, StringComparison.OrdinalIgnoreCase)) return true;

            // CIC SUGEF usa códigos SMR como 001 en algunas opciones aunque la captura guarde 1.
            string actualNoZeros = actual.TrimStart('0');
            string expectedNoZeros = expected.TrimStart('0');
            // A value made only of zeros would strip to nothing, so it is restored to "0". As a
            // result, "000" and "0" match.
            if (actualNoZeros.Length == 0) actualNoZeros = "0";
            if (expectedNoZeros.Length == 0) expectedNoZeros = "0";

            return string.Equals(actualNoZeros, expectedNoZeros, StringComparison.OrdinalIgnoreCase);
        }

        private static string NormalizeSelectValue(string value)
        {
            return (value ?? string.Empty).Trim();
        }

        /// <summary>
        /// Builds a diagnostic string of value:text pairs joined by "|". Each value is fitted to 20
        /// characters and each text to 40, and the whole string is then fitted to maxLength. An
        /// option with value "1" and text "Uno" renders as "1" followed by 19 underscores, then
        /// ":Uno" followed by 37 underscores, because SafeShort pads and Trim leaves underscores in
        /// place.
        /// </summary>
        private static string DescribeSelectOptions(IWebDriver driver, By by, int maxLength)
        {
            try
            {
                var el = FindDisplayedEnabledSelect(driver, by);
                if (el == null) return "select-no-visible";

                var sel = new SelectElement(el);
                var raw = string.Join("|", sel.Options.Select(o =>
                {
                    var val = SafeShort(o.GetAttribute("value"), 20).Trim();
                    var txt = SafeShort(o.Text, 40).Trim();
                    return val + ":" + txt;
                }));

                // This only fires when there are no options at all. Any option yields padded,
                // non-blank text.
                if (string.IsNullOrWhiteSpace(raw)) return "sin-opciones";
                return SafeShort(raw, maxLength);
            }
            catch (Exception ex)
            {
                return "opts-error:" + SafeShort(ex.Message, 80);
            }
        }

        /// <summary>
        /// Scrolls the element to the centre and pauses 150 ms, then tries a native click. If that
        /// click is intercepted or fails with a WebDriver error, it tries a script click. If the
        /// script click also fails, it tries one last native click, whose exception goes to the
        /// caller. Traces are written only when reqid is not blank.
        /// </summary>
        private static void ClickElementRobust(IWebDriver driver, IWebElement element, string reqid = null, string context = null)
        {
            try
            {
                var js = (IJavaScriptExecutor)driver;
                js.ExecuteScript("arguments[0].scrollIntoView({block: 'center', inline: 'nearest'});", element);
                Thread.Sleep(150);
            }
            catch { }

            try
            {
                element.Click();
                if (!string.IsNullOrWhiteSpace(reqid)) TraceCicRecovery(reqid, context ?? "click", "click normal OK", driver);
                return;
            }
            catch (ElementClickInterceptedException)
            {
                if (!string.IsNullOrWhiteSpace(reqid)) TraceCicRecovery(reqid, context ?? "click", "click interceptado; intentando JS click", driver);
            }
            catch (WebDriverException ex)
            {
                if (!string.IsNullOrWhiteSpace(reqid)) TraceCicRecovery(reqid, context ?? "click", "click WebDriver falló: " + SafeShort(ex.Message, 80) + "; intentando JS click", driver);
            }

            try
            {
                var js = (IJavaScriptExecutor)driver;
                js.ExecuteScript("arguments[0].click();", element);
                if (!string.IsNullOrWhiteSpace(reqid)) TraceCicRecovery(reqid, context ?? "click", "JS click OK", driver);
            }
            catch
            {
                if (!string.IsNullOrWhiteSpace(reqid)) TraceCicRecovery(reqid, context ?? "click", "JS click falló; intentando click final", driver);
                // This final attempt is not guarded, so a second failure surfaces to the caller.
                element.Click();
            }
        }

        /// <summary>
        /// Case-insensitive substring checks for phrases that mark a not-authorized reply. Blank or
        /// null input returns false. For example, "Cliente NO AUTORIZADO" returns true.
        /// </summary>
        private static bool EsNoAutorizadoCic(string mensaje)
        {
            if (string.IsNullOrWhiteSpace(mensaje)) return false;

            return mensaje.Contains("no ha autorizado", StringComparison.OrdinalIgnoreCase) ||
                   mensaje.Contains("no autorizado", StringComparison.OrdinalIgnoreCase) ||
                   mensaje.Contains("no tiene autorización", StringComparison.OrdinalIgnoreCase) ||
                   mensaje.Contains("no cuenta con autorización", StringComparison.OrdinalIgnoreCase) ||
                   mensaje.Contains("La persona no ha autorizado", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Polls every 250 ms and accepts the first of three outcomes, checked in order. First, a
        /// visible "contenido" element whose HTML and text carry no not-authorized phrase gives
        /// Target. Second, a visible message that is not a not-authorized phrase gives Message.
        /// Third, a quota text gives Message. A page showing only a not-authorized notice never
        /// resolves and ends as Timeout. When recoverySeconds is positive, a timeout triggers one
        /// more wait of that length. For example, 30 and 15 seconds allow up to about 45 seconds in
        /// total.
        /// </summary>
        private static CicPageResult WaitForCicPublicReportContent(IWebDriver driver, int seconds, int recoverySeconds = 0, string reqid = null, string context = null)
        {
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                var wait = new WebDriverWait(driver, TimeSpan.FromSeconds(seconds));
                wait.PollingInterval = TimeSpan.FromMilliseconds(250);
                // Lookups that vanish or go stale during a re-render keep the poll going instead
                // of failing it. Other errors are caught inside the lambda and also return null.
                wait.IgnoreExceptionTypes(typeof(NoSuchElementException), typeof(StaleElementReferenceException));

                var result = wait.Until(d =>
                {
                    try
                    {
                        var element = FindVisibleElementNow(d, By.ClassName("contenido"));
                        if (element != null)
                        {
                            var outerHtml = element.GetAttribute("outerHTML");
                            if (outerHtml == null) outerHtml = "";
                            var text = element.Text ?? "";

                            // Both the outer HTML and the visible text are checked, so a notice
                            // held in hidden markup still prevents a Target result.
                            if (!EsNoAutorizadoCic(outerHtml) && !EsNoAutorizadoCic(text))
                            {
                                return new CicPageResult { Kind = CicPageResultKind.Target, Element = element };
                            }
                        }

                        var message = GetVisibleCicMessageNow(d);
                        if (!string.IsNullOrWhiteSpace(message) && !EsNoAutorizadoCic(message))
                        {
                            return new CicPageResult { Kind = CicPageResultKind.Message, Message = message };
                        }

                        var quotaText = GetVisibleSugefQuotaTextNow(d);
                        if (!string.IsNullOrWhiteSpace(quotaText))
                        {
                            return new CicPageResult { Kind = CicPageResultKind.Message, Message = quotaText };
                        }
                    }
                    catch { }

                    return null;
                });
                sw.Stop();
                // Until returns only a non-null result, so result.Kind is safe to read here.
                TraceProcessingDebug($"[CIC WAIT] public-report-content | contenido | {result.Kind} | {sw.Elapsed.TotalSeconds:0.###}s");
                return result;
            }
            catch
            {
                sw.Stop();
                TraceProcessingDebug($"[CIC WAIT] public-report-content | Timeout | {sw.Elapsed.TotalSeconds:0.###}s");
                if (recoverySeconds > 0)
                {
                    TraceCicRecovery(reqid, context ?? "public-report-content", $"sin contenido público en {seconds}s; extendiendo espera {recoverySeconds}s", driver);
                    // The recursive call passes 0 for recoverySeconds, so the extension happens at
                    // most once.
                    return WaitForCicPublicReportContent(driver, recoverySeconds, 0, reqid, context);
                }
                return new CicPageResult { Kind = CicPageResultKind.Timeout };
            }
        }
        /// <summary>
        /// Mtodo que obtiene el nmero de serie de un certificado 
        /// </summary>
        /// <param name="cert">Certificado que se busca obtener el nmero de serie</param>
        /// <returns>Nmero de serie en formato string</returns>
        public static string GetSerialNumberFromCert(X509Certificate2 cert)
        {            
            // Patterns are tried in order and the first match wins; the captured value runs to the
            // next comma or plus sign and is trimmed. With no match, or on any error, the certificate's
            // issuer-assigned serial number is returned instead of the subject attribute. A null
            // cert throws from that fallback.
            try
            {
                // Tomamos la parte del subject que contiene el ID del firmante
                string subject = cert.Subject ?? string.Empty;

                // Formatos tpicos: 
                // "... OID.2.5.4.5=1-1234-1234, ..."
                // "... 2.5.4.5=1-1234-1234+OU=..." (parsers antiguos; sin prefijo OID.)
                string[] patterns = {
                    @"(?:^|,\s*)SERIALNUMBER\s*=\s*(?<serial>[^,+]+)",
                    @"(?:^|,\s*)OID\.2\.5\.4\.5\s*=\s*(?<serial>[^,+]+)",
                    @"(?:^|,\s*)2\.5\.4\.5\s*=\s*(?<serial>[^,+]+)",
                };

                // For example, the subject "CN=Test, SERIALNUMBER= ABC-123 +OU=X" yields
                // "ABC-123". Each pattern needs the start of the string or a comma before the
                // attribute, so an attribute that follows a "+" inside a multi-valued component is
                // not picked up.
                foreach (var pattern in patterns)
                {
                    var match = Regex.Match(subject, pattern, RegexOptions.IgnoreCase);
                    if (match.Success)
                    {
                        return match.Groups["serial"].Value.Trim();
                    }
                }

                return cert.SerialNumber;
            }
            catch
            {
                return cert.SerialNumber;
            }
        }

        /// <summary>
        /// Mtodo que parsea un documento mediante la API
        /// </summary>
        /// <param name="model">Objeto reporte a parsear</param>
        /// <returns>Objeto reporte parseado</returns>
        public static Reporte ParseDocumentApi(ReportModel model)
        {
            ResponseModel ASR = new ResponseModel();
            string stAPI;

            try
            {
                using (HttpClient client = new HttpClient())
                {
                    // This sets a process-wide setting, so it also affects every later connection
                    // made through ServicePointManager, not just this request.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;

                    // The endpoint comes from the shared clientConfiguration field, which this
                    // method does not reload.
                    stAPI = clientConfiguration.EndPointRoot + "/api/report/ProcessReport";

                    StringContent content = new StringContent(JsonConvert.SerializeObject(model), Encoding.UTF8, "application/json");
                    // The call blocks on .Result, so the calling thread waits for the full HTTP
                    // round trip.
                    HttpResponseMessage response = client.PostAsync(stAPI, content).Result;

                    // Only status 200 is accepted; other 2xx responses take the error branch.
                    if (response.StatusCode == HttpStatusCode.OK && response.IsSuccessStatusCode && response.Content != null)
                    {
                        ASR = JsonConvert.DeserializeObject<ResponseModel>(response.Content.ReadAsStringAsync().Result);
                        // Data is serialized and parsed again to turn the loosely typed payload
                        // into a Reporte. A null Data makes document null, and the next line then
                        // throws, which is reported through the catch below.
                        Reporte document = JsonConvert.DeserializeObject<Reporte>(JsonConvert.SerializeObject(ASR.Data));
                        document.GestionarBD_Externa();
                        return document;
                    }
                    else
                    {
                        throw new Exception("Error - Parse Report Ciclon");
                    }
                }
            }
            catch (Exception ex)
            {
                // The rethrow keeps only the message and drops the original exception type, inner
                // exception and stack trace.
                throw new Exception(ex.Message);
            }                  
        }

        /// <summary>
        /// Mtodo que finaliza los procesos de chromedriver en la estacin
        /// </summary>
        public static void ResetProcesosSelenium()
        {
            // The shared configuration is reloaded on every call, even though this method does not
            // read it.
            clientConfiguration = ConfigurationClient.Instance;
            try
            {
                // Matches the exact process name. Kill is not awaited, so a process may still be
                // exiting when this method returns.
                Process[] chromeDriverProcs = Process.GetProcesses().Where(p => p.ProcessName == "chromedriver").ToArray();
                foreach (Process process in chromeDriverProcs)
                {
                    if (!String.IsNullOrEmpty(process.ProcessName))
                    {
                        AddLog("Firmador finalizado", "Debug");
                        process.Kill();
                        AddLog("Iniciando firmador", "Debug");
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a Kill on a process that has already exited, stops the
                // loop and leaves the remaining matches running.
                _ = ex.InnerException;
            }            
        }

        /// <summary>
        /// Mtodo que reinicia el Firmador BCCR y valida si se encuentra levantado en la estacin
        /// </summary>
        public static bool ResetFirmador()
        {
            clientConfiguration = ConfigurationClient.Instance;
            try
            {
                AddLog("Se solicitó reset de Firmador", "Debug");

                // Kills every process with this name, whatever folder it runs from.
                Process[] proccesFirmador = Process.GetProcesses().Where(p => p.ProcessName == "Firmador BCCR").ToArray();
                foreach (var process in proccesFirmador)
                {
                    if (!String.IsNullOrEmpty(process.ProcessName))
                    {
                        AddLog("Firmador finalizado", "Debug");
                        process.Kill();
                        AddLog("Iniciando firmador", "Debug");
                    }
                }

                // Tries to start the configured executable and waits up to 10 seconds. Its result
                // is ignored, because the final check below decides the return value.
                EnsureFirmadorRunning(false, 10);
            }
            catch (Exception ex)
            {
                _ = ex.InnerException;
            }

            // This overload starts the executable again if it is still missing and retries up to
            // five times, so a reset can launch more than one start attempt.
            return IsFirmadorRunning();
        }

        public static void StopFirmadorBccr()
        {
            try
            {
                // Unlike the reset methods, each kill waits up to 3 seconds for the process to
                // exit. A failure on one process is ignored so the rest are still stopped.
                Process[] procesos = Process.GetProcesses().Where(p => p.ProcessName == "Firmador BCCR").ToArray();
                foreach (var proceso in procesos)
                {
                    try
                    {
                        AddLog("Finalizando Firmador BCCR para cambio de modo.", "Debug");
                        proceso.Kill();
                        proceso.WaitForExit(3000);
                    }
                    catch
                    {
                    }
                }
            }
            catch (Exception ex)
            {
                AddLog("No fue posible finalizar Firmador BCCR: " + ex.Message, "Debug");
            }
        }

        /// <summary>
        /// Garantiza que el Firmador BCCR quede levantado antes de pedir datos del certificado.
        /// Si ya existe, no lo vuelve a iniciar. Si no existe, lo inicia y espera hasta waitSeconds.
        /// </summary>
        public static bool EnsureFirmadorRunning(bool resetIfNotFound = false, int waitSeconds = 10)
        {
            clientConfiguration = ConfigurationClient.Instance;
            string firmadorExe = "Firmador BCCR.exe";
            string firmadorPath = clientConfiguration.RutaFirmador ?? string.Empty;
            string firmadorFullPath = Path.Combine(firmadorPath, firmadorExe);

            // A match at the configured path returns true at once, even when resetIfNotFound is
            // set. A same-named process elsewhere does not count.
            if (IsConfiguredFirmadorRunning())
            {
                return true;
            }

            // The reset kills every same-named process, including ones outside the configured
            // folder, before a fresh start.
            if (resetIfNotFound)
            {
                try
                {
                    Process[] procesosAnteriores = Process.GetProcesses().Where(p => p.ProcessName == "Firmador BCCR").ToArray();
                    foreach (var proceso in procesosAnteriores)
                    {
                        try { proceso.Kill(); } catch { }
                    }
                }
                catch (Exception ex)
                {
                    AddLog("No fue posible finalizar instancias previas del firmador: " + ex.Message, "Debug");
                }
            }

            // The path checks run after the optional kill, so a bad configuration can leave no
            // instance running at all.
            if (string.IsNullOrWhiteSpace(firmadorPath))
            {
                AddLog("No se pudo iniciar Firmador BCCR: RutaFirmador no está configurada.", "Debug");
                return false;
            }

            if (!File.Exists(firmadorFullPath))
            {
                AddLog("No se pudo iniciar Firmador BCCR: no existe " + firmadorFullPath, "Debug");
                return false;
            }

            try
            {
                AddLog("Iniciando Firmador BCCR desde " + firmadorFullPath, "Debug");
                // UseShellExecute launches the program through the shell. WorkingDirectory is set
                // to the folder so the program starts there.
                Process.Start(new ProcessStartInfo
                {
                    FileName = firmadorFullPath,
                    WorkingDirectory = firmadorPath,
                    UseShellExecute = true
                });
            }
            catch (Exception ex)
            {
                AddLog("Problemas iniciando la aplicación del firmador: " + ex.Message, "Debug");
                return false;
            }

            // The wait uses local time and lasts at least one second. For example, a waitSeconds
            // of 0 still polls for 1 second, in 500 ms steps.
            DateTime end = DateTime.Now.AddSeconds(Math.Max(1, waitSeconds));
            while (DateTime.Now < end)
            {
                if (IsConfiguredFirmadorRunning())
                {
                    return true;
                }

                Thread.Sleep(500);
            }

            AddLog("Firmador BCCR no quedó activo después de iniciar el proceso.", "Debug");
            return false;
        }

        /// <summary>
        /// Reads each process's MainModule path and compares it to the configured path, ignoring
        /// case. Processes whose module cannot be read, for example because of access rights, are
        /// skipped, so such an instance counts as not running.
        /// </summary>
        private static bool IsConfiguredFirmadorRunning()
        {
            clientConfiguration = ConfigurationClient.Instance;
            string firmadorExe = "Firmador BCCR.exe";
            string expectedPath = Path.Combine(clientConfiguration.RutaFirmador ?? string.Empty, firmadorExe);

            try
            {
                Process[] procesos = Process.GetProcesses().Where(p => p.ProcessName == "Firmador BCCR").ToArray();
                foreach (var proceso in procesos)
                {
                    try
                    {
                        string runningPath = proceso.MainModule.FileName;
                        if (string.Equals(expectedPath, runningPath, StringComparison.OrdinalIgnoreCase))
                        {
                            return true;
                        }
                    }
                    catch
                    {
                    }
                }
            }
            catch
            {
            }

            return false;
        }

        /// <summary>
        /// Mtodo que valida si el Firmador BCCR se encuentra levantado en la estacin
        /// </summary>
        public static bool IsFirmadorRunning()
        {
            return IsFirmadorRunning(true);
        }

        /// <summary>
        /// Runs up to five scans; the counter is raised at the start of each pass and the loop
        /// stops once it passes 4. After each miss with startIfMissing set, it starts the
        /// executable and sleeps 1 second, so five misses can mean five start attempts. With
        /// startIfMissing false, it scans once.
        /// </summary>
        private static bool IsFirmadorRunning(bool startIfMissing)
        {
            clientConfiguration = ConfigurationClient.Instance;
            int reintentos = 0;
            bool firmadorEncontrado = false;

            string firmadorEXE = "Firmador BCCR.exe";

            do
            {
                try
                {
                    reintentos++;                    

                    Process[] proccesFirmador = Process.GetProcesses().Where(p => p.ProcessName == "Firmador BCCR").ToArray();
                    foreach (var process in proccesFirmador)
                    {
                        if (!String.IsNullOrEmpty(process.ProcessName))
                        {
                            // The comparison ignores case by upper-casing both sides. If
                            // MainModule throws for any process, the catch ends the whole scan,
                            // and later processes in the list are not checked on this pass.
                            if (Path.Combine(clientConfiguration.RutaFirmador ?? string.Empty, firmadorEXE).ToUpper() == process.MainModule.FileName.ToUpper())
                            {
                                firmadorEncontrado = true;
                                break;
                            }
                        }
                    }
                   
                    
                }
                catch (Exception ex)
                {
                    _ = ex.InnerException;
                }

                if (!firmadorEncontrado)
                {
                    try
                    {
                        // Si el firmador no esté levantado, lo lvantamos.
                        if (!startIfMissing)
                        {
                            break;
                        }

                        string firmadorPath = Path.Combine(clientConfiguration.RutaFirmador ?? string.Empty, firmadorEXE);
                        string firmadorWorkingDir = clientConfiguration.RutaFirmador ?? string.Empty;
                        Process.Start(new ProcessStartInfo
                        {
                            FileName = firmadorPath,
                            WorkingDirectory = firmadorWorkingDir,
                            UseShellExecute = true
                        });
                        Thread.Sleep(1000);
                    }
                    catch (Exception ex)
                    {
                        // A failed start is logged and the loop retries until the pass limit is
                        // reached.
                        AddLog("Problemas con la aplicación del firmador: " + ex.Message, "");
                        firmadorEncontrado = false;
                    }
                }
            }
            while (reintentos <= 4 && !firmadorEncontrado);
            AddLog(firmadorEncontrado?"Firmador encontrado":"Firmador no encontrado", "Debug");


            return firmadorEncontrado;
        }

        /// <summary>
        /// Turns the first up to 8 bytes into an uppercase hex string without dashes, then checks
        /// it against the known prefixes in order. Input shorter than a signature cannot match it
        /// and returns Unknown. Null input throws.
        /// </summary>
        private static string IdentifyFileType(byte[] fileData)
        {
            // Lee los primeros bytes del archivo para identificar el tipo
            byte[] magicNumber = new byte[Math.Min(8, fileData.Length)];
            Array.Copy(fileData, magicNumber, magicNumber.Length);

            // Convierte los bytes a hexadecimal para comparar
            string hexSignature = BitConverter.ToString(magicNumber).Replace("-", "");

            // Compara con firmas conocidas
            if (hexSignature.StartsWith("FFD8FF"))
                return "JPEG";
            else if (hexSignature.StartsWith("89504E47"))
                return "PNG";
            else if (hexSignature.StartsWith("47494638"))
                return "GIF";
            else if (hexSignature.StartsWith("25504446"))
                return "PDF";

            return "Unknown";
        }

        /// <summary>
        /// Mtodo que crea el documento de identificacin para posteriormente obtener el pdf
        /// </summary>
        /// <param name="idFrente">Documento de identificacin frente</param>
        /// <param name="idReverso">Documento de identificacin reverso</param>
        /// <returns>Html del documento de identificacin</returns>
        public static string CreateDocumentoIdentificacion(byte[] idFrente, byte[] idReverso)
        {
            // Null idFrente returns an empty string. When idFrente is given, idReverso must also
            // be non-null, because Convert.ToBase64String throws on null.
            if (idFrente != null)
            {
                StringBuilder str = new StringBuilder();

                str.Append("<html><body>");
                //front
                str.Append(DateTime.Now.ToString("dd/MM/yyyy"));
                str.Append("<div class=\"card-body\" " +
                    "style=\"margin-top:100px;margin-bottom:100px;margin-right:150px;margin-left:80px;\">");

                // Both images are declared as JPEG data URIs whatever their real format is, and
                // each is sized to 400 px high.
                str.Append("<p style=\"text-align:center;\"><image src=\"data:image/jpeg;base64," +
                    Convert.ToBase64String(idFrente) + "\" style=\"height:400px;\"></p>");
                str.Append("<p style=\"text-align:center;\"><image src=\"data:image/jpeg;base64," +
                Convert.ToBase64String(idReverso) + "\" style=\"height:400px;\"></p>");

                str.Append("</div>");
                str.Append("</body></html>");
                return str.ToString();
            }
            else
                return "";
        }

        /// <summary>
        /// Mtodo que transforma el html del reporte en un pdf
        /// </summary>
        /// <param name="html">Html en formato String</param>
        /// <returns>HTML que contiene el reporte</returns>
        public static byte[] CreatePDF(string html)
        {
            // Blank input is rejected before either converter runs, so this exception never
            // reaches the API fallback.
            if (string.IsNullOrWhiteSpace(html))
                throw new Exception("CreatePDF recibió html vacío");

            try
            {
                SelectPdf.HtmlToPdf converter = new SelectPdf.HtmlToPdf();

                // Uses the strongest compression and switches off assembling, copying, form
                // filling, annotation editing and content editing, while still allowing printing.
                converter.Options.PdfCompressionLevel = SelectPdf.PdfCompressionLevel.Best;

                converter.Options.SecurityOptions.CanAssembleDocument = false;
                converter.Options.SecurityOptions.CanCopyContent = false;
                converter.Options.SecurityOptions.CanFillFormFields = false;
                converter.Options.SecurityOptions.CanEditAnnotations = false;
                converter.Options.SecurityOptions.CanEditContent = false;
                converter.Options.SecurityOptions.CanPrint = true;

                SelectPdf.PdfDocument document = converter.ConvertHtmlString(html);

                // A null or empty result is thrown inside the try on purpose, so it falls through
                // to the API fallback like any converter error.
                if (document == null)
                    throw new Exception("SelectPdf devolvió PdfDocument null");

                Console.WriteLine(converter.ConversionResult.ConsoleLog);

                byte[] array = document.Save();
                document.Close();

                if (array == null || array.Length == 0)
                    throw new Exception("SelectPdf devolvió PDF vacío");

                return array;
            }
            catch (Exception ex)
            {
                // The whole HTML is logged on failure, so large documents produce large log
                // entries.
                AddLog("Error CreatePDF Local Method. - " + ex.ToString(), "Debug");
                AddLog("HTML para convertir: " + html, "DEBUG");

                try
                {
                    // Blocks on the async API call. If the API fails too, the thrown exception
                    // wraps only the API error, and the local error is left in the log.
                    byte[] pdfBytes = (API_CreatePDF(html)).GetAwaiter().GetResult();

                    if (pdfBytes == null || pdfBytes.Length == 0)
                        throw new Exception("API_CreatePDF devolvió null o vacío");

                    return pdfBytes;
                }
                catch (Exception ex2)
                {
                    AddLog("Error CreatePDF API Method. - " + ex2.ToString(), "Debug");
                    throw new Exception("Error CreatePDF API Method - Utils.", ex2);
                }
            }
        }

        /// <summary>
        /// Mtodo que transforma el html del reporte en un pdf
        /// </summary>
        /// <param name="phtml">Html en formato String</param>
        /// <returns>Bytes del pdf generado</returns>
        public static async Task<byte[]> API_CreatePDF(string phtml)
        {
            // The full HTML is written to the log before the request is sent.
            AddLog("Convirtiendo a PDF en API : " + phtml, "DEBUG");
            string ST_Root = ConfigurationClient.Instance.EndPointRoot;
            
            using (HttpClient client = new HttpClient())
            {
                using (HttpRequestMessage request = new HttpRequestMessage(new HttpMethod("POST"), ST_Root + "/api/report/ConvertHTML2PDF"))
                {
                    // The HTML is wrapped in a ValueBody and serialized as JSON. The posted URL is
                    // built from the shared clientConfiguration field rather than from ST_Root.
                    StringContent content = new StringContent(JsonConvert.SerializeObject(new ValueBody<string>(phtml)), Encoding.UTF8, "application/json");
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;

                    // .Result blocks inside this async method, so the caller's thread waits even
                    // when the method is awaited.
                    HttpResponseMessage response = client.PostAsync(clientConfiguration.EndPointRoot + "/api/report/ConvertHTML2PDF", content).Result;

                    if (response.StatusCode == HttpStatusCode.OK && response.IsSuccessStatusCode)
                    {
                        if (response.Content != null)
                        {
                            // The response body is parsed as a JSON byte array. Newtonsoft reads a
                            // base64 string into a byte[].
                            return JsonConvert.DeserializeObject<byte[]>(response.Content.ReadAsStringAsync().Result);
                        }
                        else
                            AddLog("Error CreatePDF API Method. Respuesta llegó nula", "Debug");
                    }

                    // A non-200 status and a missing body both reach this point, and both end in
                    // the same exception.
                    AddLog("Error CreatePDF API Method.", "Debug");
                    throw new Exception("Error CreatePDF API Method - Utils.");
                }
            }
        }
    }
}
