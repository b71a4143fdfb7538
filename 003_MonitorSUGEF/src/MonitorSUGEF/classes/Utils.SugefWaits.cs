/*
 * Waits on a Selenium-driven CIC session and paces calls to SUGEF. Page waits poll the browser
 * every 250 ms for a visible target element, an actionable site message or quota text, and the
 * "WithRecovery" variants run one more wait with a second time budget. Session checks read the
 * page source and URL to tell the logged-in pages apart from the login provider, and can open the
 * home page to confirm. Throttling keeps static state guarded by _sugefRequestSemaphore and
 * _sugefThrottleSyncRoot: call times from the last hour, the next allowed call time, and a
 * blocked-until time that quota messages and transient errors push forward. Small helpers add
 * stage durations to a list for one summary trace.
 */
using OpenQA.Selenium;
using OpenQA.Selenium.Support.UI;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
namespace MonitorSUGEF.classes
{
    internal partial class Utils
    {
        /// <summary>
        /// Records how long stageWatch ran since its last restart as "name=seconds", for example
        /// "login=1.235s" for 1.23456 s (0.### rounds to three decimals and drops trailing zeros,
        /// so 2.5 s gives "2.5s"). A null list or watch makes the call do nothing, so callers can
        /// pass null to turn timing off.
        /// </summary>
        private static void AddPerfStage(List<string> stages, Stopwatch stageWatch, string stageName)
        {
            if (stages == null || stageWatch == null)
            {
                return;
            }

            // Stopping first fixes Elapsed before it is read. Restart then zeroes the watch, so
            // each entry is the length of one stage and not a running total.
            stageWatch.Stop();
            stages.Add($"{stageName}={stageWatch.Elapsed.TotalSeconds:0.###}s");
            stageWatch.Restart();
        }

        /// <summary>
        /// Writes one trace line with the total time and every recorded stage joined by " | ". It
        /// is skipped when no stage was recorded. Any exception is swallowed so that tracing cannot
        /// break request processing.
        /// </summary>
        private static void TraceCicPerfSummary(string reqid, int timerId, Stopwatch totalWatch, List<string> stages)
        {
            try
            {
                if (totalWatch == null || stages == null || stages.Count == 0)
                {
                    return;
                }

                TraceMonitorInfo($"Perf CIC H{timerId} {reqid}: total={totalWatch.Elapsed.TotalSeconds:0.###}s | {string.Join(" | ", stages)}");
            }
            catch
            {
            }
        }

        /// <summary>
        /// Polls for up to the given seconds and returns the first of three outcomes, checked in
        /// this order on each poll: a visible element for one of targetSelectors (tried in the
        /// order given), an actionable CIC message, or quota text. A page that shows both the
        /// target content and a banner therefore counts as Target. A timeout, or any other
        /// exception from Until, gives Kind Timeout. With no selectors passed, only a message can
        /// end the wait.
        /// </summary>
        private static CicPageResult WaitForCicPageResult(IWebDriver driver, int seconds, params By[] targetSelectors)
        {
            Stopwatch stopwatch = Stopwatch.StartNew();

            try
            {
                // The 250 ms polling interval matches the sleep used by the hand-written wait
                // loops further down.
                WebDriverWait wait = new WebDriverWait(driver, TimeSpan.FromSeconds(seconds))
                {
                    PollingInterval = TimeSpan.FromMilliseconds(250)
                };

                CicPageResult result = wait.Until(d =>
                {
                    // Anything thrown during one poll, such as a stale element while the page
                    // navigates, is swallowed and becomes null. Until then keeps polling instead
                    // of aborting the whole wait.
                    try
                    {
                        foreach (By by in targetSelectors)
                        {
                            IWebElement element = FindVisibleElementNow(d, by);
                            if (element != null)
                            {
                                return new CicPageResult
                                {
                                    Kind = CicPageResultKind.Target,
                                    Element = element
                                };
                            }
                        }

                        string message = GetVisibleCicMessageNow(d);
                        if (!string.IsNullOrWhiteSpace(message))
                        {
                            return new CicPageResult
                            {
                                Kind = CicPageResultKind.Message,
                                Message = message
                            };
                        }

                        string quotaMessage = GetVisibleSugefQuotaTextNow(d);
                        if (!string.IsNullOrWhiteSpace(quotaMessage))
                        {
                            return new CicPageResult
                            {
                                Kind = CicPageResultKind.Message,
                                Message = quotaMessage
                            };
                        }
                    }
                    catch
                    {
                    }

                    // Null tells Until that the condition is not met yet and it should poll again.
                    return null;
                });

                TraceCicWait("page-result", targetSelectors, seconds, stopwatch.Elapsed, result?.Kind.ToString() ?? "OK");
                return result;
            }
            catch
            {
                // Reached on WebDriverTimeoutException, and also on any other failure inside
                // Until.
                TraceCicWait("page-result", targetSelectors, seconds, stopwatch.Elapsed, "TIMEOUT");
                return new CicPageResult { Kind = CicPageResultKind.Timeout };
            }
        }

