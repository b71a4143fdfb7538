/*
 * Logs a Selenium-driven browser into the SUGEF CIC web portal with a digital-signature
 * certificate, one caller at a time. LoginCIC holds a static semaphore for the whole attempt. It
 * navigates to the portal, reads the identification out of the certificate subject, picks the
 * national or foreign type, types the number and clicks authenticate. It then polls for the
 * three-character FVA code and hands it either to the integrated GAUDI coordinator or to a file
 * named after the code in the configured directory. Finally it polls page markers until the
 * session shows as logged in, and asks the user before retrying after signature-agent failures, up
 * to three attempts.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO.Compression;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using MonitorSUGEF.classes;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OpenQA.Selenium;
using OpenQA.Selenium.Support.UI;

/// <summary>
/// Helper para CIC SUGEF - Login y extracción de información
/// </summary>
public class CicHelper
{
    // Semáforo para evitar múltiples threads autenticando CIC al mismo tiempo usando el Firmador.
    // 1 slot simultáneo. El lock queda vigente hasta que el logueo CIC quede validado o falle.
    private static readonly SemaphoreSlim _loginSemaphore = new SemaphoreSlim(1, 1);

    /// <summary>
    /// Intenta realizar el login en CIC SUGEF usando el certificado digital y el PIN
    /// </summary>
    /// <param name="pCert">Certificado digital seleccionado en el firmador</param>
    /// <param name="pin">PIN de la tarjeta digital</param>
    /// <returns>IWebDriver autenticado</returns>
    public static async Task<IWebDriver> LoginCIC(IWebDriver driver, string pCert, string pin)
    {
        // The zero-timeout WaitAsync only checks whether the shared slot is free so that
        // contention can be logged; if the slot is taken, the next call waits without limit. The
        // slot is acquired before the try block, and the finally below releases it once on every
        // exit path, including early returns and rethrown exceptions.
        if (!await _loginSemaphore.WaitAsync(0))
        {
            Utils.TraceMonitorInfo("LOGIN: otro hilo está autenticando; este hilo queda en espera.");
            await _loginSemaphore.WaitAsync();
            Utils.TraceMonitorInfo("LOGIN: espera finalizada; este hilo continúa con la autenticación.");
        }

        // Names the stage in progress so TraceLoginException can tag any failure with where it
        // happened; it is updated before each step that can fail.
        string loginStep = "inicio";

        try
        {
            Utils.TraceMonitorDebug("LOGIN: espera exclusiva obtenida");

            // A driver that already shows a logged-in page is returned at once without navigating,
            // so a repeated call on a live session costs one page-source read.
            if (IsLoggedIn(driver))
            {
                Utils.TraceMonitorDebug("00: Driver ya estaba logueado");
                return driver;
            }

            // Records whether a signature-agent failure was seen, which decides after the loop
            // between throwing and returning the driver.
            bool fvaAuthenticationFailed = false;

            // Up to three attempts: `continue` moves to the next attempt and `break` leaves the
            // loop. Either way, the outcome is judged by IsLoggedIn after the loop.
            for (int i = 0; i < 3; i++)
            {
                Utils.TraceMonitorDebug($"01: Inicia Login intento {i + 1}");

                loginStep = "navegar portada CIC";
                // Navigation sits outside the inner try, so a navigation exception leaves the
                // loop, is traced by the outer catch and is rethrown to the caller.
                driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CIC_Externo/");
                Utils.TraceMonitorDebug("02: Pagina inicial ingresada");

                // If the portal lands directly on an authenticated page, the loop ends before any
                // typing.
                if (IsLoggedIn(driver))
                {
                    Utils.TraceMonitorDebug("11: Logueo driver exitoso");
                    break;
                }

                Console.WriteLine("Iniciando autenticación");

                var cookies = driver.Manage().Cookies.AllCookies;
                var cookiesMap = new Dictionary<string, string>();
                foreach (var cookie in cookies)
                {
                    cookiesMap[cookie.Name] = cookie.Value;
                }
                Utils.TraceMonitorDebug("03: Cookies Añadidas");

                // Any exception in this block, including the InvalidOperationExceptions thrown
                // below, is caught at its end, traced and turned into the next attempt rather than
                // ending the login.
                try
                {
                    loginStep = "esperar campo identificación";
                    // Waits up to 8 seconds; if the field never appears, the attempt is dropped
                    // and the page is reloaded on the next pass.
                    var txtUsuario = WaitVisibleElement(driver, By.XPath("//input[@aria-label='Entrada de texto para digitar su número de identificación']"), 8);
                    if (txtUsuario == null)
                    {
                        Utils.TraceMonitorDebug("04: No se ubicó campo de identificación");
                        continue;
                    }

                    Utils.TraceMonitorDebug("04: Datos Usuario Ubicado");

                    loginStep = "extraer identificación del certificado";
                    // Example: a subject containing "SERIALNUMBER=1-2345-6789" yields "123456789",
                    // nine digits, so the national type is used.
                    string identification = ExtractIdentificationFromCertificateSubject(pCert);
                    if (string.IsNullOrWhiteSpace(identification))
                    {
                        throw new InvalidOperationException("No se pudo extraer SERIALNUMBER/CPF del certificado.");
                    }

                    Utils.TraceMonitorDebug("LOGIN: identificación extraída " + FormatIdentificationForTrace(identification));

                    // Only a twelve-digit number counts as foreign; every other length, including
                    // the nine-digit national form, takes the national path.
                    bool isForeignIdentification = IsForeignIdentification(identification);

                    loginStep = isForeignIdentification ? "seleccionar tipo Extranjero" : "seleccionar tipo Nacional";
                    bool identificationTypeSelected = SelectIdentificationTypeForLogin(driver, isForeignIdentification);
                    // Failing to click the national option is tolerated, and the trace then
                    // reports the type as default; failing on the foreign option ends this
                    // attempt.
                    if (isForeignIdentification && !identificationTypeSelected)
                    {
                        throw new InvalidOperationException("No se pudo seleccionar la opción Extranjero para login DIMEX.");
                    }

                    Utils.TraceMonitorDebug("LOGIN: tipo identificación " + (isForeignIdentification ? "Extranjero" : "Nacional") + (identificationTypeSelected ? " seleccionado" : " por defecto"));

                    loginStep = "reubicar campo identificación";
                    // The field is looked up again after the type click, so the typing below uses
                    // a reference taken from the page as it is after that click.
                    txtUsuario = WaitVisibleElement(driver, By.XPath("//input[@aria-label='Entrada de texto para digitar su número de identificación']"), 5);
                    if (txtUsuario == null)
                    {
                        throw new InvalidOperationException("No se pudo reubicar el campo de identificación.");
                    }

                    loginStep = "digitar identificación";
                    // Returns false when the field's digits still differ from the expected ones
                    // after per-character typing and the script fallback; the message logs the
                    // expected value in trace format.
                    if (!TypeIdentificationRobustly(driver, txtUsuario, identification))
                    {
                        throw new InvalidOperationException("La identificación digitada no coincide. Esperado=" + FormatIdentificationForTrace(identification));
                    }

                    Console.WriteLine("Número de identificación ingresado correctamente.");
                    Utils.TraceMonitorDebug("05: Datos Usuario Ingresados");

                    loginStep = "esperar botón autenticación";
                    var btnAutenticar = WaitVisibleElement(driver, By.XPath("//button[@aria-label='Botón para autenticarse']"), 8);
                    if (btnAutenticar == null)
                    {
                        Utils.TraceMonitorDebug("05: No se ubicó botón de autenticación");
                        continue;
                    }

                    loginStep = "clic botón autenticación";
                    btnAutenticar.Click();
                    Utils.TraceMonitorDebug("06: Clic Login Realizado");
                    Console.WriteLine("Clic en el botón de autenticación exitoso.");
                }
                catch (Exception ex)
                {
                    TraceLoginException(loginStep, ex);
                    Console.WriteLine("Error en el login");
                    continue;
                }

                loginStep = "esperar código FVA";
                // Returns the code text, or an empty string in three cases: the session is already
                // open, the portal shows its terminal authentication-failure message, or 25
                // seconds pass. The checks below tell these cases apart.
                string codigoAlfanumerico = WaitForLoginCodeOrCompletion(driver, 25);

                if (IsLoggedIn(driver))
                {
                    Utils.TraceMonitorDebug("11: Logueo driver exitoso");
                    break;
                }

                // Checked only after IsLoggedIn, so a logged-in page that happens to contain one
                // of the failure phrases is not treated as a failure.
                if (IsFvaAuthenticationProblem(driver))
                {
                    fvaAuthenticationFailed = true;
                    Utils.TraceMonitorInfo($"LOGIN: FVA/GAUDI no pudo autenticar la firma digital. " +
                        $"Cierre el mensaje de seguridad, verifique que la firma esté activa y se reintentará el login ({i + 1}/{3}).");

                    // With three attempts, the dialog appears after the first and second failures.
                    // A third failure, or Cancel on the dialog, ends the loop and leads to the
                    // exception after it.
                    if (i + 1 < 3)
                    {
                        if (!ConfirmFvaAuthenticationRetry(i + 1, 3))
                        {
                            break;
                        }

                        // Gives the portal up to 10 seconds to show the login form again; the next
                        // attempt navigates to the start page in any case.
                        WaitForFvaLoginPageReady(driver, 10);
                        continue;
                    }

                    Utils.TraceMonitorInfo("LOGIN: se agotaron los reintentos por autenticación FVA/GAUDI no disponible.");
                    break;
                }

                // An empty code with no failure message and no session falls through to the next
                // attempt.
                if (string.IsNullOrWhiteSpace(codigoAlfanumerico))
                {
                    Utils.TraceMonitorDebug("09: No se encontró código numérico");
                }
                else
                {
                    try
                    {
                        loginStep = "preparar codigo FVA para GAUDI integrado";
                        Utils.TraceMonitorDebug("08: Codigo FVA capturado para GAUDI integrado");
                        Console.WriteLine("Proceso completado.");
                    }
                    catch (Exception ex)
                    {
                        TraceLoginException(loginStep, ex);
                        Console.WriteLine("Error: " + ex.Message);
                    }

                    // Only a code of exactly three characters is passed on; anything else is
                    // logged and the attempt repeats.
                    if (codigoAlfanumerico.Length == 3)
                    {
                        Console.WriteLine("Código capturado: " + codigoAlfanumerico);

                        // Integrated mode hands the code to the in-process coordinator; otherwise
                        // it goes to disk. Exceptions from either path are outside the inner try,
                        // so they end the login and propagate.
                        if (MonitorSUGEF.classes.Services.Gaudi.GaudiAuthorizationCoordinator.IsIntegratedModeEnabled)
                        {
                            loginStep = "publicar codigo FVA a GAUDI integrado";
                            MonitorSUGEF.classes.Services.Gaudi.GaudiAuthorizationCoordinator.PublishAuthorizationCode(codigoAlfanumerico, "login CIC");
                            Console.WriteLine("Codigo '" + codigoAlfanumerico + "' publicado a GAUDI integrado.");
                        }
                        else
                        {
                        // Limpiar códigos huérfanos antes de escribir el nuevo código.
                        loginStep = "escribir codigo FVA para Firmador externo";
                        string dir = ConfigurationClient.Instance.RutaCodigoAutorizacion;
                        // Both helpers throw when the directory setting is empty, which ends the
                        // login through the outer catch.
                        CleanupStaleAuthorizationCodes(dir, codigoAlfanumerico);
                        WriteAuthorizationCodeFile(dir, codigoAlfanumerico, pin);
                        Console.WriteLine("Codigo '" + codigoAlfanumerico + "' escrito para Firmador externo.");
                        }

                        loginStep = "esperar confirmación de sesión";
                        // Gives the signing side up to 30 seconds to complete the session; on
                        // timeout the whole sequence restarts from navigation.
                        if (!WaitUntilLoggedIn(driver, 30))
                        {
                            continue;
                        }

                        Utils.TraceMonitorDebug("11: Logueo driver exitoso");
                        break;
                    }
                    else
                    {
                        Utils.TraceMonitorDebug("09: Código numérico inválido");
                        Console.WriteLine("El código alfanumérico no tiene 3 caracteres, captura incorrecta.");
                    }
                }
            }

            // A failure for any other reason does not throw: the driver is returned even when it
            // is not logged in, so callers have to check the session themselves.
            if (!IsLoggedIn(driver) & fvaAuthenticationFailed)
            {
                throw new InvalidOperationException("No se pudo completar el login CIC porque FVA/GAUDI no autenticó la firma digital después de los reintentos.");
            }

            Utils.TraceMonitorDebug("12: Devolviendo Driver Finalizado");
            return driver;
        }
        catch (Exception ex)
        {
            // Exceptions outside the inner try, such as navigation, publishing or file errors, are
            // traced with the current step and rethrown unchanged.
            TraceLoginException(loginStep, ex);
            throw;
        }
        finally
        {
            Utils.TraceMonitorDebug("LOGIN: libera espera exclusiva");
            // Releases the slot taken at entry so the next waiting login can start.
            _loginSemaphore.Release();
        }
    }

    private static IWebElement WaitVisibleElement(IWebDriver driver, By by, int seconds)
    {
        // Polls every 250 ms until the deadline, blocking the calling thread between checks;
        // returns null on timeout rather than throwing.
        DateTime end = DateTime.UtcNow.AddSeconds(seconds);

        while (DateTime.UtcNow < end)
        {
            var element = TryFindVisible(driver, by);
            if (element != null)
            {
                return element;
            }

            System.Threading.Thread.Sleep(250);
        }

        return null;
    }

    private static string WaitForLoginCodeOrCompletion(IWebDriver driver, int seconds)
    {
        DateTime end = DateTime.UtcNow.AddSeconds(seconds);

        while (DateTime.UtcNow < end)
        {
            // The session check comes first, so a completed login ends the wait without inspecting
            // the code element.
            if (IsLoggedIn(driver)) return string.Empty;
            // FVA reportó fallo terminal (cert inválido/PIN cancelado): retornar
            // inmediato para no esperar el timeout completo por un resultado final.
            try
            {
                string src = driver.PageSource ?? string.Empty;
                if (src.Contains("No se logró realizar la autenticación por el siguiente motivo.")) return string.Empty;
            }
            catch { }

            // Reads and trims the text of the first displayed element with class fvaCodigo; empty
            // or whitespace text keeps polling every 500 ms.
            string codigo = TryFindVisible(driver, By.ClassName("fvaCodigo"))?.Text?.Trim();
            if (!string.IsNullOrWhiteSpace(codigo))
            {
                return codigo;
            }

            System.Threading.Thread.Sleep(500);
        }

        return string.Empty;
    }

    /// <summary>
    /// Polls every 500 ms and returns true as soon as a logged-in marker appears, or false after
    /// the given seconds.
    /// </summary>
    private static bool WaitUntilLoggedIn(IWebDriver driver, int seconds)
    {
        DateTime end = DateTime.UtcNow.AddSeconds(seconds);

        while (DateTime.UtcNow < end)
        {
            if (IsLoggedIn(driver))
            {
                return true;
            }

            System.Threading.Thread.Sleep(500);
        }

        return false;
    }

    /// <summary>
    /// Treats the session as open when the page source contains any of three marker strings; any
    /// driver error while reading the page counts as not logged in.
    /// </summary>
    private static bool IsLoggedIn(IWebDriver driver)
    {
        try
        {
            string source = driver.PageSource ?? string.Empty;
            return source.Contains("Centro de Informac") || source.Contains("MenuAutorizacion") || source.Contains("Cerrar Sesión");
        }
        catch
        {
            return false;
        }
    }

    /// <summary>
    /// Runs a case-insensitive search for known failure phrases, several in both accented and
    /// unaccented spelling. An error reading the page gives false, so the caller falls through to
    /// the code checks.
    /// </summary>
    private static bool IsFvaAuthenticationProblem(IWebDriver driver)
    {
        try
        {
            string source = driver.PageSource ?? string.Empty;
            return source.Contains("No se logró realizar la autenticación", StringComparison.OrdinalIgnoreCase)
                   || source.Contains("No se logro realizar la autenticacion", StringComparison.OrdinalIgnoreCase)
                   || source.Contains("Error de autenticación", StringComparison.OrdinalIgnoreCase)
                   || source.Contains("Error de autenticacion", StringComparison.OrdinalIgnoreCase)
                   || source.Contains("No se pudo completar la solicitud de ingreso", StringComparison.OrdinalIgnoreCase)
                   || source.Contains("tarjeta de firma digital", StringComparison.OrdinalIgnoreCase)
                   || source.Contains("Agente GAUDI", StringComparison.OrdinalIgnoreCase)
                   || source.Contains("GAUDI no se encuentra", StringComparison.OrdinalIgnoreCase)
                   || source.Contains("no se encuentra insertada", StringComparison.OrdinalIgnoreCase);
        }
        catch
        {
            return false;
        }
    }

    /// <summary>
    /// Returns true as soon as either the identification field or the authenticate button is
    /// visible, or false after the timeout; driver errors during a pass are ignored and polling
    /// continues.
    /// </summary>
    private static bool WaitForFvaLoginPageReady(IWebDriver driver, int seconds)
    {
        DateTime end = DateTime.UtcNow.AddSeconds(seconds);

        while (DateTime.UtcNow < end)
        {
            try
            {
                var txtUsuario = TryFindVisible(driver, By.XPath("//input[@aria-label='Entrada de texto para digitar su número de identificación']"));
                if (txtUsuario != null)
                {
                    return true;
                }

                var btnAutenticar = TryFindVisible(driver, By.XPath("//button[@aria-label='Botón para autenticarse']"));
                if (btnAutenticar != null)
                {
                    return true;
                }
            }
            catch
            {
            }

            System.Threading.Thread.Sleep(500);
        }

        return false;
    }

    /// <summary>
    /// Blocks on a modal Retry/Cancel dialog and returns true only for Retry. In integrated mode
    /// the Firmador check is skipped; otherwise its result only chooses the wording of the message.
    /// If the dialog cannot be shown, the method returns true and the retry goes ahead.
    /// </summary>
    private static bool ConfirmFvaAuthenticationRetry(int attempt, int maxAttempts)
    {
        try
        {
            bool integrated = MonitorSUGEF.classes.Services.Gaudi.GaudiAuthorizationCoordinator.IsIntegratedModeEnabled;

            bool firmadorReady = integrated
                || Utils.EnsureFirmadorRunning(false, 10);

            string body = "FVA/GAUDI indicó que no pudo autenticar la firma digital.\r\n\r\n" +
                          (integrated
                              ? "GAUDI integrado esta activo en MonitorSUGEF.\r\n\r\n"
                              : firmadorReady
                                  ? "La aplicación intentó confirmar que el Firmador BCCR esté corriendo.\r\n\r\n"
                                  : "La aplicación intentó iniciar el Firmador BCCR, pero no pudo confirmar que quedara activo.\r\n\r\n") +
                          "Antes de reintentar, verifique que:\r\n" +
                          "- La firma digital esté cargada/activa.\r\n" +
                          "- La tarjeta esté insertada en el lector.\r\n" +
                          "- El Agente GAUDI esté en estado conectado.\r\n\r\n" +
                          $"Presione Reintentar cuando esté listo ({attempt}/{maxAttempts}).";

            return System.Windows.Forms.MessageBox.Show(
                body,
                "Firma digital no activa",
                System.Windows.Forms.MessageBoxButtons.RetryCancel,
                System.Windows.Forms.MessageBoxIcon.Warning) == System.Windows.Forms.DialogResult.Retry;
        }
        catch (Exception ex)
        {
            Utils.TraceMonitorDebug("LOGIN: no se pudo mostrar confirmación de reintento FVA/GAUDI: " + ex.Message);
            return true;
        }
    }
    /// <summary>
    /// Returns the first matching element that reports itself displayed, or null. Elements that
    /// throw while checking visibility are skipped, and a failing search returns null.
    /// </summary>
    private static IWebElement TryFindVisible(IWebDriver driver, By by)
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
    /// Writes one trace line with the step, exception type and message, adding the inner
    /// exception's type and message only when there is one.
    /// </summary>
    private static void TraceLoginException(string step, Exception ex)
    {
        string innerType = ex.InnerException?.GetType().Name ?? string.Empty;
        string innerMessage = ex.InnerException?.Message ?? string.Empty;
        Utils.TraceMonitorDebug($"LOGIN ERROR [{step}] {ex.GetType().Name}: {ex.Message}" +
            (string.IsNullOrWhiteSpace(innerType) ? string.Empty : " | Inner " + innerType + ": " + innerMessage));
    }

    /// <summary>
    /// Throws when the directory setting is empty and creates the directory if needed. It then
    /// deletes every .txt file whose name differs from the active code, ignoring case. Each delete
    /// gets three tries 250 ms apart, and a file that stays locked is kept and logged.
    /// </summary>
    private static void CleanupStaleAuthorizationCodes(string directory, string activeCode)
    {
        if (string.IsNullOrWhiteSpace(directory))
        {
            throw new InvalidOperationException("RutaCodigoAutorizacion no está configurada.");
        }

        System.IO.Directory.CreateDirectory(directory);

        foreach (var file in System.IO.Directory.GetFiles(directory, "*.txt"))
        {
            if (!string.Equals(System.IO.Path.GetFileNameWithoutExtension(file), activeCode, StringComparison.OrdinalIgnoreCase))
            {
                if (TryDeleteFileWithRetry(file, 3, 250))
                {
                    Utils.TraceMonitorDebug("LOGIN: código FVA anterior eliminado: " + System.IO.Path.GetFileName(file));
                }
                else
                {
                    Utils.TraceMonitorDebug("LOGIN: código FVA anterior en uso; se conserva: " + System.IO.Path.GetFileName(file));
                }
            }
        }
    }

    /// <summary>
    /// The PIN is written to a uniquely named .tmp file, then moved onto "&lt;code&gt;.txt", so the
    /// target is created by a rename of an already written file. An existing target is deleted
    /// first. IO or access errors retry every 250 ms for up to 20 attempts, and the twentieth
    /// failure propagates to the caller.
    /// </summary>
    private static void WriteAuthorizationCodeFile(string directory, string code, string pin)
    {
        if (string.IsNullOrWhiteSpace(directory))
        {
            throw new InvalidOperationException("RutaCodigoAutorizacion no está configurada.");
        }

        System.IO.Directory.CreateDirectory(directory);

        string target = System.IO.Path.Combine(directory, code + ".txt");
        string temp = System.IO.Path.Combine(directory, $"{code}.{Guid.NewGuid():N}.tmp");
        System.IO.File.WriteAllText(temp, pin ?? string.Empty, System.Text.Encoding.UTF8);

        try
        {
            for (int attempt = 1; attempt <= 20; attempt++)
            {
                try
                {
                    if (System.IO.File.Exists(target))
                    {
                        if (!TryDeleteFileWithRetry(target, 1, 0))
                        {
                            throw new System.IO.IOException("El archivo " + System.IO.Path.GetFileName(target) + " está en uso.");
                        }
                    }

                    System.IO.File.Move(temp, target);
                    return;
                }
                catch (System.IO.IOException ex) when (attempt < 20)
                {
                    Utils.TraceMonitorDebug($"LOGIN: esperando archivo FVA disponible ({attempt}/20): {ex.Message}");
                    System.Threading.Thread.Sleep(250);
                }
                catch (UnauthorizedAccessException ex) when (attempt < 20)
                {
                    Utils.TraceMonitorDebug($"LOGIN: esperando permiso para archivo FVA ({attempt}/20): {ex.Message}");
                    System.Threading.Thread.Sleep(250);
                }
            }
        }
        finally
        {
            // Runs on success and failure; after a successful move the temp file no longer exists,
            // and the delete helper treats a missing file as success.
            TryDeleteFileWithRetry(temp, 1, 0);
        }
    }

    /// <summary>
    /// A missing file counts as deleted. IO and access errors are retried after delayMs until the
    /// last attempt, where the filters no longer match and the catch-all returns false; any other
    /// exception returns false at once. Example: 3 attempts with a 250 ms delay wait twice, about
    /// 500 ms, before giving up.
    /// </summary>
    private static bool TryDeleteFileWithRetry(string path, int attempts, int delayMs)
    {
        for (int attempt = 1; attempt <= attempts; attempt++)
        {
            try
            {
                if (System.IO.File.Exists(path))
                {
                    System.IO.File.Delete(path);
                }
                return true;
            }
            catch (System.IO.IOException) when (attempt < attempts)
            {
                System.Threading.Thread.Sleep(delayMs);
            }
            catch (UnauthorizedAccessException) when (attempt < attempts)
            {
                System.Threading.Thread.Sleep(delayMs);
            }
            catch
            {
                return false;
            }
        }

        return false;
    }

    /// <summary>
    /// Tries three labelled forms of the serial-number attribute, anchored at the start or after a
    /// comma. Each accepts dashed groups or 9 to 12 plain digits with an optional CPF prefix, and
    /// the first hit is reduced to digits. Null or blank input returns empty.
    /// </summary>
    private static string ExtractIdentificationFromCertificateSubject(string subject)
    {
        if (string.IsNullOrWhiteSpace(subject))
        {
            return string.Empty;
        }

        // El campo SERIALNUMBER del Subject es el CPF/identificación -> extraer con
        // "SERIALNUMBER=" o el OID 2.5.4.5 en diferentes notaciones.
        foreach (var pattern in new[]
                     {
                         @"(?:^|,\s*)SERIALNUMBER\s*=\s*(?:CPF)?\s*(?<id>\d{1,2}-\d{3,4}-\d{3,4}|\d{9,12})",
                         @"(?:^|,\s*)OID\.2\.5\.4\.5\s*=\s*(?:CPF)?\s*(?<id>\d{1,2}-\d{3,4}-\d{3,4}|\d{9,12})",
                         @"(?:^|,\s*)2\.5\.4\.5\s*=\s*(?:CPF)?\s*(?<id>\d{1,2}-\d{3,4}-\d{3,4}|\d{9,12})"
                     })
        {
            var match = Regex.Match(subject, pattern, RegexOptions.IgnoreCase);
            if (match.Success)
            {
                return NormalizeIdentificationForCicLogin(match.Groups["id"].Value);
            }
        }

        // FVA puede exponer solo un formato CPF como 1-1234-5678 sin etiqueta.
        var cpfLike = Regex.Match(subject, @"(?:CPF)?\s*(?<id>\d{1,2}-\d{3,4}-\d{3,4})", RegexOptions.IgnoreCase);
        // Unlike the labelled patterns, this match is not anchored, so the first dashed group
        // anywhere in the subject is taken.
        if (cpfLike.Success)
        {
            return NormalizeIdentificationForCicLogin(cpfLike.Groups["id"].Value);
        }

        return string.Empty;
    }


    /// <summary>
    /// Keeps only digits, so "1-2345-6789" becomes "123456789"; null gives an empty string.
    /// </summary>
    private static string NormalizeIdentificationForCicLogin(string identification)
    {
        return Regex.Replace(identification ?? string.Empty, "\\D", string.Empty);
    }

    private static bool IsForeignIdentification(string identification)
    {
        string digits = Regex.Replace(identification ?? string.Empty, "\\D", string.Empty);
        return digits.Length == 12;
    }

    /// <summary>
    /// Tries six XPath shapes in order, waiting up to 2 seconds for each, so a page without the
    /// option costs about 12 seconds before returning false. The translate calls lowercase text and
    /// attributes, accented capitals included, so matching ignores case.
    /// </summary>
    private static bool SelectIdentificationTypeForLogin(IWebDriver driver, bool foreign)
    {
        string option = foreign ? "Extranjero" : "Nacional";
        string lowerOption = option.ToLowerInvariant();
        string textNormalized = "translate(normalize-space(.), 'ABCDEFGHIJKLMNOPQRSTUVWXYZÁÉÍÓÚÑ', 'abcdefghijklmnopqrstuvwxyzáéíóúñ')";
        string attrsNormalized = "translate(concat(@id, ' ', @name, ' ', @value, ' ', @aria-label, ' ', @title), 'ABCDEFGHIJKLMNOPQRSTUVWXYZÁÉÍÓÚÑ', 'abcdefghijklmnopqrstuvwxyzáéíóúñ')";

        var candidates = new[]
        {
            By.XPath($"//*[@role='radio' and contains({attrsNormalized}, '{lowerOption}')]"),
            By.XPath($"//input[@type='radio' and contains({attrsNormalized}, '{lowerOption}')]"),
            By.XPath($"//label[contains({textNormalized}, '{lowerOption}')]"),
            By.XPath($"//*[self::span or self::div or self::button][contains({textNormalized}, '{lowerOption}') and (@role='radio' or @role='option' or contains(@class, 'radio') or contains(@class, 'option'))]"),
            By.XPath($"//input[@type='radio' and following-sibling::*[contains({textNormalized}, '{lowerOption}')]]"),
            By.XPath($"//input[@type='radio' and preceding-sibling::*[contains({textNormalized}, '{lowerOption}')]]")
        };

        foreach (var selector in candidates)
        {
            var element = WaitVisibleElement(driver, selector, 2);
            if (TryClickElement(driver, element))
            {
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// Tries a native click first and falls back to a JavaScript click; returns false for a null
    /// element or when both clicks fail.
    /// </summary>
    private static bool TryClickElement(IWebDriver driver, IWebElement element)
    {
        if (element == null)
        {
            return false;
        }

        try
        {
            element.Click();
            return true;
        }
        catch
        {
            try
            {
                ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].click();", element);
                return true;
            }
            catch
            {
                return false;
            }
        }
    }

    /// <summary>
    /// Clears the field with Ctrl+A and Backspace, then types one digit at a time and compares the
    /// field's digits with the expected ones. The delay is 80 ms between digits on the first pass
    /// and 140 ms on the second. A stale element returns false at once; other errors move on to the
    /// next pass or the script fallback.
    /// </summary>
    private static bool TypeIdentificationRobustly(IWebDriver driver, IWebElement element, string identification)
    {
        string expected = Regex.Replace(identification ?? string.Empty, "\\D", string.Empty);

        for (int attempt = 1; attempt <= 2; attempt++)
        {
            try
            {
                element.Click();
                element.SendKeys(Keys.Control + "a");
                element.SendKeys(Keys.Backspace);
                System.Threading.Thread.Sleep(100);

                foreach (char c in expected)
                {
                    element.SendKeys(c.ToString());
                    System.Threading.Thread.Sleep(attempt == 1 ? 80 : 140);
                }

                string actual = GetElementDigits(element);
                if (actual == expected)
                {
                    return true;
                }

                Utils.TraceMonitorDebug($"LOGIN: identificación no coincide intento {attempt}. Esperado={FormatIdentificationForTrace(expected)} Leído={FormatIdentificationForTrace(actual)}");
            }
            catch (StaleElementReferenceException)
            {
                return false;
            }
            catch (Exception ex)
            {
                Utils.TraceMonitorDebug($"LOGIN: error digitando identificación intento {attempt}: {ex.Message}");
            }
        }

        // Último recurso: algunos controles enmascarados rechazan SendKeys por caracteres,
        // pero sí aceptan el valor de referencia seguido de eventos input/change.
        try
        {
            ((IJavaScriptExecutor)driver).ExecuteScript(
                "arguments[0].focus();" +
                "arguments[0].value = arguments[1];" +
                "arguments[0].dispatchEvent(new Event('input', { bubbles: true }));" +
                "arguments[0].dispatchEvent(new Event('change', { bubbles: true }));",
                element,
                expected);

            string actual = GetElementDigits(element);
            bool ok = actual == expected;
            Utils.TraceMonitorDebug($"LOGIN: identificación por script {(ok ? "correcta" : "no coincide")}. Esperado={FormatIdentificationForTrace(expected)} Leído={FormatIdentificationForTrace(actual)}");
            return ok;
        }
        catch (Exception ex)
        {
            Utils.TraceMonitorDebug("LOGIN: error digitando identificación por script: " + ex.Message);
            return false;
        }
    }

    /// <summary>
    /// Drops non-digit characters, so an input mask that adds dashes or spaces still compares equal
    /// to the plain expected digits.
    /// </summary>
    private static string GetElementDigits(IWebElement element)
    {
        string value = element.GetAttribute("value") ?? string.Empty;
        return Regex.Replace(value, "\\D", string.Empty);
    }

    /// <summary>
    /// Shows ten-digit values as 2-4-4 groups, so "0123456789" becomes "01-2345-6789"; other
    /// lengths are returned as plain digits.
    /// </summary>
    private static string FormatIdentificationForTrace(string identification)
    {
        string digits = Regex.Replace(identification ?? string.Empty, "\\D", string.Empty);
        if (digits.Length == 10)
        {
            return digits.Substring(0, 2) + "-" + digits.Substring(2, 4) + "-" + digits.Substring(6, 4);
        }

        return digits;
    }
}
