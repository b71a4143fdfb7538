using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using HtmlAgilityPack;
using OpenQA.Selenium;

namespace MonitorSUGEF.classes
{
    /// <summary>
    /// The CICOC authorization steps as plain HTTP calls to the portal, in the session of a
    /// signed-in browser (its cookies). Each call returns the portal's answer as text.
    /// </summary>
    public class CicocHttpProcessor
    {
        private const string Root = "https://cic.sugef.fi.cr/CICOC/Autorizaciones/";
        private readonly HttpClient client;

        public CicocHttpProcessor(IWebDriver driver)
        {
            var cookies = new CookieContainer();
            foreach (var cookie in driver.Manage().Cookies.AllCookies)
            {
                cookies.Add(new System.Net.Cookie(cookie.Name, cookie.Value, cookie.Path, cookie.Domain));
            }

            client = new HttpClient(new HttpClientHandler { CookieContainer = cookies });
            ConsultAndAutorizationPage = client.GetStringAsync(Root + "IncluirNuevaAutorizacion").GetAwaiter().GetResult();
        }

        public string ConsultAndAutorizationPage { get; private set; }
        public string ConsultAndAutorizationJuridiciaPage { get; private set; }

        public void SendIdNumberAndIdTypeJuridicia(string identification, int identificationType, string repIdentification)
        {
            ConsultAndAutorizationJuridiciaPage = Post("BuscarPersonaJuridica", new Dictionary<string, string>
            {
                { "IdentificacionID", identification }, { "IdTipoPersona", identificationType.ToString() }, { "IdentificacionRepLegal", repIdentification }
            });
        }

        public async Task<string> UploadIdDocument(byte[] document, string fileName, string documentType)
        {
            var content = new MultipartFormDataContent
            {
                { new ByteArrayContent(document), "archivo", fileName },
                { new StringContent(documentType), "TipoDocumentoAutorizacion" }
            };
            var response = await client.PostAsync(Root + "CargarDocumento", content).ConfigureAwait(false);
            return await response.Content.ReadAsStringAsync().ConfigureAwait(false);
        }

        public Task<string> UploadDeclarationDocument(byte[] document, string fileName) => UploadIdDocument(document, fileName, "2");
        public string ValidateFirstStep(ValidateFirstStepForm form) => Post("ValidarPrimerPaso", Fields(form));
        public string ValidateFirstStepJuridicia(ValidateFirstStepForm form, ValidateFirstStepFormJuridiciaAditional aditional) => Post("ValidarPrimerPaso", Fields(form, aditional));
        public string GetAuthorizationForm(ValidateFirstStepForm form) => Post("FormularioDeAutorizacion", Fields(form));
        public string GetAuthorizationFormJurdicia(ValidateFirstStepForm form, ValidateFirstStepFormJuridiciaAditional aditional) => Post("FormularioDeAutorizacion", Fields(form, aditional));
        public string SaveAuthorizationToSign(ValidateFirstStepForm form) => Post("GuardarAutorizacionParaFirmar", Fields(form));
        public string SaveAuthorizationToSignJuridicia(ValidateFirstStepForm form, ValidateFirstStepFormJuridiciaAditional aditional) => Post("GuardarAutorizacionParaFirmar", Fields(form, aditional));
        public string ObtainAffidavit(ValidateFirstStepForm form) => Post("ObtenerDeclaracionJurada", Fields(form));
        public string ValidateInformationAuthorizationForAffidavit(string codigoConsecutivo) => Post("ValidarInformacionAutorizacion", new Dictionary<string, string> { { "CodigoConsecutivo", codigoConsecutivo } });
        public string SuccessfulSigning(SuccessfulSigningForm form) => Post("FirmaExitosa", Fields(form));
        public string GetCreditReport(SuccessfulSigningForm form) => Post("ObtenerReporteCrediticio", Fields(form));

        public Task<string> RequestTheSignature(string codigoConsecutivo, string numeroAutorizacion)
        {
            return Task.FromResult(Post("SolicitarFirma", new Dictionary<string, string> { { "CodigoConsecutivo", codigoConsecutivo }, { "NumeroAutorizacion", numeroAutorizacion } }));
        }

        private string Post(string action, Dictionary<string, string> fields)
        {
            var response = client.PostAsync(Root + action, new FormUrlEncodedContent(fields)).GetAwaiter().GetResult();
            return response.Content.ReadAsStringAsync().GetAwaiter().GetResult();
        }