        /// <summary>
        /// Because no target selectors are passed, only a CIC message or quota text can end the
        /// wait. Both come back as Kind Message, so the result is that text, or null when the wait
        /// timed out.
        /// </summary>
        private static string TryGetCicVisibleMessage(IWebDriver driver, int seconds)
        {
            CicPageResult result = WaitForCicPageResult(driver, seconds);
            return result.Kind == CicPageResultKind.Message ? result.Message : null;
        }

        /// <summary>
        /// Does one scan with no waiting. It goes through CicMessageSelectors in order and returns
        /// the first displayed element whose normalized text is actionable. Visible text that is
        /// not actionable is traced and skipped. There is a try per element and per selector, so
        /// one stale element or failing selector does not end the scan.
        /// </summary>
        private static string GetVisibleCicMessageNow(IWebDriver driver)
        {
            foreach (By by in CicMessageSelectors)
            {
                try
                {
                    foreach (IWebElement element in driver.FindElements(by))
                    {
                        try
                        {
                            if (!element.Displayed)
                            {
                                continue;
                            }

                            string text = NormalizeCicVisibleText(element.Text);
                            if (string.IsNullOrWhiteSpace(text))
                            {
                                continue;
                            }

                            if (IsActionableCicMessage(text))
                            {
                                return text;
                            }

                            TraceIgnoredCicMessage(text);
                        }
                        catch
                        {
                        }
                    }
                }
                catch
                {
                }
            }

            return null;
        }

