/*
 * Drives the credit-report authorization flow for one request against the remote CICOC site: it
 * reads the person's or representative's names from the fetched pages, builds the identity and
 * signed-authorization PDFs, and submits them step by step through CicocHttpProcessor. The
 * verification code is then handed to an external signer. After the signing succeeds, the returned
 * report is stored, billed and mailed. The PDFs must exist on the request, and be written to the
 * storage folder, before submission and mailing can use them. The same partial class also holds
 * the trace callbacks and an SUGEF throttle that tracks an hourly request count and a remote block
 * time under one lock.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Threading;
using System.Web;
using MonitorSUGEF.classes.Services.Gaudi;
using ImageProcessor;
using Newtonsoft.Json;
using CAPSize = System.Drawing.Size;

namespace MonitorSUGEF.classes
{
    partial class Utils
    {
        /// <summary>
        /// True only when ValidarHtmlErrores accepts the page and it also contains at least one of
        /// the three person-form markers; the marker checks are skipped when the first test fails.
        /// </summary>
        private static bool ValidarBusquedaPersonaCicoc(string pagina)
        {
            return ValidarHtmlErrores(pagina)
            && (pagina.Contains("nombrePersonaFisica") || pagina.Contains("primerApellido") || pagina.Contains("ContenedorInformacionIncluir"));
        }

        /// <summary>
        /// A plain substring test with no JSON parsing: the text must contain "Ok":true followed
        /// directly by a closing brace. {"Datos":1,"Ok":true} passes, but {"Ok":true,"Datos":1} and
        /// {"Ok": true} do not, and null or empty input is rejected.
        /// </summary>
        public static bool ValidarJsonErrores(string res)
        {
            return !string.IsNullOrEmpty(res) && res.Contains("\"Ok\":true}");
        }

        /// <summary>
        /// Fills the name fields of the request from hidden inputs on the processor's pages, so it
        /// must run after the processor has loaded them. For a juridical request it first sends the
        /// company id, id type and representative id. It then fills the Rep* fields; otherwise it
        /// fills PersonName and both surnames.
        /// </summary>
        private static void SaveCicocPersonValues(CicocHttpProcessor processor, CICOCRequest cicocRequest, string pSerialNumber)
        {
            if (cicocRequest.IdentificationType == (int)IdentificationType.PersonaJuridica)
            {
                // Runs before the pages are parsed below, so for a juridical request the inputs
                // read afterwards reflect the page state after this call.
                processor.SendIdNumberAndIdTypeJuridicia(cicocRequest.Identification, cicocRequest.IdentificationType, cicocRequest.RepIdentification);
            }

            // Both pages are parsed for every request, but each branch below reads only one of the
            // two input lists.
            var inputsPerson = MyHttpUtility4.GetInputs(processor.ConsultAndAutorizationPage);
            var inputsOferente = MyHttpUtility4.GetInputs(processor.ConsultAndAutorizationJuridiciaPage);

            AddLog("Obtiene datos de persona CICOC " + cicocRequest.RequestID, pSerialNumber);
            if (cicocRequest.IdentificationType != (int)IdentificationType.PersonaJuridica)
            {
                // A missing input gives an empty string rather than null, and HtmlDecode turns
                // entities such as &aacute; back into characters.
                var nombre = HttpUtility.HtmlDecode(inputsPerson.FirstOrDefault(x => x.Name == "nombrePersonaFisica")?.Value ?? "");
                var apellido1 = HttpUtility.HtmlDecode(inputsPerson.FirstOrDefault(x => x.Name == "primerApellido")?.Value ?? "");
                var apellido2 = HttpUtility.HtmlDecode(inputsPerson.FirstOrDefault(x => x.Name == "segundoApellido")?.Value ?? "");
                // Surnames come first: name "Ana", surnames "Mora" and "Solis" give "Mora Solis
                // Ana"; an empty second surname leaves a double space, as in "Mora  Ana".
                cicocRequest.PersonName = apellido1 + " " + apellido2 + " " + nombre;
                cicocRequest.PersonLastName1 = apellido1;
                cicocRequest.PersonLastName2 = apellido2;
            }
            else
            {
                cicocRequest.RepName = HttpUtility.HtmlDecode(inputsOferente.FirstOrDefault(x => x.Name == "nombrePersonaFisica")?.Value ?? "");
                cicocRequest.RepLastName1 = HttpUtility.HtmlDecode(inputsOferente.FirstOrDefault(x => x.Name == "primerApellido")?.Value ?? "");
                cicocRequest.RepLastName2 = HttpUtility.HtmlDecode(inputsOferente.FirstOrDefault(x => x.Name == "segundoApellido")?.Value ?? "");
                cicocRequest.PersonName = HttpUtility.HtmlDecode(inputsOferente.FirstOrDefault(x => x.Name == "")?.Value ?? cicocRequest.PersonName);
            }
        }

        /// <summary>
        /// Builds the identity PDF from the front and back photos at most once, returning at once
        /// when IdentificationDocument is already set. A missing photo marks the request
        /// DataWithErrors, saves it and returns without a document, so callers must check
        /// IdentificationDocument. An exception from ResizeCicocImage propagates out of this
        /// method.
        /// </summary>
        private static CICOCRequest GeneraDocumentoIdentificacionCicoc(CICOCRequest cicocRequest, string pSerialNumber)
        {
            if (cicocRequest.IdentificationDocument != null)
            {
                return cicocRequest;
            }
            // A byte limit on the two encoded photos together, not on each photo.
            const int MaxFileSize = 1500000;
            var frente = cicocRequest.IdDocumentFront;
            var posterior = cicocRequest.IdDocumentBack;
            if (frente == null || posterior == null)
            {
                cicocRequest.Resultado = "Err:Alguna foto está corrupta";
                cicocRequest.Status = (int)RequestStatus.DataWithErrors;
                cicocRequest.Save();
                return cicocRequest;
            }
            // Every pass shrinks both photos, even if only one is large. For example, 1,200,000 +
            // 900,000 = 2,100,000 bytes exceeds the limit, so both are resized. Each pass cuts the
            // pixel area to 64%, but the new byte size depends on the re-encoding, so the number
            // of passes varies.
            while (frente.Length + posterior.Length > MaxFileSize)
            {
                frente = ResizeCicocImage(frente, cicocRequest, "frente");
                posterior = ResizeCicocImage(posterior, cicocRequest, "reverso");
            }
            // Both sides are combined into one document first, and that result is converted to
            // PDF.
            cicocRequest.IdentificationDocument = CreatePDF(CreateDocumentoIdentificacion(frente, posterior));
            AddLog("Documento de Identificación CICOC creado " + cicocRequest.RequestID, pSerialNumber);
            return cicocRequest;
        }

        /// <summary>
        /// Returns a copy of the image scaled to 80% in each dimension, truncated to whole pixels:
        /// 1000x750 becomes 800x600, and 1001 wide becomes 800. If loading or saving fails, it
        /// marks the request DataWithErrors, saves it, resends it with a message asking the user to
        /// complete it again, and then throws. The thrown exception names the side and keeps the
        /// original as its inner exception.
        /// </summary>
        private static byte[] ResizeCicocImage(byte[] source, CICOCRequest request, string side)
        {
            using var frenteStream = new MemoryStream(source);
            using var temporalStream = new MemoryStream();
            using (var t = new ImageFactory(true))
            {
                try
                {
                    t.Load(frenteStream);
                    t.Resize(new CAPSize((int)(t.Image.Width * 0.8), (int)(t.Image.Height * 0.8)))
                      .Save(temporalStream);
                    return temporalStream.ToArray();
                }
                catch (Exception ex)
                {
                    request.Resultado = "Err:Alguna foto está corrupta";
                    request.Status = (int)RequestStatus.DataWithErrors;
                    request.Save();
                    request.ReSendRequest("Alguna de las fotos está corrupta o no se guardó correctamente. Se va a reiniciar la solicitud, por favor complétela nuevamente.");
                    throw new Exception("La foto del " + side + " del documento de identidad está corrupta.", ex);
                }
            }
        }

        /// <summary>
        /// Builds the signed authorization PDF only when SignedDocument is still null, so repeated
        /// calls keep the first document. The HTML is built from the credit-seeker's data, the
        /// offerer's id, type and name, and the stored signature image.
        /// </summary>
        private static CICOCRequest GeneraDocumentoAutorizacionCicoc(CICOCRequest cicocRequest, string cicocId, string cicocTipo, string cicocNombre, string pSerialNumber)
        {
            if (cicocRequest.SignedDocument != null)
            {
                return cicocRequest;
            }
            var declaracionHtml = CreateDeclaracionJuradaCicoc(cicocId, cicocTipo, cicocNombre, cicocRequest, cicocRequest.Signature);
            cicocRequest.SignedDocument = CreatePDF(declaracionHtml);
            AddLog("Documento de autorización CICOC creado " + cicocRequest.RequestID, pSerialNumber);
            return cicocRequest;
        }

        /// <summary>
        /// Returns the HTML of the signed declaration. For a juridical request the signer shown is
        /// the legal representative, with the representative's id type and number, and a further
        /// paragraph names the company and its id. Otherwise the signer is the person on the
        /// request. Field values are inserted into the markup as they are.
        /// </summary>
        private static string CreateDeclaracionJuradaCicoc(string idoferente, string tipooferente, string nameoferente, CICOCRequest request, byte[] firma)
        {
            // PersonName already holds surnames before the given name (see SaveCicocPersonValues),
            // while the representative's name is built given name first.
            var names = request.IdentificationType == (int)IdentificationType.PersonaJuridica ? request.RepName + " " + request.RepLastName1 + " " + request.RepLastName2 : request.PersonName;
            var tipo = request.IdentificationType == (int)IdentificationType.PersonaJuridica ? request.IdentificationTypeName(request.RepIdentificationType) : request.IdentificationTypeName();
            var identification = request.IdentificationType == (int)IdentificationType.PersonaJuridica ? request.RepIdentification : request.Identification;

            var html = new System.Text.StringBuilder();
            html.Append("<html><body>");
            // Uses the local clock, so the date printed is the machine's current day in
            // day/month/year form.
            html.Append(DateTime.Now.ToString("dd/MM/yyyy"));
            html.Append("<br><br><div class=\"card-body\" style=\"margin-top:100px;margin-bottom:100px;margin-right:150px;margin-left:80px;\">");
            html.Append("<h3 style=\"text-align:center;\">AUTORIZACIÓN A OFERENTE CREDITICIO PARA OBTENER INFORMACIÓN CREDITICIA DEL CIC</h3>");
            html.Append("<p>Yo: <strong>" + names + "</strong>, tipo de persona <strong>" + tipo + "</strong>, documento de identidad <strong>" + identification + "</strong>, autorizo a la Superintendencia General de Entidades Financieras para que proporcione al oferente de crédito <strong>" + nameoferente + "</strong>, tipo de persona <strong>" + tipooferente + "</strong>, con número de identidad <strong>" + idoferente + "</strong>, por única vez, la información crediticia correspondiente.</p>");
            if (request.IdentificationType == (int)IdentificationType.PersonaJuridica)
            {
                html.Append("<p>La autorización corresponde a la persona jurídica <strong>" + request.PersonName + "</strong>, identificación <strong>" + request.Identification + "</strong>.</p>");
            }
            html.Append("<p><strong>Condiciones del Crédito:</strong></p>");
            html.Append("<table><tbody>");
            // These ToString calls use the current thread culture, so decimal separators in amount
            // and rates follow the machine's settings.
            html.Append("<tr><td>Monto:</td><td>" + request.Amount.ToString() + "</td></tr>");
            html.Append("<tr><td>Tipo de Moneda:</td><td>" + request.CurrencyName() + "</td></tr>");
            html.Append("<tr><td>Tipo de Crédito:</td><td>" + request.CreditTypeName() + "</td></tr>");
            html.Append("<tr><td>Tasa de Interés Efectiva:</td><td>" + request.EffectiveRate.ToString() + "%</td></tr>");
            html.Append("<tr><td>Tasa de Interés Nominal:</td><td>" + request.NominalRate.ToString() + "%</td></tr>");
            html.Append("<tr><td>Plazo en Meses:</td><td>" + request.Periods.ToString() + "</td></tr>");
            html.Append("</tbody></table>");
            // The signature bytes are embedded as a base64 data URI labelled JPEG; a null
            // signature makes Convert.ToBase64String throw ArgumentNullException.
            html.Append("<p style=\"text-align:center;\"><image src=\"data:image/jpeg;base64," + Convert.ToBase64String(firma) + "\" style=\"height:100px;\"></p>");
            html.Append("<p style=\"border-top:solid;width:240px;text-align:center;margin:auto;\">Firma solicitante del crédito</p>");
            html.Append("</div></body></html>");
            return html.ToString();
        }
        /// <summary>
        /// Writes the request's PDFs to the configured storage folder, with file names built from
        /// the identification number and a suffix. Existing files for the same identification are
        /// overwritten. It does nothing when no folder is configured. SaveCicocReport later
        /// attaches -identificacion.pdf and -declaracion.pdf from this same folder, so this must
        /// run first for those attachments to exist.
        /// </summary>
        private static void GuardarArchivosCicoc(CICOCRequest cicocRequest, string pSerialNumber)
        {
            const string declaracion = "-declaracion.pdf";
            const string autorizacion = "-autorizacion.pdf";
            const string identificacion = "-identificacion.pdf";
            // ValidarRuta returns an empty string for a blank setting and otherwise creates the
            // folder if needed.
            var rutaArchivos = ValidarRuta(ConfigurationClient.Instance.RutaReporteAlmacenamiento);
            if (string.IsNullOrWhiteSpace(rutaArchivos))
            {
                return;
            }
            File.WriteAllBytes(Path.Combine(rutaArchivos, cicocRequest.Identification + declaracion), cicocRequest.SignedDocument);
            File.WriteAllBytes(Path.Combine(rutaArchivos, cicocRequest.Identification + autorizacion), cicocRequest.SignedDocument);
            File.WriteAllBytes(Path.Combine(rutaArchivos, cicocRequest.Identification + identificacion), cicocRequest.IdentificationDocument);
            AddLog("Archivos CICOC base guardados " + cicocRequest.RequestID, pSerialNumber);
        }

        /// <summary>
        /// Runs the remote authorization steps in a fixed order, and each step needs values
        /// returned by the earlier ones. If a step's response fails its check, that raw response is
        /// returned at once and later steps are skipped. Only a full run returns the credit report
        /// from GetCreditReport. The file names built here must match those written by
        /// GuardarArchivosCicoc.
        /// </summary>
        private static string SubmitCicocDocuments(CICOCRequest cicocRequest, CicocHttpProcessor processor, string pSerialNumber, string pPinValue)
        {
            var declaracion = cicocRequest.Identification + "-declaracion.pdf";
            var identificacion = cicocRequest.Identification + "-identificacion.pdf";

            // The async upload is waited on synchronously, so the calling thread blocks until the
            // server answers. Document type code "1" marks the identity document.
            var res = processor.UploadIdDocument(cicocRequest.IdentificationDocument, identificacion, "1").GetAwaiter().GetResult();
            if (!ValidarJsonErrores(res)) { return res; }
            // The server's number for the uploaded identity file; the first-step form and the
            // signing form refer to the file by this value.
            var consecutivoIdentificacion = ReadJsonNumberValue(res, "Consecutivo");
            var consecutivoPersoneria = "";
            if (cicocRequest.IdentificationType == (int)IdentificationType.PersonaJuridica)
            {
                // Juridical requests also upload the company's legal-standing document with type
                // code "3"; its number is sent in the form's second document slot.
                res = processor.UploadIdDocument(cicocRequest.PersoneriaJuridica, "PersoneriaJuridica.pdf", "3").GetAwaiter().GetResult();
                if (!ValidarJsonErrores(res)) { return res; }
                consecutivoPersoneria = ReadJsonNumberValue(res, "Consecutivo");
            }

            // One form object is built here and reused by every later step, so all steps send the
            // same credit conditions and document list.
            var form = BuildCicocForm(cicocRequest, consecutivoIdentificacion, identificacion);
            CicocHttpProcessor.ValidateFirstStepFormJuridiciaAditional juridiciaForm = null;
            if (cicocRequest.IdentificationType != (int)IdentificationType.PersonaJuridica)
            {
                res = processor.ValidateFirstStep(form);
            }
            else
            {
                juridiciaForm = new CicocHttpProcessor.ValidateFirstStepFormJuridiciaAditional
                {
                    Documentos_1_Consecutivo = consecutivoPersoneria,
                    Documentos_1_NombreArchivo = "PersoneriaJuridica.pdf",
                    Documentos_1_TipoDocumentoAutorizacion_Codigo = "3"
                };
                res = processor.ValidateFirstStepJuridicia(form, juridiciaForm);
            }
            if (!ValidarJsonErrores(res)) { return res; }

            res = cicocRequest.IdentificationType != (int)IdentificationType.PersonaJuridica ? processor.GetAuthorizationForm(form) : processor.GetAuthorizationFormJurdicia(form, juridiciaForm);
            // This step returns an HTML page, so success is judged by its title text rather than
            // by the JSON Ok flag.
            if (!res.Contains("Formulario de Autorización")) { return res; }

            res = processor.UploadDeclarationDocument(cicocRequest.SignedDocument, declaracion).GetAwaiter().GetResult();
            if (!ValidarJsonErrores(res)) { return res; }
            var consecutivoDeclaracion = ReadJsonNumberValue(res, "Consecutivo");

            res = cicocRequest.IdentificationType != (int)IdentificationType.PersonaJuridica ? processor.SaveAuthorizationToSign(form) : processor.SaveAuthorizationToSignJuridicia(form, juridiciaForm);
            if (!ValidarJsonErrores(res)) { return res; }
            // NumeroAutorizacion is read as a quoted string and CodigoConsecutivo as a bare value;
            // both feed the affidavit check and the signature request.
            var numeroAutorizacion = ReadJsonStringValue(res, "NumeroAutorizacion");
            var codigoConsecutivo = ReadJsonNumberValue(res, "CodigoConsecutivo");

            res = processor.ObtainAffidavit(form);
            if (!res.Contains("Declaración Jurada")) { return res; }

            res = processor.ValidateInformationAuthorizationForAffidavit(codigoConsecutivo);
            if (!ValidarJsonErrores(res)) { return res; }

            res = processor.RequestTheSignature(codigoConsecutivo, numeroAutorizacion).GetAwaiter().GetResult();
            // The verification code returned here is what the external signer must receive in the
            // next step.
            if (!res.Contains("CodigoDeVerificacion")) { return res; }
            var signature = ReadJsonStringValue(res, "CodigoDeVerificacion");

            AddLog("Iniciando proceso de firma CICOC " + cicocRequest.RequestID, pSerialNumber);
            // In integrated mode the code is published through GaudiAuthorizationCoordinator,
            // waiting at most 20 seconds. A timeout or a false result returns the signature
            // response and stops the flow. A faulted task makes Wait throw.
            if (GaudiAuthorizationCoordinator.IsIntegratedModeEnabled)
            {
                var publishTask = GaudiAuthorizationCoordinator.PublishAuthorizationCode(signature, "firma CICOC HTTP");
                if (!publishTask.Wait(TimeSpan.FromSeconds(20)) || !publishTask.Result)
                {
                    return res;
                }
            }
            else
            {
                // File mode: all earlier .txt files in the folder are deleted, then a file named
                // after the verification code is written with the PIN as UTF-8. The flow waits for
                // that file to disappear and treats its removal as a finished signature.
                var rutaCodigoFirma = ValidarRuta(ConfigurationClient.Instance.RutaCodigoAutorizacion);
                foreach (var oldFile in Directory.GetFiles(rutaCodigoFirma, "*.txt"))
                {
                    File.Delete(oldFile);
                }
                var firmaTxt = Path.Combine(rutaCodigoFirma, signature + ".txt");
                File.WriteAllText(firmaTxt, pPinValue, System.Text.Encoding.UTF8);

                // The counter starts at 10 and is tested after each one-second sleep, so the loop
                // sleeps at most 11 times, about 11 seconds. ResetFirmador runs once, during the
                // sixth sleep-and-check pass, when the counter reads 5.
                var waitCounter = 10;
                do
                {
                    Thread.Sleep(1000);
                    if (waitCounter == 5)
                    {
                        ResetFirmador();
                    }
                }
                while (waitCounter-- > 0 && File.Exists(firmaTxt));

                // If the file is still present after the wait, the signing did not complete and
                // the last signature response is returned.
                if (File.Exists(firmaTxt))
                {
                    return res;
                }
            }

            // The arguments line up with the parameters as authorization number, identity file
            // name, identity file number, declaration file name and declaration file number.
            var signingForm = BuildSuccessfulSigningForm(cicocRequest, numeroAutorizacion, identificacion, consecutivoIdentificacion, declaracion, consecutivoDeclaracion);
            res = processor.SuccessfulSigning(signingForm);
            // A looser check than ValidarJsonErrores: "Ok":true may appear anywhere in the
            // response, not only just before the closing brace.
            if (!res.Contains("\"Ok\":true"))
            {
                return res;
            }
            return processor.GetCreditReport(signingForm);
        }

        /// <summary>
        /// Maps the request onto the first-step form. The person class is "F" for Fisica,
        /// Extranjero and LFisicaActEconomica, and "J" for every other identification type.
        /// Document slot 0 is always the identity file with type code "1". The type name is sent
        /// with a trailing space, and numbers follow the current culture's formatting.
        /// </summary>
        private static CicocHttpProcessor.ValidateFirstStepForm BuildCicocForm(CICOCRequest request, string identityFileId, string fileNameId)
        {
            var tipoPersonaClase = request.IdentificationType == (int)IdentificationType.Fisica || request.IdentificationType == (int)IdentificationType.Extranjero || request.IdentificationType == (int)IdentificationType.LFisicaActEconomica ? "F" : "J";
            return new CicocHttpProcessor.ValidateFirstStepForm
            {
                CondicionesCreditoAutorizacion_Monto = request.Amount.ToString(),
                CondicionesCreditoAutorizacion_PlazoEnMeses = request.Periods.ToString(),
                CondicionesCreditoAutorizacion_TasaInteresEfectiva = request.EffectiveRate.ToString(),
                CondicionesCreditoAutorizacion_TasaNominal = request.NominalRate.ToString(),
                CondicionesCreditoAutorizacion_TipoCredito_Codigo = request.CreditType.ToString(),
                CondicionesCreditoAutorizacion_TipoCredito_Descripcion = request.CreditTypeName(),
                CondicionesCreditoAutorizacion_TipoMoneda_Codigo = request.Currency.ToString(),
                CondicionesCreditoAutorizacion_TipoMoneda_Descripcion = request.CurrencyName(),
                CorreoElectronico = request.RequesterEmail,
                DatosPersonaFisica_Nombre = request.PersonName,
                DatosPersonaFisica_PrimerApellido = request.PersonLastName1,
                DatosPersonaFisica_SegundoApellido = request.PersonLastName2,
                Documentos_0_Consecutivo = identityFileId,
                Documentos_0_NombreArchivo = fileNameId,
                Documentos_0_TipoDocumentoAutorizacion_Codigo = "1",
                Telefono = request.RequesterCellPhone,
                TipoPersona_Clase = tipoPersonaClase,
                TipoPersona_Codigo = request.IdentificationType.ToString(),
                TipoPersona_Nombre = request.IdentificationTypeName() + " ",
                DatosPersonaFisica_IdentificacionPrincipal_Codigo = request.Identification,
                DatosPersonaFisica_IdentificacionPrincipal_TipoPersona_Clase = tipoPersonaClase,
                DatosPersonaFisica_IdentificacionPrincipal_TipoPersona_Codigo = request.IdentificationType.ToString(),
                DatosPersonaFisica_IdentificacionPrincipal_TipoPersona_Nombre = request.IdentificationTypeName() + " "
            };
        }

        /// <summary>
        /// Maps the request onto the signing-completion form. Slot 0 is the identity file (code
        /// "1"), slot 1 is the declaration (code "2"), and EstadoFirma is fixed at "2". For class
        /// "F" the representative fields are sent as "" and "0"; otherwise the representative's id
        /// and id type are sent. The type name is padded with a space on both sides.
        /// </summary>
        private static CicocHttpProcessor.SuccessfulSigningForm BuildSuccessfulSigningForm(CICOCRequest request, string applicationId, string fileNameId, string identityFileId, string fileNameDeclaration, string declarationFileId)
        {
            var tipoPersonaClase = request.IdentificationType == (int)IdentificationType.Fisica || request.IdentificationType == (int)IdentificationType.Extranjero || request.IdentificationType == (int)IdentificationType.LFisicaActEconomica ? "F" : "J";
            return new CicocHttpProcessor.SuccessfulSigningForm
            {
                NumeroAutorizacion = applicationId,
                ListaDocumentos_0_TipoDocumentoAutorizacion_Codigo = "1",
                ListaDocumentos_0_NombreArchivo = fileNameId,
                ListaDocumentos_0_Consecutivo = identityFileId,
                ListaDocumentos_1_Consecutivo = declarationFileId,
                ListaDocumentos_1_NombreArchivo = fileNameDeclaration,
                ListaDocumentos_1_TipoDocumentoAutorizacion_Codigo = "2",
                CorreoElectronico = request.RequesterEmail,
                EstadoFirma = "2",
                MontoCredito = request.Amount.ToString(),
                PadronPersona = request.Identification,
                PlazoEnMeses = request.Periods.ToString(),
                TasaInteresEfectiva = request.EffectiveRate.ToString(),
                TasaNominal = request.NominalRate.ToString(),
                Telefono = request.RequesterCellPhone,
                TipoCredito_Codigo = request.CreditType.ToString(),
                TipoCredito_Descripcion = request.CreditTypeName(),
                TipoMoneda_Codigo = request.Currency.ToString(),
                TipoMoneda_Descripcion = request.CurrencyName(),
                TipoPersona_Nombre = " " + request.IdentificationTypeName() + " ",
                TipoPersona_Codigo = request.IdentificationType.ToString(),
                TipoPersona_Clase = tipoPersonaClase,
                PadronPersonaRepresentanteLegal = tipoPersonaClase == "F" ? "" : request.RepIdentification,
                TipoPersonaRepresentanteLegal_Codigo = tipoPersonaClase == "F" ? "0" : request.RepIdentificationType.ToString()
            };
        }

        /// <summary>
        /// Parses the report JSON, builds a Reporte from its Datos field and keeps the raw report
        /// text on the request. It then records a billing entry and, when a storage folder is set,
        /// writes the report as HTML and PDF and mails the files. Any exception, such as a
        /// non-numeric codigoCliente in long.Parse, is logged and gives false. Billing is recorded
        /// before the file writes, so a later failure returns false after the billing entry exists.
        /// </summary>
        private static bool SaveCicocReport(CICOCRequest cicocRequest, string res, string pSerialNumber, long internalCustomerId, string codigoCliente)
        {
            try
            {
                dynamic jsonReporte = JsonConvert.DeserializeObject(res);
                string datos = jsonReporte.Datos;
                var reporte = new Reporte(datos, pSerialNumber, long.Parse(codigoCliente), cicocRequest.SignedDocument, ParsingMethod.CICOC, cicocRequest.RequestID.ToString());
                cicocRequest.ContenidoReporte = reporte.ReporteRaw;
                AddFacturacion(internalCustomerId, cicocRequest.Identification, cicocRequest.IdentificationType, cicocRequest.RequestID.ToString(), pSerialNumber, (int)ServiceType.ReporteCICOC);
                var rutaArchivos = ValidarRuta(ConfigurationClient.Instance.RutaReporteAlmacenamiento);
                if (!string.IsNullOrWhiteSpace(rutaArchivos))
                {
                    var reporteRutaHtml = Path.Combine(rutaArchivos, cicocRequest.Identification + "-reporte.html");
                    var reporteRutaPdf = Path.Combine(rutaArchivos, cicocRequest.Identification + "-reporte.pdf");
                    File.WriteAllText(reporteRutaHtml, cicocRequest.ContenidoReporte);
                    File.WriteAllBytes(reporteRutaPdf, CreatePDF(cicocRequest.ContenidoReporte));
                    // SMTP send errors are caught inside SendReportsByMail and do not change the
                    // return value; errors raised while building addresses there reach the catch
                    // below.
                    SendReportsByMail(cicocRequest.UserEmail, cicocRequest.Identification, Path.Combine(rutaArchivos, cicocRequest.Identification + "-identificacion.pdf"), Path.Combine(rutaArchivos, cicocRequest.Identification + "-declaracion.pdf"), reporteRutaHtml, reporteRutaPdf);
                }
                return true;
            }
            catch (Exception ex)
            {
                AddLog("Error guardando reporte CICOC " + cicocRequest.RequestID + ": " + ex.Message, pSerialNumber);
                return false;
            }
        }

        /// <summary>
        /// Creates a new DataAccess for every call and passes the arguments through unchanged.
        /// </summary>
        public static void AddFacturacion(long clienteId, string identification, int identificationType, string requestId, string identificadorUnico, int tipoJobId)
        {
            var dataAccess = new DataAccess();
            dataAccess.AddFacturacion(clienteId, identification, identificationType, requestId, identificadorUnico, tipoJobId);
        }

        /// <summary>
        /// Finds a value with a case-insensitive text search instead of a JSON parser. For
        /// {"Ok":true,"Consecutivo":42} it finds Consecutivo": and, with no comma after it, stops
        /// at the brace, giving "42". Spaces and surrounding quotes are trimmed. The first match
        /// wins, and a key that ends with the same text, such as CodigoConsecutivo, also matches.
        /// An absent key gives "".
        /// </summary>
        private static string ReadJsonNumberValue(string json, string property)
        {
            var pattern = property + "\":";
            var index = json.IndexOf(pattern, StringComparison.OrdinalIgnoreCase);
            if (index < 0)
            {
                return "";
            }
            index += pattern.Length;
            // The nearest comma ends the value; the closing brace is used only when no comma
            // follows, which is the case for the last property.
            var end = json.IndexOf(",", index);
            if (end < 0)
            {
                end = json.IndexOf("}", index);
            }
            return json.Substring(index, end - index).Trim().Trim('"');
        }

        /// <summary>
        /// Requires the colon and opening quote to be adjacent and returns the text up to the next
        /// quote. {"NumeroAutorizacion":"A-17","Ok":true} gives "A-17", and a missing key gives "".
        /// </summary>
        private static string ReadJsonStringValue(string json, string property)
        {
            var pattern = property + "\":\"";
            var index = json.IndexOf(pattern, StringComparison.OrdinalIgnoreCase);
            if (index < 0)
            {
                return "";
            }
            index += pattern.Length;
            var end = json.IndexOf("\"", index);
            return json.Substring(index, end - index);
        }

        /// <summary>
        /// Mails the stored files, and does nothing at all when no sender address is configured.
        /// The explicit recipient is used when given; otherwise the configured report list is used.
        /// Either source may hold several addresses separated by ';', and each trimmed address is
        /// also used as its own display name. Only attachment paths that exist on disk are added.
        /// SMTP errors are logged and swallowed, so callers are not told of a failed send.
        /// </summary>
        public static void SendReportsByMail(string recipient, string subject, string attachmentIdentificacion, string attachmentConsentimiento, string attachmentReporte, string attachmentReportePDF)
        {
            if (string.IsNullOrWhiteSpace(ConfigurationClient.Instance.EmailRemitenteDireccion))
            {
                return;
            }
            // Disposing the message at the end of the method also releases the attachment file
            // handles.
            using var mail = new MailMessage();
            mail.From = new MailAddress(ConfigurationClient.Instance.EmailRemitenteDireccion, ConfigurationClient.Instance.EmailRemitenteNombre);
            var recipientsSource = string.IsNullOrWhiteSpace(recipient) ? ConfigurationClient.Instance.CorreoEnvioReportes : recipient;
            // Empty entries such as those from "a@x;;b@x" or a trailing ';' are dropped before
            // addresses are built.
            var recipients = recipientsSource.Split(';', StringSplitOptions.RemoveEmptyEntries);
            foreach (var r in recipients)
            {
                mail.To.Add(new MailAddress(r.Trim(), r.Trim()));
            }
            mail.Subject = "Reporte CICOC " + subject;
            mail.Body = "Identificación número " + subject;
            mail.IsBodyHtml = true;
            if (File.Exists(attachmentIdentificacion))
            {
                mail.Attachments.Add(new Attachment(attachmentIdentificacion));
            }
            if (File.Exists(attachmentConsentimiento))
            {
                mail.Attachments.Add(new Attachment(attachmentConsentimiento));
            }
            if (File.Exists(attachmentReportePDF))
            {
                mail.Attachments.Add(new Attachment(attachmentReportePDF));
            }

            try
            {
                using var smtp = new SmtpClient();
                smtp.UseDefaultCredentials = ConfigurationClient.Instance.EmailUseDefaultCredentials;
                smtp.Port = ConfigurationClient.Instance.EmailPort;
                smtp.Host = ConfigurationClient.Instance.EmailHost;
                smtp.Credentials = new NetworkCredential(ConfigurationClient.Instance.EmailCredentialsUsername, ConfigurationClient.Instance.EmailCredentialsPassword);
                smtp.DeliveryMethod = SmtpDeliveryMethod.Network;
                smtp.EnableSsl = ConfigurationClient.Instance.EmailEnableSSL;
                smtp.Send(mail);
            }
            catch (Exception ex)
            {
                AddLog("Hubo un error enviando el correo de reportes CICOC: " + ex.Message, "");
            }
        }

        /// <summary>
        /// Returns the folder path ending in a directory separator, creating the folder if it is
        /// missing; "C:\rep" on Windows becomes "C:\rep\". A blank input gives an empty string and
        /// creates nothing, which callers test to skip file work.
        /// </summary>
        private static string ValidarRuta(string ruta)
        {
            if (string.IsNullOrWhiteSpace(ruta))
            {
                return string.Empty;
            }
            var rutaNormalizada = ruta.EndsWith(Path.DirectorySeparatorChar) || ruta.EndsWith(Path.AltDirectorySeparatorChar) ? ruta : ruta + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(rutaNormalizada);
            return rutaNormalizada;
        }

        public static void Initialize()
        {
        }

        /// <summary>
        /// Stores the callback that TraceMonitorInfo invokes; passing null turns monitor tracing
        /// off.
        /// </summary>
        public static void SetMonitorTraceWriter(Action<string> traceWriter)
        {
            monitorTraceWriter = traceWriter;
        }

        /// <summary>
        /// Stores the callback that TraceProcessingDebug invokes; passing null turns processing
        /// tracing off.
        /// </summary>
        public static void SetProcessingTraceWriter(Action<string> traceWriter)
        {
            processingTraceWriter = traceWriter;
        }

        /// <summary>
        /// Writes only when Debug is on in the configuration, and any exception from the callback
        /// is swallowed so tracing cannot break processing.
        /// </summary>
        public static void TraceProcessingDebug(string texto)
        {
            if (!ConfigurationClient.Instance.Debug) return;
            try { processingTraceWriter?.Invoke(texto); } catch { }
        }

        /// <summary>
        /// Adds the Debug check in front of TraceMonitorInfo, so these messages are dropped when
        /// Debug is off.
        /// </summary>
        public static void TraceMonitorDebug(string texto)
        {
            if (!ConfigurationClient.Instance.Debug) return;
            TraceMonitorInfo(texto);
        }

        /// <summary>
        /// Writes whatever the Debug setting, swallowing callback exceptions.
        /// </summary>
        public static void TraceMonitorInfo(string texto)
        {
            try { monitorTraceWriter?.Invoke(texto); } catch { }
        }

        // ---------------- Throttle SUGEF: cuota horaria y Retry-After ----------------

        public static void SetSugefThrottleEnabled(bool enabled)
        {
            // Toggle exclusivo: un único control cambia _sugefThrottleEnabled y lo lee
            // GetSugefThrottleDelayBeforeTakingWork() al inicio de cada solicitud. Apagado, ni la cuota
            // local ni el bloqueo reportado por SUGEF demoran una solicitud. ES PURAMENTE POR SOLICITUD:
            // jamás aborta ni purga el estado de una en curso.
            _sugefThrottleEnabled = enabled;
            // The change is reported on the monitor trace whether it turns the control on or off.
            TraceMonitorInfo(enabled
                ? "Control de espera SUGEF habilitado. Se respetará la ventana horaria configurada y los bloqueos de cuota reportados por SUGEF."
                : "Control de espera SUGEF deshabilitado en caliente. Las llamadas no esperarán por ventana horaria/cuota local.");
        }

        /// <summary>
        /// Devuelve cuánto debe esperar una clase externa antes de intentar llamar a SUGEF.
        /// Respeta la cuota horaria configurada y los bloqueos reportados por SUGEF.
        /// Es puramente por solicitud: al apagar el control no fuerza abortos ni toca la tripa
        /// de solicitudes en curso; solo se retorna TimeSpan.Zero para las peticiones nuevas.
        /// </summary>
        public static TimeSpan GetSugefThrottleDelayBeforeTakingWork()
        {
            // Control desactivado en caliente -> jamás demora ninguna solicitud nueva.
            if (!_sugefThrottleEnabled)
            {
                // The flag is read before the lock is taken, so a change made by another thread
                // applies from the next call.
                return TimeSpan.Zero;
            }

            // Trimming and reading the timestamp queue and the block time happen under one lock,
            // so all callers see a consistent count.
            lock (_sugefThrottleSyncRoot)
            {
                var now = DateTime.UtcNow;
                // Drops entries older than the one-hour window before anything is counted.
                TrimSugefRequestTimesUnsafe(now);

                // A block reported by SUGEF takes precedence over the local hourly count, and the
                // full remaining block time is returned.
                if (_sugefApiBlockedUntil > now)
                {
                    return _sugefApiBlockedUntil - now;
                }

                // Read from the app settings on every call, so a changed limit applies at once;
                // zero or a negative value turns the local count off.
                var hourlyLimit = GetIntAppSetting("SugefApiHourlyLimit", DefaultSugefApiHourlyLimit);
                if (hourlyLimit > 0 && _sugefApiRequestTimes.Count >= hourlyLimit)
                {
                    // The oldest timestamp still in the window decides the wait. With a limit of
                    // 100, 100 entries and the oldest at 10:05 UTC, a call at 10:50 waits 15
                    // minutes. This method only reads the queue and never adds an entry.
                    var waitUntil = _sugefApiRequestTimes.Peek().AddHours(1);
                    var delay = waitUntil - now;
                    if (delay > TimeSpan.Zero)
                    {
                        return delay;
                    }
                }

                return TimeSpan.Zero;
            }
        }

        /// <summary>Número de intentos remotos reales contados en los últimos 60 minutos UTC.</summary>
        public static int GetSugefSubmitsLastHourCount()
        {
            lock (_sugefThrottleSyncRoot)
            {
                TrimSugefRequestTimesUnsafe(DateTime.UtcNow);
                // The count is taken after the trim, so it covers only the last 60 minutes.
                return _sugefApiRequestTimes.Count;
            }
        }

        /// <summary>Delay mínimo remoto en milisegundos (0 = deshabilitado).</summary>
        public static int GetSugefRemoteMinIntervalMs()
        {
            lock (_sugefThrottleSyncRoot)
            {
                return _sugefRemoteMinIntervalMs;
            }
        }

        /// <summary>Establece delay mínimo entre submits remotos SUGEF.</summary>
        public static void SetSugefRemoteMinIntervalMs(int delayMs)
        {
            // Clamps to the range 0 to 3,600,000 ms, one hour: -5 becomes 0 and 5,000,000 becomes
            // 3,600,000.
            var value = Math.Max(0, Math.Min(delayMs, 3600000));
            // Written under the same lock that GetSugefRemoteMinIntervalMs reads under.
            lock (_sugefThrottleSyncRoot)
            {
                _sugefRemoteMinIntervalMs = value;
            }
            TraceMonitorInfo(value > 0
                ? $"Delay remoto SUGEF configurado en {value} ms entre submits."
                : "Delay remoto SUGEF deshabilitado.");
        }
    }
}