        /// <summary>The form fields under the names the portal binds: Documentos_0_Consecutivo is sent as Documentos[0].Consecutivo.</summary>
        private static Dictionary<string, string> Fields(params object[] forms)
        {
            return forms.SelectMany(form => form.GetType().GetProperties(), (form, property) => new { form, property })
                .ToDictionary(x => Regex.Replace(x.property.Name, "_(\\d+)_", "[$1].").Replace('_', '.'), x => (string)x.property.GetValue(x.form) ?? "");
        }

        public class ValidateFirstStepForm
        {
            public string CondicionesCreditoAutorizacion_Monto { get; set; }
            public string CondicionesCreditoAutorizacion_PlazoEnMeses { get; set; }
            public string CondicionesCreditoAutorizacion_TasaInteresEfectiva { get; set; }
            public string CondicionesCreditoAutorizacion_TasaNominal { get; set; }
            public string CondicionesCreditoAutorizacion_TipoCredito_Codigo { get; set; }
            public string CondicionesCreditoAutorizacion_TipoCredito_Descripcion { get; set; }
            public string CondicionesCreditoAutorizacion_TipoMoneda_Codigo { get; set; }
            public string CondicionesCreditoAutorizacion_TipoMoneda_Descripcion { get; set; }
            public string CorreoElectronico { get; set; }
            public string DatosPersonaFisica_Nombre { get; set; }
            public string DatosPersonaFisica_PrimerApellido { get; set; }
            public string DatosPersonaFisica_SegundoApellido { get; set; }
            public string DatosPersonaFisica_IdentificacionPrincipal_Codigo { get; set; }
            public string DatosPersonaFisica_IdentificacionPrincipal_TipoPersona_Clase { get; set; }
            public string DatosPersonaFisica_IdentificacionPrincipal_TipoPersona_Codigo { get; set; }
            public string DatosPersonaFisica_IdentificacionPrincipal_TipoPersona_Nombre { get; set; }
            public string Documentos_0_Consecutivo { get; set; }
            public string Documentos_0_NombreArchivo { get; set; }
            public string Documentos_0_TipoDocumentoAutorizacion_Codigo { get; set; }
            public string Telefono { get; set; }
            public string TipoPersona_Clase { get; set; }
            public string TipoPersona_Codigo { get; set; }
            public string TipoPersona_Nombre { get; set; }
        }

        public class ValidateFirstStepFormJuridiciaAditional
        {
            public string Documentos_1_Consecutivo { get; set; }
            public string Documentos_1_NombreArchivo { get; set; }
            public string Documentos_1_TipoDocumentoAutorizacion_Codigo { get; set; }
        }

        public class SuccessfulSigningForm
        {
            public string NumeroAutorizacion { get; set; }
            public string EstadoFirma { get; set; }
            public string ListaDocumentos_0_Consecutivo { get; set; }
            public string ListaDocumentos_0_NombreArchivo { get; set; }
            public string ListaDocumentos_0_TipoDocumentoAutorizacion_Codigo { get; set; }
            public string ListaDocumentos_1_Consecutivo { get; set; }
            public string ListaDocumentos_1_NombreArchivo { get; set; }
            public string ListaDocumentos_1_TipoDocumentoAutorizacion_Codigo { get; set; }
            public string CorreoElectronico { get; set; }
            public string Telefono { get; set; }
            public string MontoCredito { get; set; }
            public string PlazoEnMeses { get; set; }
            public string TasaInteresEfectiva { get; set; }
            public string TasaNominal { get; set; }
            public string TipoCredito_Codigo { get; set; }
            public string TipoCredito_Descripcion { get; set; }
            public string TipoMoneda_Codigo { get; set; }
            public string TipoMoneda_Descripcion { get; set; }
            public string PadronPersona { get; set; }
            public string TipoPersona_Clase { get; set; }
            public string TipoPersona_Codigo { get; set; }
            public string TipoPersona_Nombre { get; set; }
            public string PadronPersonaRepresentanteLegal { get; set; }
            public string TipoPersonaRepresentanteLegal_Codigo { get; set; }
        }
    }

    /// <summary>Reads the input fields of an HTML page.</summary>
    public static class MyHttpUtility4
    {
        public class Input
        {
            public string Name { get; set; }
            public string Value { get; set; }
        }

        public static List<Input> GetInputs(string html)
        {
            var document = new HtmlDocument();
            document.LoadHtml(html ?? "");
            return (document.DocumentNode.SelectNodes("//input") ?? Enumerable.Empty<HtmlNode>())
                .Select(node => new Input { Name = node.GetAttributeValue("name", node.GetAttributeValue("id", "")), Value = node.GetAttributeValue("value", "") })
                .ToList();
        }
    }
}