        /// <summary>
        /// Does one check with no waiting. It returns the first match that is displayed, or null. A
        /// match whose Displayed call throws counts as hidden, and a FindElements failure returns
        /// null.
        /// </summary>
        private static IWebElement FindVisibleElementNow(IWebDriver driver, By by)
        {
            try
            {
                return driver.FindElements(by).FirstOrDefault(e =>
                {
                    try { return e.Displayed; }
                    catch { return false; }
                });
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Works like GetVisibleCicMessageNow but has no actionable filter. It returns the first
        /// non-blank visible text, trying the selectors in order, or null when none has text.
        /// </summary>
        private static string GetVisibleTextNow(IWebDriver driver, params By[] bys)
        {
            foreach (By by in bys)
            {
                try
                {
                    foreach (IWebElement element in driver.FindElements(by))
                    {
                        try
                        {
                            if (!element.Displayed)
                            {
                                continue;
                            }

                            string text = NormalizeCicVisibleText(element.Text);
                            if (!string.IsNullOrWhiteSpace(text))
                            {
                                return text;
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
            }

            return null;
        }

        /// <summary>
        /// Collapses every run of spaces, CR, LF and tab into a single space. For example "
        /// Error:\r\n  cuota\t excedida " becomes "Error: cuota excedida". Null or whitespace-only
        /// input gives null. Other whitespace characters, such as non-breaking spaces, are not
        /// split.
        /// </summary>
        private static string NormalizeCicVisibleText(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return null;
            }

            return string.Join(" ", text.Split(new[] { ' ', '\r', '\n', '\t' }, StringSplitOptions.RemoveEmptyEntries)).Trim();
        }

        /// <summary>
        /// First rejects navigation or menu text, then matches the lowercased text against a fixed
        /// list of Spanish phrases, each listed with and without accents. The bare "error" makes
        /// any text containing that word actionable. Confirmation phrases such as "autorización
        /// registrada" are included too, so success banners also end a page wait as a Message.
        /// </summary>
        private static bool IsActionableCicMessage(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return false;
            }

            if (IsCicPageChromeText(text))
            {
                return false;
            }

            string lowered = text.ToLowerInvariant();
            return lowered.Contains("error") ||
                   lowered.Contains("no ha autorizado") ||
                   lowered.Contains("no autorizado") ||
                   lowered.Contains("no tiene autorización") ||
                   lowered.Contains("no cuenta con autorización") ||
                   lowered.Contains("no existe en el padr") ||
                   lowered.Contains("ocurrió un error inesperado") ||
                   lowered.Contains("ocurrio un error inesperado") ||
                   lowered.Contains("excedió la cuota") ||
                   lowered.Contains("excedio la cuota") ||
                   lowered.Contains("máximo permitido") ||
                   lowered.Contains("maximo permitido") ||
                   lowered.Contains("inténtelo de nuevo") ||
                   lowered.Contains("intentelo de nuevo") ||
                   lowered.Contains("ya tiene una autorización activa") ||
                   lowered.Contains("ya tiene una autorizacion activa") ||
                   lowered.Contains("autorización registrada") ||
                   lowered.Contains("autorizacion registrada") ||
                   lowered.Contains("la autorización se registró") ||
                   lowered.Contains("la autorizacion se registro");
        }

        /// <summary>
        /// Returns true only when all four fragments occur together, which marks the text as the
        /// page's menu or chrome. Such text is rejected even if it contains "error". The cut-off
        /// fragments such as "informaci" match both accented and unaccented endings.
        /// </summary>
        private static bool IsCicPageChromeText(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return false;
            }

            string lowered = text.ToLowerInvariant();
            return lowered.Contains("principal") &&
                   lowered.Contains("informaci") &&
                   lowered.Contains("generar reporte") &&
                   lowered.Contains("men");
        }

        /// <summary>
        /// Traces only when the client configuration has Debug on. The text is passed through
        /// SafeShort with a limit of 160, and trace errors are swallowed.
        /// </summary>
        private static void TraceIgnoredCicMessage(string text)
        {
            if (!ConfigurationClient.Instance.Debug)
            {
                return;
            }

            try
            {
                TraceProcessingDebug("[CIC MESSAGE] ignorado texto no accionable: " + SafeShort(text, 160));
            }
            catch
            {
            }
        }

        /// <summary>
        /// Runs only when Debug is on. It builds " | sel1 | sel2" from each selector's ToString and
        /// drops null or blank entries; a null selector list adds nothing. The elapsed time is
        /// written to three decimals next to the maximum, for example "0.5s de max 10s".
        /// </summary>
        private static void TraceCicWait(string kind, IEnumerable<By> selectors, int timeoutSeconds, TimeSpan elapsed, string status)
        {
            if (!ConfigurationClient.Instance.Debug)
            {
                return;
            }

            try
            {
                string selectorText = selectors == null
                    ? string.Empty
                    : " | " + string.Join(" | ", selectors.Select(x => x?.ToString()).Where(x => !string.IsNullOrWhiteSpace(x)));

                TraceProcessingDebug($"[CIC WAIT] {kind}{selectorText} | {status} | {elapsed.TotalSeconds:0.###}s de max {timeoutSeconds}s");
            }
            catch
            {
            }
        }

        /// <summary>
        /// The login check runs first, so a login page that happens to contain one of the loose
        /// session markers (for example "contenido") is not taken as a live session. Any exception,
        /// such as a closed browser, gives false.
        /// </summary>
        private static bool IsCicSessionPageLoaded(IWebDriver driver)
        {
            try
            {
                string pageSource = driver.PageSource ?? string.Empty;
                string url = driver.Url ?? string.Empty;

                if (IsCicLoginPageLoaded(driver, pageSource, url))
                {
                    return false;
                }

                bool loaded = pageSource.Contains("Centro de Informaci") ||
                       pageSource.Contains("MenuAutorizacion") ||
                       pageSource.Contains("GenerarReporte") ||
                       pageSource.Contains("Cerrar Sesión") ||
                       pageSource.Contains("InformacionCrediticia") ||
                       pageSource.Contains("Autorizacion/IncluirAutorizacion") ||
                       pageSource.Contains("contenido");

                return loaded;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Returns at once when the current page already looks like a session page. Otherwise it
        /// opens the CIC home page and polls every 250 ms for up to 8 seconds. A session page gives
        /// true, and a login page gives false right away. Any exception is logged and gives false,
        /// so callers treat it as a closed session. Thread.Sleep blocks the calling thread for the
        /// whole poll.
        /// </summary>
        private static bool EnsureCicSessionFromHome(IWebDriver driver, string reqid, int timerId)
        {
            if (IsCicSessionPageLoaded(driver))
            {
                return true;
            }

            try
            {
                string currentUrl = driver.Url ?? string.Empty;
                TraceMonitorInfo($"Hilo {timerId}: validando sesión CIC desde home para {reqid}. Url actual: {SafeShort(currentUrl, 120)}");

                driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CIC_Externo/");

                // The 8-second budget is fixed here and is not read from settings.
                DateTime deadline = DateTime.UtcNow.AddSeconds(8);
                while (DateTime.UtcNow < deadline)
                {
                    if (IsCicSessionPageLoaded(driver))
                    {
                        TraceMonitorInfo($"Hilo {timerId}: sesión CIC activa confirmada desde home para {reqid}.");
                        return true;
                    }

                    if (IsCicLoginPageLoaded(driver))
                    {
                        TraceMonitorInfo($"Hilo {timerId}: home CIC redirigió al proveedor de login para {reqid}.");
                        return false;
                    }

                    Thread.Sleep(250);
                }

                // One last check after the deadline catches a page that finished loading during
                // the final sleep.
                bool loaded = IsCicSessionPageLoaded(driver);
                if (!loaded)
                {
                    TraceMonitorInfo($"Hilo {timerId}: no se pudo confirmar sesión CIC desde home para {reqid}; se tratará como sesión cerrada.");
                }

                return loaded;
            }
            catch (Exception ex)
            {
                TraceMonitorInfo($"Hilo {timerId}: error validando sesión CIC desde home para {reqid}: {SafeShort(ex.Message, 120)}");
                return false;
            }
        }

        /// <summary>
        /// Reads the page source and URL, then defers to the overload below. A failure while
        /// reading counts as "not the login page". IsCicSessionPageLoaded calls the overload
        /// directly with strings it has already read, so the page source is fetched only once.
        /// </summary>
        private static bool IsCicLoginPageLoaded(IWebDriver driver)
        {
            try
            {
                return IsCicLoginPageLoaded(driver, driver.PageSource ?? string.Empty, driver.Url ?? string.Empty);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// The URL host is checked first, ignoring case, and then the page source is searched for
        /// login-form markers. Both strings must be non-null; both callers replace null with an
        /// empty string.
        /// </summary>
        private static bool IsCicLoginPageLoaded(IWebDriver driver, string pageSource, string currentUrl)
        {
            if (currentUrl.Contains("oauth2.bccr.fi.cr", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            return pageSource.Contains("Servidor de Autorización", StringComparison.OrdinalIgnoreCase) ||
                   pageSource.Contains("Inicio de Sesión", StringComparison.OrdinalIgnoreCase) ||
                   pageSource.Contains("BotonDeAutenticar", StringComparison.OrdinalIgnoreCase) ||
                   pageSource.Contains("SoliciteLaAutenticacion", StringComparison.OrdinalIgnoreCase) ||
                   pageSource.Contains("Entrada de texto para digitar su número de identificación", StringComparison.OrdinalIgnoreCase) ||
                   pageSource.Contains("fvaCodigo", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Grants one call slot. Each pass holds the semaphore and the lock, drops call times older
        /// than an hour, then checks in order: an active block, the hourly cap, and the minimum
        /// interval. If all three pass, it records the call, sets the next allowed time and exits.
        /// Otherwise it releases both, waits outside them and checks again, since another worker
        /// may take the slot meanwhile. Example: a limit of 100, 100 recorded calls, oldest at
        /// 10:05 and now 10:50 gives a wait of 15 minutes.
        /// </summary>
        private static async Task WaitForSugefRequestSlotAsync(string reqid, string pSerialNumber, string action, int timerId)
        {
            if (!_sugefThrottleEnabled)
            {
                TraceMonitorDebug($"Throttle SUGEF deshabilitado: {action} {reqid}");
                return;
            }

            // The thread shows "Esperando SUGEF" from the first check and switches to "Procesando"
            // only when a slot is granted.
            MonitorSUGEF.classes.Services.ThreadActivityDiagnostics.SetState(timerId, "Esperando SUGEF", reqid, action);

            while (true)
            {
                TimeSpan wait = TimeSpan.Zero;
                string reason = string.Empty;

                // Awaiting the semaphore makes the check-and-reserve atomic across concurrent
                // workers. The lock also guards the fields against SetSugefQuotaCooldown and
                // ApplySugefTransientCooldownIfRetry, which take only the lock.
                await _sugefRequestSemaphore.WaitAsync();
                try
                {
                    // Checked again after acquiring, because the flag can change while this worker
                    // waits its turn.
                    if (!_sugefThrottleEnabled)
                    {
                        TraceMonitorDebug($"Throttle SUGEF deshabilitado: {action} {reqid}");
                        break;
                    }

                    // Both settings are read on every pass; a missing or non-numeric value falls
                    // back to its default. An hourly limit of zero or less turns off the hourly
                    // cap in the check below.
                    int hourlyLimit = GetIntAppSetting("SugefApiHourlyLimit", DefaultSugefApiHourlyLimit);
                    int minInterval = GetIntAppSetting("SugefApiMinIntervalMs", DefaultSugefApiMinIntervalMs);
                    DateTime now = DateTime.UtcNow;

                    lock (_sugefThrottleSyncRoot)
                    {
                        TrimSugefRequestTimesUnsafe(now);

                        if (_sugefApiBlockedUntil > now)
                        {
                            wait = _sugefApiBlockedUntil - now;
                            reason = "bloqueo reportado por SUGEF";
                        }
                        else if (hourlyLimit > 0 && _sugefApiRequestTimes.Count >= hourlyLimit)
                        {
                            DateTime oldest = _sugefApiRequestTimes.Peek();
                            wait = oldest.AddHours(1) - now;
                            reason = $"ventana horaria {_sugefApiRequestTimes.Count}/{hourlyLimit}";
                        }
                        else if (_nextSugefRequestAt > now)
                        {
                            wait = _nextSugefRequestAt - now;
                            reason = "intervalo mínimo entre llamadas";
                        }
                        else
                        {
                            // The larger of the configured and remote intervals is used, floored
                            // at zero. For example, 500 ms configured and 1200 ms remote gives
                            // 1200 ms; two negative values give 0.
                            int remoteMinInterval = Math.Max(0, Math.Max(minInterval, _sugefRemoteMinIntervalMs));
                            // The call is recorded before the caller sends its request, so workers
                            // that come after count it right away.
                            _sugefApiRequestTimes.Enqueue(now);
                            _nextSugefRequestAt = now.AddMilliseconds(remoteMinInterval);
                            MonitorSUGEF.classes.Services.ThreadActivityDiagnostics.SetState(timerId, "Procesando", reqid, action);
                            break;
                        }
                    }
                }
                finally
                {
                    // Released before any delay, so other workers are not held up while this one
                    // sleeps.
                    _sugefRequestSemaphore.Release();
                }

                if (!_sugefThrottleEnabled)
                {
                    TraceMonitorDebug($"Throttle SUGEF deshabilitado: {action} {reqid}");
                    return;
                }

                // A non-positive wait sends the loop straight back to check again instead of
                // calling a delay.
                if (wait <= TimeSpan.Zero)
                {
                    continue;
                }

                // A short interval wait is a plain delay logged in milliseconds. Block and hourly
                // waits go through DelayForSugefBlockAsync, which reports progress as it waits.
                // The comparison is against the literal set in the interval branch above, so the
                // two strings must stay identical.
                if (reason == "intervalo mínimo entre llamadas")
                {
                    AddLog($"Throttle SUGEF {action} {reqid}: espera {Math.Ceiling(wait.TotalMilliseconds)} ms", pSerialNumber, true);
                    await Task.Delay(wait);
                }
                else
                {
                    AddLog($"Throttle SUGEF {action} {reqid}: {reason}, espera {FormatSugefWait(wait)}", pSerialNumber, true);
                    await DelayForSugefBlockAsync(wait, reqid, pSerialNumber, action, reason);
                }
            }
        }

        /// <summary>
        /// Takes the retry seconds from the message and uses 300 seconds when no positive number is
        /// found. The block is only ever extended: the later of the current and the new deadline is
        /// kept. When throttling is off, the block is only traced and not applied.
        /// </summary>
        private static void SetSugefQuotaCooldown(string message, string reqid, string pSerialNumber)
        {
            int retrySeconds = TryExtractRetrySeconds(message);
            if (retrySeconds <= 0)
            {
                retrySeconds = 300;
            }

            if (!_sugefThrottleEnabled)
            {
                TraceMonitorInfo($"SUGEF indicó bloqueo temporal para {reqid}, pero el control de espera está deshabilitado en la interfaz.");
                return;
            }

            DateTime until = DateTime.UtcNow.AddSeconds(retrySeconds);
            lock (_sugefThrottleSyncRoot)
            {
                if (until > _sugefApiBlockedUntil)
                {
                    _sugefApiBlockedUntil = until;
                }
            }

            AddLog($"Throttle SUGEF cuota API {reqid}: bloqueado {FormatSugefWait(TimeSpan.FromSeconds(retrySeconds))} por mensaje del sitio", pSerialNumber, true);
            TraceMonitorInfo($"SUGEF indicó bloqueo temporal para {reqid}. Se pausarán las llamadas al API por {FormatSugefWait(TimeSpan.FromSeconds(retrySeconds))}.");
        }

        /// <summary>
        /// Returns false for a non-quota message so the caller goes on with its own handling. For
        /// quota text it stops the stopwatch, sets the cooldown and saves the request back as
        /// Pendiente with the wait in Resultado. The wait shown prefers the real remaining throttle
        /// delay, which an earlier, longer block can make larger. It falls back to the parsed
        /// seconds with a floor of 1, so a message with no number shows "1 s".
        /// </summary>
        private static async Task<bool> TryHandleSugefQuotaMessageAsync(CICRequest cicRequest, string reqid, string pSerialNumber, Stopwatch stopwatch, string message)
        {
            if (!IsSugefQuotaMessage(message))
            {
                return false;
            }

            stopwatch.Stop();
            SetSugefQuotaCooldown(message, reqid, pSerialNumber);
            TimeSpan delayBeforeTakingWork = GetSugefThrottleDelayBeforeTakingWork();
            string waitText = delayBeforeTakingWork > TimeSpan.Zero
                ? FormatSugefWait(delayBeforeTakingWork)
                : FormatSugefWait(TimeSpan.FromSeconds(Math.Max(1, TryExtractRetrySeconds(message))));
            cicRequest.Status = (int)RequestStatus.Pendiente;
            cicRequest.Resultado = $"Reintentando - SUGEF bloqueó cuota API; espera indicada {waitText}. Mensaje: {SafeShort(message, 120)} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
            await cicRequest.SaveAsync();
            return true;
        }

        /// <summary>
        /// Acts only when throttling is on and the request has already been set back to Pendiente
        /// for a retry. The pause comes from a setting with a floor of 15 seconds, so a setting of
        /// 5 gives 15 s. Like the quota cooldown, it only extends the block and never shortens it.
        /// </summary>
        private static void ApplySugefTransientCooldownIfRetry(CICRequest cicRequest, string reqid, string pSerialNumber, string action, string detail)
        {
            if (!_sugefThrottleEnabled || cicRequest.Status != (int)RequestStatus.Pendiente)
            {
                return;
            }

            int seconds = Math.Max(15, GetIntAppSetting("SugefTransientCooldownSeconds", DefaultSugefTransientCooldownSeconds));
            DateTime until = DateTime.UtcNow.AddSeconds(seconds);
            lock (_sugefThrottleSyncRoot)
            {
                if (until > _sugefApiBlockedUntil)
                {
                    _sugefApiBlockedUntil = until;
                }
            }

            string waitText = FormatSugefWait(TimeSpan.FromSeconds(seconds));
            string message = $"Throttle SUGEF transitorio {reqid}: pausa local {waitText} por {action}. {SafeShort(detail, 120)}";
            AddLog(message, pSerialNumber, true);
            TraceMonitorInfo(message);
        }

        /// <summary>
        /// Matches either exact phrase (accented or not), or else needs all three words "cuota",
        /// "llamadas" and "API" anywhere in the text, ignoring case. TryFindSugefQuotaMessage also
        /// runs it on the whole page source, where the loose form can match words scattered through
        /// the markup.
        /// </summary>
        private static bool IsSugefQuotaMessage(string message)
        {
            if (string.IsNullOrWhiteSpace(message))
            {
                return false;
            }

            return message.Contains("Se excedió la cuota de llamadas al API", StringComparison.OrdinalIgnoreCase) ||
                   message.Contains("Se excedio la cuota de llamadas al API", StringComparison.OrdinalIgnoreCase) ||
                   (message.Contains("cuota", StringComparison.OrdinalIgnoreCase) &&
                    message.Contains("llamadas", StringComparison.OrdinalIgnoreCase) &&
                    message.Contains("API", StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// "temporal" on its own is enough, so any message that contains that word counts as
        /// transient.
        /// </summary>
        private static bool IsTransientSugefSiteMessage(string message)
        {
            if (string.IsNullOrWhiteSpace(message))
            {
                return false;
            }

            return message.Contains("Ocurrió un error inesperado", StringComparison.OrdinalIgnoreCase) ||
                   message.Contains("Ocurrio un error inesperado", StringComparison.OrdinalIgnoreCase) ||
                   message.Contains("inténtelo de nuevo", StringComparison.OrdinalIgnoreCase) ||
                   message.Contains("intentelo de nuevo", StringComparison.OrdinalIgnoreCase) ||
                   message.Contains("temporal", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Checks the visible body text first. If that fails, it checks the raw page source, which
        /// also contains hidden markup. The fallback returns the source passed through SafeShort
        /// with a limit of 500, not just the matching sentence.
        /// </summary>
        private static string TryFindSugefQuotaMessage(IWebDriver driver)
        {
            try
            {
                string visibleText = driver.FindElements(By.TagName("body"))
                    .Where(x =>
                    {
                        try { return x.Displayed; }
                        catch { return false; }
                    })
                    .Select(x => x.Text)
                    .FirstOrDefault(x => IsSugefQuotaMessage(x));

                if (!string.IsNullOrWhiteSpace(visibleText))
                {
                    return visibleText.Trim();
                }
            }
            catch
            {
            }

            try
            {
                string source = driver.PageSource ?? string.Empty;
                if (IsSugefQuotaMessage(source))
                {
                    return SafeShort(source, 500);
                }
            }
            catch
            {
            }

            return null;
        }

        /// <summary>
        /// The version with no waiting that is used on each poll of WaitForCicPageResult. It looks
        /// only at visible body text and has no page-source fallback, so hidden markup cannot end a
        /// page wait.
        /// </summary>
        private static string GetVisibleSugefQuotaTextNow(IWebDriver driver)
        {
            try
            {
                foreach (IWebElement element in driver.FindElements(By.TagName("body")))
                {
                    try
                    {
                        if (!element.Displayed)
                        {
                            continue;
                        }

                        string text = element.Text;
                        if (IsSugefQuotaMessage(text))
                        {
                            return SafeShort(text.Trim(), 500);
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

            return null;
        }

        /// <summary>
        /// When the throttle delay is 5 seconds or less it returns false, and the caller goes on to
        /// wait in WaitForSugefRequestSlotAsync. A longer delay saves the request as Pendiente and
        /// returns true, so the worker is freed instead of sleeping. Example: 3 s returns false; 2
        /// minutes saves "SUGEF en espera por 2 min".
        /// </summary>
        private static async Task<bool> DeferRequestForSugefWaitAsync(CICRequest cicRequest, string reqid, string pSerialNumber, Stopwatch stopwatch, string action)
        {
            TimeSpan wait = GetSugefThrottleDelayBeforeTakingWork();
            if (wait <= TimeSpan.FromSeconds(5))
            {
                return false;
            }

            stopwatch.Stop();
            cicRequest.Status = (int)RequestStatus.Pendiente;
            cicRequest.Resultado = $"Reintentando - SUGEF en espera por {FormatSugefWait(wait)} antes de {action} - {stopwatch.ElapsedMilliseconds} {pSerialNumber} {clientConfiguration.CICLONVersion}";
            TraceMonitorInfo($"Request {reqid} devuelto a cola porque SUGEF está en espera por {FormatSugefWait(wait)} antes de {action}.");
            await cicRequest.SaveAsync();
            return true;
        }

        /// <summary>
        /// Must be called while holding _sugefThrottleSyncRoot. Entries are added in time order, so
        /// the loop stops at the first one younger than an hour. An entry exactly one hour old is
        /// removed.
        /// </summary>
        private static void TrimSugefRequestTimesUnsafe(DateTime now)
        {
            while (_sugefApiRequestTimes.Count > 0 && (now - _sugefApiRequestTimes.Peek()).TotalHours >= 1)
            {
                _sugefApiRequestTimes.Dequeue();
            }
        }

        /// <summary>
        /// Sleeps in chunks and traces the remaining time before each one. A chunk is 5 minutes
        /// when the total is at least 10 minutes, otherwise 1 minute; for example, 12 minutes
        /// sleeps 5, 5, then 2. The deadline is fixed at the start and _sugefApiBlockedUntil is not
        /// read again. A later extension is picked up when the caller loops back to check again.
        /// </summary>
        private static async Task DelayForSugefBlockAsync(TimeSpan wait, string reqid, string pSerialNumber, string action, string reason)
        {
            if (wait <= TimeSpan.Zero)
            {
                return;
            }

            DateTime until = DateTime.UtcNow.Add(wait);
            TimeSpan reportInterval = wait.TotalMinutes >= 10 ? TimeSpan.FromMinutes(5) : TimeSpan.FromMinutes(1);

            while (true)
            {
                TimeSpan remaining = until - DateTime.UtcNow;
                if (remaining <= TimeSpan.Zero)
                {
                    break;
                }

                TraceSugefBlockWait(reqid, pSerialNumber, action, reason, remaining);
                await Task.Delay(remaining < reportInterval ? remaining : reportInterval);
            }

            TraceMonitorInfo($"Bloqueo SUGEF finalizado para {action} {reqid}. Continuando procesamiento.");
        }

        /// <summary>
        /// Skips the trace when the last one was under 20 seconds ago and more than 30 seconds
        /// remain, so the last stretch is always reported. _lastSugefBlockTraceAt is shared by all
        /// waiters, so they share that 20-second window.
        /// </summary>
        private static void TraceSugefBlockWait(string reqid, string pSerialNumber, string action, string reason, TimeSpan remaining)
        {
            DateTime now = DateTime.UtcNow;
            if ((now - _lastSugefBlockTraceAt).TotalSeconds < 20 && remaining.TotalSeconds > 30)
            {
                return;
            }

            _lastSugefBlockTraceAt = now;
            string message = $"SUGEF en espera por {reason}. Acción: {action}. Request: {reqid}. Tiempo restante aproximado: {FormatSugefWait(remaining)}.";
            TraceMonitorInfo(message);
            AddLog(message, pSerialNumber, true);
        }

        /// <summary>
        /// One hour or more gives whole hours plus the minutes part, truncated: 1 h 59 min 50 s
        /// gives "1 h 59 min", and 2 h 0 min 30 s gives "2 h". Under an hour, minutes round up: 61
        /// s gives "2 min", and 59.5 min gives "60 min". Under a minute, seconds round up with a
        /// floor of 1, so zero or negative gives "1 s".
        /// </summary>
        public static string FormatSugefWait(TimeSpan wait)
        {
            if (wait.TotalHours >= 1)
            {
                int hours = (int)Math.Floor(wait.TotalHours);
                int minutes = wait.Minutes;
                return minutes > 0 ? $"{hours} h {minutes} min" : $"{hours} h";
            }

            if (wait.TotalMinutes >= 1)
            {
                int minutes = (int)Math.Ceiling(wait.TotalMinutes);
                return $"{minutes} min";
            }

            int seconds = Math.Max(1, (int)Math.Ceiling(wait.TotalSeconds));
            return $"{seconds} s";
        }

        /// <summary>
        /// After "dentro de ", if present, it takes the first run of consecutive digits; otherwise
        /// it takes the first digit run anywhere. "Intente dentro de 120 segundos" gives 120. The
        /// number is taken as seconds whatever unit follows it. Too many digits make TryParse fail,
        /// which gives 0.
        /// </summary>
        private static int TryExtractRetrySeconds(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return 0;
            }

            int at = text.IndexOf("dentro de ", StringComparison.OrdinalIgnoreCase);
            if (at >= 0)
            {
                text = text.Substring(at + "dentro de ".Length);
            }

            StringBuilder digits = new StringBuilder();
            foreach (char ch in text)
            {
                if (char.IsDigit(ch))
                {
                    digits.Append(ch);
                }
                else if (digits.Length > 0)
                {
                    break;
                }
            }

            if (digits.Length == 0)
            {
                return 0;
            }

            int seconds;
            return int.TryParse(digits.ToString(), out seconds) ? seconds : 0;
        }

        /// <summary>
        /// A missing key yields null, TryParse fails and the default is used. Zero and negative
        /// values are returned as they are.
        /// </summary>
        private static int GetIntAppSetting(string key, int defaultValue)
        {
            try
            {
                string value = ConfigurationManager.AppSettings.Get(key);
                int parsed;
                return int.TryParse(value, out parsed) ? parsed : defaultValue;
            }
            catch
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Polls by hand every 250 ms and returns the first displayed match, or null after the
        /// deadline. With seconds of zero or less the loop never runs, so it returns null without
        /// checking even once. Thread.Sleep blocks the calling thread.
        /// </summary>
        private static IWebElement WaitVisible(IWebDriver driver, By by, int seconds)
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            DateTime deadline = DateTime.UtcNow.AddSeconds(seconds);
            while (DateTime.UtcNow < deadline)
            {
                try
                {
                    IWebElement element = driver.FindElements(by).FirstOrDefault(e =>
                    {
                        try { return e.Displayed; }
                        catch { return false; }
                    });

                    if (element != null)
                    {
                        TraceCicWait("visible", new[] { by }, seconds, stopwatch.Elapsed, "OK");
                        return element;
                    }
                }
                catch
                {
                }

                Thread.Sleep(250);
            }

            TraceCicWait("visible", new[] { by }, seconds, stopwatch.Elapsed, "TIMEOUT");
            return null;
        }

        /// <summary>
        /// Like WaitVisible, but an element must also report Enabled. Exceptions from either
        /// property count as not clickable.
        /// </summary>
        private static IWebElement WaitClickable(IWebDriver driver, By by, int seconds)
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            DateTime deadline = DateTime.UtcNow.AddSeconds(seconds);
            while (DateTime.UtcNow < deadline)
            {
                try
                {
                    IWebElement element = driver.FindElements(by).FirstOrDefault(e =>
                    {
                        try { return e.Displayed && e.Enabled; }
                        catch { return false; }
                    });

                    if (element != null)
                    {
                        TraceCicWait("clickable", new[] { by }, seconds, stopwatch.Elapsed, "OK");
                        return element;
                    }
                }
                catch
                {
                }

                Thread.Sleep(250);
            }

            TraceCicWait("clickable", new[] { by }, seconds, stopwatch.Elapsed, "TIMEOUT");
            return null;
        }

        /// <summary>
        /// On a null result a second, separate wait runs, so the total can reach timeoutSec
        /// plus maxRecoverySeconds.
        /// </summary>
        private static IWebElement WaitVisibleWithRecovery(IWebDriver driver, By by, int timeoutSec, int maxRecoverySeconds, string reqid, string context)
        {
            IWebElement element = WaitVisible(driver, by, timeoutSec);
            if (element != null)
            {
                return element;
            }

            TraceCicRecovery(reqid, context, $"no visible en {timeoutSec}s; reintentando búsqueda {maxRecoverySeconds}s", driver);
            element = WaitVisible(driver, by, maxRecoverySeconds);
            TraceCicRecovery(reqid, context, element == null ? "no encontrado tras recuperación" : "encontrado tras recuperación", driver);
            return element;
        }

        /// <summary>
        /// Has the same shape as WaitVisibleWithRecovery, so the total wait can reach timeoutSec
        /// plus maxRecoverySeconds.
        /// </summary>
        private static IWebElement WaitClickableWithRecovery(IWebDriver driver, By by, int timeoutSec, int maxRecoverySeconds, string reqid, string context)
        {
            IWebElement element = WaitClickable(driver, by, timeoutSec);
            if (element != null)
            {
                return element;
            }

            TraceCicRecovery(reqid, context, $"no clickeable en {timeoutSec}s; reintentando búsqueda {maxRecoverySeconds}s", driver);
            element = WaitClickable(driver, by, maxRecoverySeconds);
            TraceCicRecovery(reqid, context, element == null ? "no encontrado tras recuperación" : "encontrado tras recuperación", driver);
            return element;
        }

        /// <summary>
        /// The second wait runs only after a Timeout; a Target or Message is returned at once. The
        /// second result is returned whatever its kind, including another Timeout.
        /// </summary>
        private static CicPageResult WaitForCicPageResultWithRecovery(IWebDriver driver, int timeoutSec, int maxRecoverySeconds, string reqid, string context, params By[] targetSelectors)
        {
            CicPageResult result = WaitForCicPageResult(driver, timeoutSec, targetSelectors);
            if (result.Kind != CicPageResultKind.Timeout)
            {
                return result;
            }

            TraceCicRecovery(reqid, context, $"sin contenido/mensaje en {timeoutSec}s; extendiendo espera {maxRecoverySeconds}s", driver);
            result = WaitForCicPageResult(driver, maxRecoverySeconds, targetSelectors);
            TraceCicRecovery(reqid, context, $"resultado recuperación={result.Kind}", driver);
            return result;
        }

        /// <summary>
        /// Runs only when Debug is on. driver.Url is read inside the try because reading it can
        /// throw once the browser is gone.
        /// </summary>
        private static void TraceCicRecovery(string reqid, string context, string detail, IWebDriver driver = null)
        {
            if (!ConfigurationClient.Instance.Debug)
            {
                return;
            }

            try
            {
                string url = driver == null ? string.Empty : SafeShort(driver.Url, 160);
                TraceProcessingDebug($"[CIC RECOVERY] {reqid} | {context} | {detail} | url={url}");
            }
            catch
            {
            }
        }

        /// <summary>
        /// On each pass every selector needs at least one displayed match, and checking stops at
        /// the first selector without one. All of them must be visible on the same pass. An empty
        /// list succeeds on the first pass, while seconds of zero or less return false without
        /// checking.
        /// </summary>
        private static bool WaitAllVisible(IWebDriver driver, int seconds, params By[] bys)
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            DateTime deadline = DateTime.UtcNow.AddSeconds(seconds);

            while (DateTime.UtcNow < deadline)
            {
                bool allVisible = true;
                foreach (By by in bys)
                {
                    try
                    {
                        bool visible = driver.FindElements(by).Any(e =>
                        {
                            try { return e.Displayed; }
                            catch { return false; }
                        });

                        if (!visible)
                        {
                            allVisible = false;
                            break;
                        }
                    }
                    catch
                    {
                        allVisible = false;
                        break;
                    }
                }

                if (allVisible)
                {
                    TraceCicWait("all-visible", bys, seconds, stopwatch.Elapsed, "OK");
                    return true;
                }

                Thread.Sleep(250);
            }

            TraceCicWait("all-visible", bys, seconds, stopwatch.Elapsed, "TIMEOUT");
            return false;
        }
    }
}
