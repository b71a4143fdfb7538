/*
 * Automates the CICOC web forms in a Selenium-driven browser to register an authorization request:
 * it presses the FVA digital-signature authenticator, submits the identification for it, selects
 * the entity, searches the person (and the legal representative for a juridical person), uploads
 * the identification file, and fills the contact and credit data. All methods share the IWebDriver
 * passed in, and several write results back into the CICOCRequest (names, normalized phone,
 * Resultado and Status). The page order is enforced by the waits: entity selection leaves the
 * SeleccionarEntidad page, the search must finish before the upload, and the contact fields are
 * expected only after the upload. Most steps retry a fixed number of times and then throw a plain
 * Exception with a Spanish message; some failures first save HTML, screenshot and element dumps as
 * debug evidence. Helpers named CicocWait*, CicocExists, CicocSetValue, CicocClick and
 * CicocTryGetNotifyMessage do the actual waiting and lookups.
 */
using MonitorSUGEF.classes.Services.Gaudi;
using OpenQA.Selenium;
using OpenQA.Selenium.Support.UI;
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace MonitorSUGEF.classes;

internal partial class Utils
{
    /// <summary>
    /// Re-presses the FVA authenticator if one is on screen, and does nothing when no visible,
    /// enabled candidate exists. Any error, including a failed JavaScript click, is only logged, so
    /// callers go on with the flow either way.
    /// </summary>
    private static void CicocClickFvaAuthenticator(IWebDriver driver, string serialNumber)
    {
        try
        {
            // The element with id BotonDeAutenticar is preferred; the fvaBoton class (as div,
            // button or input) is searched only when no visible, enabled element has that id.
            var authenticatorButton = driver.FindElements(By.Id("BotonDeAutenticar"))
                                            .FirstOrDefault(x => x.Displayed && x.Enabled)
                                          ?? driver.FindElements(By.CssSelector("div.fvaBoton, button.fvaBoton, input.fvaBoton"))
                                              .FirstOrDefault(x => x.Displayed && x.Enabled);

            if (authenticatorButton == null)
            {
                return;
            }

            AddLog("CICOC Selenium V2: clic en BotonDeAutenticar/FVA.", serialNumber);
            try
            {
                // A native click can throw, for example when another element covers the button, so
                // the click is repeated through JavaScript, which ignores overlap.
                authenticatorButton.Click();
            }
            catch
            {
                ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].click();", authenticatorButton);
            }
        }
        catch (Exception ex)
        {
            AddLog("CICOC Selenium V2: no se pudo relanzar autenticador FVA: " + ex.Message, serialNumber);
        }
    }

    /// <summary>
    /// Text heuristic over the whole page source that spots a signing failure. It is true when
    /// "firmador" appears together with one of the stems (activo, ejecuci, conect, instal, no se
    /// pudo, no se logr), when any listed authentication-error phrase appears, or when "no se
    /// encuentra insertada" appears. Stems such as "ejecuci" match both "ejecución" and
    /// "ejecucion", and the error phrases are listed with and without accents. For example, a page
    /// saying "No se pudo conectar con el firmador" returns true.
    /// </summary>
    private static bool CicocPageLooksLikeFirmadorNotReady(IWebDriver driver)
    {
        try
        {
            string source = driver.PageSource ?? string.Empty;
            return (source.Contains("firmador", StringComparison.OrdinalIgnoreCase) &&
                    (source.Contains("activo", StringComparison.OrdinalIgnoreCase) ||
                     source.Contains("ejecuci", StringComparison.OrdinalIgnoreCase) ||
                     source.Contains("conect", StringComparison.OrdinalIgnoreCase) ||
                     source.Contains("instal", StringComparison.OrdinalIgnoreCase) ||
                     source.Contains("no se pudo", StringComparison.OrdinalIgnoreCase) ||
                     source.Contains("no se logr", StringComparison.OrdinalIgnoreCase))) ||
                   (source.Contains("No se logró realizar la autenticación", StringComparison.OrdinalIgnoreCase) ||
                    source.Contains("No se logro realizar la autenticacion", StringComparison.OrdinalIgnoreCase) ||
                    source.Contains("Error de autenticación", StringComparison.OrdinalIgnoreCase) ||
                    source.Contains("Error de autenticacion", StringComparison.OrdinalIgnoreCase) ||
                    source.Contains("No se pudo completar la solicitud de ingreso", StringComparison.OrdinalIgnoreCase) ||
                    source.Contains("tarjeta de firma digital", StringComparison.OrdinalIgnoreCase) ||
                    source.Contains("Agente GAUDI", StringComparison.OrdinalIgnoreCase) ||
                    source.Contains("GAUDI no se encuentra", StringComparison.OrdinalIgnoreCase)) ||
                   source.Contains("no se encuentra insertada", StringComparison.OrdinalIgnoreCase);
        }
        catch
        {
            // A driver that cannot return its page source is reported as "not this failure" rather
            // than throwing.
            return false;
        }
    }

    /// <summary>
    /// Blocks the calling thread with a modal Retry/Cancel box and returns true only for Retry, so
    /// the caller decides from this whether to run another attempt. The counter is shown as
    /// "(attempt/maxAttempts)", e.g. "(2/3)".
    /// </summary>
    private static bool CicocConfirmFvaAuthenticationRetry(string serialNumber, int attempt, int maxAttempts)
    {
        try
        {
            // The || short-circuits: in integrated mode EnsureFirmadorRunning is never called and
            // the message always says the running check was attempted.
            bool firmadorRunning = GaudiAuthorizationCoordinator.IsIntegratedModeEnabled || EnsureFirmadorRunning(false, 10);
            string message =
                "FVA/GAUDI indicó que no pudo autenticar la firma digital.\r\n\r\n" +
                (firmadorRunning
                    ? "La aplicación intentó confirmar que el Firmador BCCR está corriendo.\r\n\r\n"
                    : "La aplicación intentó iniciar el Firmador BCCR, pero no pudo confirmar que quedara activo.\r\n\r\n") +
                "Antes de reintentar, verifique que:\r\n" +
                "- La firma digital está cargada/activa.\r\n" +
                "- La tarjeta está insertada en el lector.\r\n" +
                "- El Agente GAUDI está en estado conectado.\r\n\r\n" +
                $"Presione Reintentar cuando esté listo ({attempt}/{maxAttempts}).";

            DialogResult result = MessageBox.Show(
                message,
                "Firma digital no activa",
                MessageBoxButtons.RetryCancel,
                MessageBoxIcon.Warning,
                MessageBoxDefaultButton.Button1);

            return result == DialogResult.Retry;
        }
        catch (Exception ex)
        {
            AddLog("CICOC Selenium V2: no se pudo mostrar confirmacion de reintento FVA/GAUDI: " + ex.Message, serialNumber);
            // If the dialog cannot be shown, the result leans toward retrying instead of silently
            // cancelling the authentication.
            return true;
        }
    }

    /// <summary>
    /// Ends the browser session for a driver; null is a no-op. Quit and Dispose sit in separate try
    /// blocks so that a failing Quit does not skip Dispose, and neither error reaches the caller.
    /// </summary>
    private static void CicocDisposeDriver(IWebDriver driver)
    {
        if (driver == null)
        {
            return;
        }

        try
        {
            driver.Quit();
        }
        catch
        {
        }

        try
        {
            driver.Dispose();
        }
        catch
        {
        }
    }

    /// <summary>
    /// Submits the FVA identification form with fallbacks of growing bluntness: a list of selectors
    /// with native or JavaScript clicks, a page script, and finally the Enter key. Each stage
    /// counts as successful only when an element with class fvaCodigo appears within 5 seconds.
    /// Errors inside a stage are swallowed so the next stage still runs. When every stage fails,
    /// debug evidence is saved and an exception carrying the URL and evidence path is thrown. The
    /// worst case waits about 11 × 5 + 5 + 5 seconds after the initial 700 ms.
    /// </summary>
    private static void CicocSubmitFvaAuthentication(IWebDriver driver, IWebElement identificationInput, string serialNumber)
    {
        try
        {
            ((IJavaScriptExecutor)driver).ExecuteScript(
                "arguments[0].dispatchEvent(new Event('input', { bubbles: true }));" +
                "arguments[0].dispatchEvent(new KeyboardEvent('keyup', { bubbles: true }));" +
                "arguments[0].dispatchEvent(new Event('change', { bubbles: true }));" +
                "arguments[0].dispatchEvent(new Event('blur', { bubbles: true }));",
                identificationInput);
            // After the synthetic input, keyup, change and blur events, Tab moves focus away as a
            // real user would, and the 700 ms pause lets page scripts react before any button is
            // searched.
            identificationInput.SendKeys(OpenQA.Selenium.Keys.Tab);
            Thread.Sleep(700);
        }
        catch
        {
        }

        // Ordered from the most specific match (aria-label containing "autenticarse") to generic
        // button and submit types. The generic entries come last because they can also hit
        // unrelated buttons on the page.
        By[] selectors = new[]
        {
            By.XPath("//button[contains(@aria-label,'autenticarse')]"),
            By.CssSelector("[aria-label*='autenticarse']"),
            By.CssSelector("[aria-label*='autentic']"),
            By.CssSelector("button.fvaBoton"),
            By.CssSelector("input.fvaBoton"),
            By.CssSelector("div.fvaBoton"),
            By.ClassName("fvaBoton"),
            By.CssSelector("button[type='submit']"),
            By.CssSelector("input[type='submit']"),
            By.CssSelector("button[type='button']"),
            By.CssSelector("input[type='button']")
        };

        foreach (var selector in selectors)
        {
            try
            {
                // Only the first visible, enabled match per selector is tried; hidden or disabled
                // copies are skipped.
                var authButton = driver.FindElements(selector).FirstOrDefault(x => x.Displayed && x.Enabled);
                if (authButton == null)
                {
                    continue;
                }

                AddLog("CICOC Selenium: intentando submit FVA con selector " + selector, serialNumber);
                ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].scrollIntoView({block:'center'});", authButton);
                try
                {
                    authButton.Click();
                }
                catch
                {
                    ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].click();", authButton);
                }

                // The fvaCodigo element is the sign that the page moved on to the
                // verification-code step. If it does not show up, the loop tries the next
                // selector, which may click a different button.
                if (CicocWaitUntilTrue(driver, d => CicocExists(d, By.ClassName("fvaCodigo")), 5))
                {
                    AddLog("CICOC Selenium: submit FVA aceptado.", serialNumber);
                    return;
                }
            }
            catch
            {
            }
        }

        try
        {
            AddLog("CICOC Selenium: submit FVA por script.", serialNumber);
            // The script clicks the first candidate in document order that is displayed, visible,
            // non-zero in size and not disabled. It fires mouseover, mousedown and mouseup before
            // click for handlers bound to those events. It returns up to 180 characters of that
            // element's HTML for the log, or an empty string when no candidate qualifies; the
            // 5-second wait still runs in that case.
            object? scriptClickResult = ((IJavaScriptExecutor)driver).ExecuteScript(
                "const candidates = Array.from(document.querySelectorAll(" +
                "\"button[aria-label*='autentic'], [aria-label*='autentic'], .fvaBoton, button[type='button'], input[type='button'], button[type='submit'], input[type='submit']\"));" +
                "for (const el of candidates) {" +
                "  const style = window.getComputedStyle(el);" +
                "  const rect = el.getBoundingClientRect();" +
                "  if (style.display === 'none' || style.visibility === 'hidden' || rect.width === 0 || rect.height === 0 || el.disabled) {" +
                "    continue;" +
                "  }" +
                "  el.scrollIntoView({ block: 'center' });" +
                "  el.dispatchEvent(new MouseEvent('mouseover', { bubbles: true, cancelable: true, view: window }));" +
                "  el.dispatchEvent(new MouseEvent('mousedown', { bubbles: true, cancelable: true, view: window }));" +
                "  el.dispatchEvent(new MouseEvent('mouseup', { bubbles: true, cancelable: true, view: window }));" +
                "  el.click();" +
                "  return el.outerHTML.substring(0, 180);" +
                "}" +
                "return '';");
            AddLog("CICOC Selenium: submit FVA script candidato=" + Convert.ToString(scriptClickResult), serialNumber);
            if (CicocWaitUntilTrue(driver, d => CicocExists(d, By.ClassName("fvaCodigo")), 5))
            {
                return;
            }
        }
        catch
        {
        }

        try
        {
            AddLog("CICOC Selenium: submit FVA por ENTER.", serialNumber);
            // Enter is sent to the identification field itself, relying on the form's default
            // submit behavior.
            identificationInput.SendKeys(OpenQA.Selenium.Keys.Enter);
            if (CicocWaitUntilTrue(driver, d => CicocExists(d, By.ClassName("fvaCodigo")), 5))
            {
                return;
            }
        }
        catch
        {
        }

        // The evidence path is empty when saving failed, and the exception text then ends in
        // "Evidencia=".
        string evidence = CicocCaptureDebugEvidence(driver, "fva-submit", serialNumber);
        throw new Exception($"No se pudo ejecutar el submit FVA. Url={CicocSafeCurrentUrl(driver)}. Evidencia={evidence}");
    }

    /// <summary>
    /// Writes debug files that share one base path: the page source as .html, a screenshot as .png,
    /// and a -elements.txt dump of visible interactive elements. It returns that base path without
    /// extension, or an empty string if anything outside the screenshot step fails. The timestamp
    /// only has second resolution, so two captures with the same stage and serial in the same
    /// second overwrite each other.
    /// </summary>
    private static string CicocCaptureDebugEvidence(IWebDriver driver, string stage, string serialNumber)
    {
        try
        {
            string folder;
            try
            {
                // When ValidarRuta rejects or fails on the configured report folder, the evidence
                // goes to the system temp folder instead.
                folder = ValidarRuta(ConfigurationClient.Instance.RutaReporteAlmacenamiento);
            }
            catch
            {
                folder = Path.GetTempPath();
            }

            // Each invalid file-name character becomes '_', so "AB/12" becomes "AB_12", and a null
            // serial becomes "cicoc".
            string safeSerial = string.Concat((serialNumber ?? "cicoc").Select(c => Path.GetInvalidFileNameChars().Contains(c) ? '_' : c));
            string timestamp = DateTime.Now.ToString("yyyyMMdd-HHmmss", CultureInfo.InvariantCulture);
            string basePath = Path.Combine(folder, $"cicoc-{stage}-{safeSerial}-{timestamp}");

            File.WriteAllText(basePath + ".html", driver.PageSource ?? string.Empty, Encoding.UTF8);

            // A driver without screenshot support, or a failed capture, only loses the .png; the
            // HTML is already written and the element dump still follows.
            try
            {
                ((ITakesScreenshot)driver).GetScreenshot().SaveAsFile(basePath + ".png");
            }
            catch
            {
            }

            // The script keeps only elements that are displayed, visible and non-zero in size, and
            // writes one JSON object per line with tag, id, class, type, role, aria-label, title,
            // trimmed text up to 120 characters, the disabled flag and up to 220 characters of
            // HTML. The C# "\\n" reaches JavaScript as the newline separator.
            string elements = Convert.ToString(((IJavaScriptExecutor)driver).ExecuteScript(
                "return Array.from(document.querySelectorAll('button,input,a,div[role],span[role],[aria-label],.fvaBoton,#BotonDeAutenticar'))\r\n" +
                "  .filter(el => {\r\n" +
                "    const style = window.getComputedStyle(el);\r\n" +
                "    const rect = el.getBoundingClientRect();\r\n" +
                "    return style.display !== 'none' && style.visibility !== 'hidden' && rect.width > 0 && rect.height > 0;\r\n" +
                "  })\r\n" +
                "  .map(el => ({\r\n" +
                "    tag: el.tagName,\r\n" +
                "    id: el.id || '',\r\n" +
                "    cls: el.className || '',\r\n" +
                "    type: el.getAttribute('type') || '',\r\n" +
                "    role: el.getAttribute('role') || '',\r\n" +
                "    aria: el.getAttribute('aria-label') || '',\r\n" +
                "    title: el.getAttribute('title') || '',\r\n" +
                "    text: (el.innerText || el.value || '').trim().substring(0, 120),\r\n" +
                "    disabled: !!el.disabled,\r\n" +
                "    html: el.outerHTML.substring(0, 220)\r\n" +
                "  }))\r\n" +
                "  .map(x => JSON.stringify(x))\r\n" +
                "  .join('\\n');\r\n")) ?? string.Empty;
            File.WriteAllText(basePath + "-elements.txt", elements, Encoding.UTF8);

            AddLog("CICOC Selenium: evidencia debug guardada en " + basePath, serialNumber);
            return basePath;
        }
        catch (Exception ex)
        {
            AddLog("CICOC Selenium: no se pudo guardar evidencia debug: " + ex.Message, serialNumber);
            return string.Empty;
        }
    }

    /// <summary>
    /// Turns a stage label into a file-name fragment. Invalid file-name characters and whitespace
    /// become '-', and leading and trailing dashes are trimmed. Null, blank or all-dash input gives
    /// "stage". For example " fva submit/1 " becomes "-fva-submit-1-" and then "fva-submit-1".
    /// </summary>
    private static string CicocSafeEvidenceStage(string stage)
    {
        string safeStage = string.IsNullOrWhiteSpace(stage) ? "stage" : stage;
        char[] invalidChars = Path.GetInvalidFileNameChars();
        var sb = new StringBuilder(safeStage.Length);
        foreach (char c in safeStage)
        {
            if (invalidChars.Contains(c) || char.IsWhiteSpace(c))
            {
                sb.Append('-');
            }
            else
            {
                sb.Append(c);
            }
        }

        string result = sb.ToString().Trim('-');
        return string.IsNullOrWhiteSpace(result) ? "stage" : result;
    }

    /// <summary>
    /// Keeps only the ASCII characters 0 to 9 and drops other Unicode digits as well as
    /// punctuation. For example "+506 8888-7777" becomes "50688887777"; null or empty input gives
    /// an empty string.
    /// </summary>
    private static string CicocKeepAsciiDigitsOnly(string value)
    {
        if (string.IsNullOrEmpty(value))
        {
            return string.Empty;
        }

        return new string(value.Where(c => c >= '0' && c <= '9').ToArray());
    }

    /// <summary>
    /// Polls every 500 ms until the deadline for a visible, enabled identification field. It tries
    /// the specific selector, then any text input, then any input without a type, and lastly inputs
    /// whose aria-label contains "identificaci". Lookup errors such as stale elements are kept as
    /// the inner exception of the final throw. With seconds of zero or less the loop never runs,
    /// and the method throws at once with a null inner exception.
    /// </summary>
    private static IWebElement CicocFindFvaIdentificationInput(IWebDriver driver, int seconds)
    {
        DateTime endTime = DateTime.Now.AddSeconds(seconds);
        Exception lastException = null;
        By[] selectors = new[]
        {
            CicocFvaIdentificationInputSelector(),
            By.CssSelector("input[type='text']"),
            By.CssSelector("input:not([type])")
        };

        while (DateTime.Now < endTime)
        {
            try
            {
                foreach (var selector in selectors)
                {
                    var element = driver.FindElements(selector).FirstOrDefault(x => x.Displayed && x.Enabled);
                    if (element != null)
                    {
                        return element;
                    }
                }

                foreach (var element in driver.FindElements(By.CssSelector("input[aria-label]")))
                {
                    string ariaLabel = element.GetAttribute("aria-label") ?? string.Empty;
                    if (ariaLabel.Contains("identificaci", StringComparison.OrdinalIgnoreCase) &&
                        element.Displayed &&
                        element.Enabled)
                    {
                        return element;
                    }
                }
            }
            catch (Exception ex)
            {
                lastException = ex;
            }

            Thread.Sleep(500);
        }

        throw new Exception("No se encontró el campo de identificación FVA. Url=" + CicocSafeCurrentUrl(driver), lastException);
    }

    /// <summary>
    /// Reads the URL for use in error messages: a null driver or a failing call gives an empty
    /// string, so building the message cannot replace the original error.
    /// </summary>
    private static string CicocSafeCurrentUrl(IWebDriver driver)
    {
        try
        {
            return driver?.Url ?? "";
        }
        catch
        {
            return "";
        }
    }

    /// <summary>
    /// Chooses the option whose value equals cicocId, which must exist in the Entidad list. The
    /// step counts as done once the URL no longer contains the SeleccionarEntidad path, waiting up
    /// to 15 seconds.
    /// </summary>
    private static void CicocSelectEntity(IWebDriver driver, string cicocId, string serialNumber)
    {
        AddLog("CICOC Selenium: seleccionando entidad " + cicocId, serialNumber);
        var select = new SelectElement(CicocWaitVisible(driver, By.Id("Entidad"), 15));
        select.SelectByValue(cicocId);
        // The button is found by the text "Seleccionar" inside a nested span, not by an id.
        var selectButton = CicocWaitClickable(driver, By.XPath("//button[.//span[contains(normalize-space(.),'Seleccionar')]]"), 15);
        try
        {
            selectButton.Click();
        }
        catch
        {
            ((IJavaScriptExecutor)driver).ExecuteScript("arguments[0].click();", selectButton);
        }

        CicocWaitUntil(driver, d => !d.Url.Contains("/CICOC/Usuario/SeleccionarEntidad", StringComparison.OrdinalIgnoreCase), 15);
    }

    /// <summary>
    /// Fills the identification and its type (the numeric type is written as its integer string),
    /// presses Buscar, and waits for either person fields, the legal-representative block, or a
    /// notify alert. A juridical request continues into the representative search; otherwise the
    /// three name parts are read from the value attributes of the result fields into the request.
    /// </summary>
    private static void CicocSearchPerson(IWebDriver driver, CICOCRequest request, string serialNumber)
    {
        AddLog("CICOC Selenium: buscando persona " + request.Identification, serialNumber);
        CicocSetValue(driver, By.Id("IdentificacionID"), request.Identification, 15);
        CicocSelectByValue(driver, By.Id("IdTipoPersona"), request.IdentificationType.ToString(), 15);
        AddLog("CICOC Selenium: campos de busqueda llenos. Id=" + request.Identification + ", Tipo=" + request.IdentificationType, serialNumber);
        CicocClick(driver, By.Id("btnBuscarAutorizaciones"), 15);
        AddLog("CICOC Selenium: click Buscar ejecutado", serialNumber);

        if (!CicocWaitUntilTrue(driver, d =>
            d.PageSource.Contains("nombrePersonaFisica", StringComparison.OrdinalIgnoreCase) ||
            d.PageSource.Contains("primerApellido", StringComparison.OrdinalIgnoreCase) ||
            d.PageSource.Contains("divBusquedaRepLegal", StringComparison.OrdinalIgnoreCase) ||
            CicocExists(d, By.CssSelector("div[data-notify='container']")),
            DefaultCicContentRecoverySeconds))
        {
            throw new Exception("CICOC no devolvio resultado despues de presionar Buscar.");
        }

        // Only a 1-second window is given here because the wait above has already seen the alert
        // container if one appeared.
        string notifyMessage = CicocTryGetNotifyMessage(driver, 1);
        if (!string.IsNullOrWhiteSpace(notifyMessage))
        {
            // For example, an alert containing "no existe" yields "ERR: No existe en padron
            // <serial> <version>"; any other alert text is appended after "Error buscando
            // persona". Status and Save are set before the throw, so the outcome is stored even
            // though the exception stops the flow.
            request.Resultado = notifyMessage.Contains("no existe", StringComparison.OrdinalIgnoreCase)
                ? "ERR: No existe en padron " + serialNumber + " " + ConfigurationClient.Instance.CICLONVersion
                : $"ERR: Error buscando persona {serialNumber} {ConfigurationClient.Instance.CICLONVersion}: {notifyMessage}";
            request.Status = (int)CICOCRequestState.Finalizado;
            request.Save();
            throw new Exception("CICOC devolvio alerta despues de Buscar: " + notifyMessage);
        }

        if (request.IdentificationType == (int)CICOCIdentificationType.Juridica)
        {
            CicocSearchLegalRepresentative(driver, request, serialNumber);
            return;
        }

        request.PersonName = CicocWaitVisible(driver, By.Id("nombrePersonaFisica"), 15).GetAttribute("value");
        request.PersonLastName1 = CicocWaitVisible(driver, By.Id("primerApellido"), 15).GetAttribute("value");
        request.PersonLastName2 = CicocWaitVisible(driver, By.Id("segundoApellido"), 15).GetAttribute("value");
        AddLog("CICOC Selenium: persona encontrada " + request.PersonName, serialNumber);
    }

    /// <summary>
    /// Searches the legal representative of a juridical person; a blank RepIdentification throws
    /// before the page is touched. Unlike the person search, an alert here only throws and does not
    /// change the request's Resultado or Status. The names are read from the same field ids used
    /// for a physical person.
    /// </summary>
    private static void CicocSearchLegalRepresentative(IWebDriver driver, CICOCRequest request, string serialNumber)
    {
        if (string.IsNullOrWhiteSpace(request.RepIdentification))
        {
            throw new Exception("La solicitud CICOC juridica no trae identificacion del representante legal.");
        }

        CicocSetValue(driver, By.Id("IdentificacionRepLegal"), request.RepIdentification, 15);
        CicocSelectByValue(driver, By.Id("IdTipoPersonaRepLegal"), request.RepIdentificationType.ToString(), 15);
        CicocClick(driver, By.Id("btnBuscarAutorizacionesPersonaJuridica"), 15);

        // Waits up to 5 seconds for an alert, since no other result wait runs before the name
        // fields are read.
        string notifyMessage = CicocTryGetNotifyMessage(driver, 5);
        if (!string.IsNullOrWhiteSpace(notifyMessage))
        {
            throw new Exception("Error buscando representante legal CICOC: " + notifyMessage);
        }

        request.RepName = CicocWaitVisible(driver, By.Id("nombrePersonaFisica"), 15).GetAttribute("value");
        request.RepLastName1 = CicocWaitVisible(driver, By.Id("primerApellido"), 15).GetAttribute("value");
        request.RepLastName2 = CicocWaitVisible(driver, By.Id("segundoApellido"), 15).GetAttribute("value");
        AddLog("CICOC Selenium: representante legal encontrado " + request.RepName, serialNumber);
    }

    /// <summary>
    /// Sends the file path to the first file input and allows up to four tries. Only
    /// NoSuchElementException is retried in place; any other exception, including one from the
    /// repeated person search, leaves the method.
    /// </summary>
    private static void CicocUploadIdentification(IWebDriver driver, CICOCRequest request, string filePath, string serialNumber)
    {
        AddLog("CICOC Selenium V2: subiendo identificacion", serialNumber);
        if (!File.Exists(filePath))
        {
            throw new FileNotFoundException("No existe el documento de identificacion CICOC.", filePath);
        }

        for (int attempt = 0; attempt <= 3; attempt++)
        {
            try
            {
                driver.FindElement(By.XPath("//input[@type='file']")).SendKeys(filePath);
                // The boolean from this wait is not checked: after up to 8 seconds, success is
                // decided only by whether the "No se ha podido" text is absent from the page.
                CicocWaitUntilTrue(driver, d =>
                    d.PageSource.Contains("No se ha podido", StringComparison.OrdinalIgnoreCase) ||
                    CicocExists(d, By.Id("telefonoDeudor")) ||
                    CicocExists(d, By.Id("correoElectronico")),
                    8);

                if (!driver.PageSource.Contains("No se ha podido", StringComparison.OrdinalIgnoreCase))
                {
                    AddLog("CICOC Selenium V2: archivo de identificacion subido.", serialNumber);
                    return;
                }

                try
                {
                    // FindElement throws instead of returning null when no close button exists,
                    // and that case is swallowed so the reload still happens.
                    driver.FindElement(By.ClassName("close"))?.Click();
                }
                catch
                {
                }

                // The reload drops the person already searched for, so the person is searched
                // again before the upload field is retried.
                driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CICOC/Autorizaciones/IncluirNuevaAutorizacion");
                // The form is ready again once either search field is visible, within 10 seconds.
                CicocWaitAnyVisible(driver, 10, By.Id("IdentificacionID"), By.Id("IdTipoPersona"));
                CicocSearchPerson(driver, request, serialNumber);
            }
            catch (NoSuchElementException)
            {
                AddLog("CICOC Selenium V2: campo de archivo identificacion no encontrado.", serialNumber);
                Thread.Sleep(500);
            }
        }

        // Reached when all four tries ended in a rejection or a missing file input.
        throw new Exception("CICOC no acepto el documento de identificacion.");
    }

    /// <summary>
    /// Fills the form in three phases, each retried with a 500 ms pause: contact (up to six tries),
    /// credit (up to six tries), and the first-step Siguiente button (up to five tries). Only
    /// NoSuchElementException and WebDriverTimeoutException are retried. Any other exception,
    /// including the validation failure thrown below, leaves the method at once.
    /// </summary>
    private static void CicocFillCreditData(IWebDriver driver, CICOCRequest request, string serialNumber)
    {
        AddLog("CICOC Selenium V2: completando contacto y credito", serialNumber);
        bool contactOk = false;
        for (int attempt = 0; attempt <= 5; attempt++)
        {
            try
            {
                // Each field wait allows up to 10 seconds, so one contact try can take about 20
                // seconds.
                var wait = new WebDriverWait(driver, TimeSpan.FromSeconds(10));
                wait.Until(SeleniumExtras.WaitHelpers.ExpectedConditions.ElementIsVisible(By.Id("telefonoDeudor")));
                var phone = driver.FindElement(By.Id("telefonoDeudor"));
                // The normalized phone is written back into the request. Because normalizing twice
                // gives the same result, a retry types the same digits again.
                request.RequesterCellPhone = CicocKeepAsciiDigitsOnly(request.RequesterCellPhone);
                phone.Clear();
                phone.SendKeys(request.RequesterCellPhone);

                wait.Until(SeleniumExtras.WaitHelpers.ExpectedConditions.ElementIsVisible(By.Id("correoElectronico")));
                var email = driver.FindElement(By.Id("correoElectronico"));
                email.Clear();
                email.SendKeys(request.RequesterEmail);
                AddLog("CICOC Selenium V2: contacto completado.", serialNumber);
                contactOk = true;
                break;
            }
            catch (NoSuchElementException)
            {
                AddLog("CICOC Selenium V2: campos de contacto no encontrados.", serialNumber);
                Thread.Sleep(500);
            }
            catch (WebDriverTimeoutException)
            {
                AddLog("CICOC Selenium V2: timeout esperando campos de contacto.", serialNumber);
                Thread.Sleep(500);
            }
        }

        if (!contactOk)
        {
            throw new Exception("CICOC no mostro los campos de contacto despues de subir identificacion.");
        }

        bool creditOk = false;
        for (int attempt = 0; attempt <= 5; attempt++)
        {
            try
            {
                // The credit type and currency are chosen by the integer value of their options,
                // written as a string.
                CicocSelectByValue(driver, By.Id("IdTipoCredito"), request.CreditType.ToString(), 10);
                CicocSelectByValue(driver, By.Id("IdTipoMoneda"), request.Currency.ToString(), 10);

                var amount = driver.FindElement(By.Id("montoCredito"));
                amount.Clear();
                // Amount and rates are typed with InvariantCulture, keeping their decimals with a
                // '.' separator and no grouping. For example 1500000.75 is typed as "1500000.75"
                // and a rate of 12.5 as "12.5".
                amount.SendKeys(request.Amount.ToString(CultureInfo.InvariantCulture));

                var effective = driver.FindElement(By.Id("tasaEfectiva"));
                effective.Clear();
                effective.SendKeys(request.EffectiveRate.ToString(CultureInfo.InvariantCulture));

                var nominal = driver.FindElement(By.Id("tasaNominal"));
                nominal.Clear();
                nominal.SendKeys(request.NominalRate.ToString(CultureInfo.InvariantCulture));

                var periods = driver.FindElement(By.Id("plazoEnMeses"));
                periods.Clear();
                // Periods is written with no decimal places, so a value of 36 is typed as "36".
                periods.SendKeys(request.Periods.ToString("F0", CultureInfo.InvariantCulture));
                creditOk = true;
                AddLog("CICOC Selenium V2: datos de credito completados.", serialNumber);
                break;
            }
            catch (NoSuchElementException ex)
            {
                AddLog("CICOC Selenium V2: datos de credito incompletos: " + ex.Message, serialNumber);
                Thread.Sleep(500);
            }
            catch (WebDriverTimeoutException ex)
            {
                AddLog("CICOC Selenium V2: timeout completando datos de credito: " + ex.Message, serialNumber);
                Thread.Sleep(500);
            }
        }

        if (!creditOk)
        {
            throw new Exception("CICOC no mostro los campos de credito.");
        }

        for (int attempt = 0; attempt < 5; attempt++)
        {
            try
            {
                // The button is matched by its exact onclick attribute, so a different handler
                // text on the page makes it not found.
                driver.FindElement(By.XPath("//button[@onclick='ValidarPrimerPaso()']")).Click();
                AddLog("CICOC Selenium V2: clic Siguiente primer paso.", serialNumber);
                // A validation alert within 1 second means the page refused the data. Evidence is
                // saved and the request values are logged and included in the exception.
                string notifyMessage = CicocTryGetNotifyMessage(driver, 1);
                if (!string.IsNullOrWhiteSpace(notifyMessage))
                {
                    string evidence = CicocCaptureDebugEvidence(driver, "validacion-datos-credito", serialNumber);
                    string requestData =
                        $"TipoCredito={request.CreditType}, Moneda={request.Currency}, Monto={request.Amount}, " +
                        $"TasaEfectiva={request.EffectiveRate}, TasaNominal={request.NominalRate}, Plazo={request.Periods}, " +
                        $"TipoId={request.IdentificationType}, Id={request.Identification}";
                    AddLog("CICOC Selenium V2: validacion de datos fallo. " + requestData + ". Alerta=" + notifyMessage + ". Evidencia=" + evidence, serialNumber);
                    throw new Exception("Error en validacion de datos CICOC: " + notifyMessage + ". " + requestData + ". Evidencia=" + evidence);
                }

                // Returning without an alert is taken as success; this method does not check that
                // the page actually moved to the next form.
                return;
            }
            catch (NoSuchElementException)
            {
                AddLog("CICOC Selenium V2: boton Siguiente primer paso no encontrado.", serialNumber);
                Thread.Sleep(500);
            }
        }

        throw new Exception("CICOC no avanzo al formulario de autorizacion despues de completar credito.");
    }
}
