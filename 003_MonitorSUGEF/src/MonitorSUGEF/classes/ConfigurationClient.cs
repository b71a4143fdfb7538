using System;
using System.Configuration;

namespace MonitorSUGEF.classes
{
    /// <summary>
    /// The client's settings, read once from the appSettings of MonitorSUGEF.exe.config.
    /// </summary>
    public class ConfigurationClient
    {
        private static readonly Lazy<ConfigurationClient> instance = new Lazy<ConfigurationClient>(() => new ConfigurationClient());

        public static ConfigurationClient Instance => instance.Value;

        private ConfigurationClient()
        {
            CustomerId = long.Parse(Setting("CustomerId", "0"));
            CICLONVersion = Setting("CICLONVersion", "");
            Debug = bool.Parse(Setting("Debug", "false"));
            EndPointRoot = Setting("EndPointRoot", "");
            RutaReporteAlmacenamiento = Setting("RutaReporteAlmacenamiento", "");
            RutaCodigoAutorizacion = Setting("RutaCodigoAutorizacion", "");
            RutaFirmador = Setting("RutaFirmador", "");
            CedulaAutorizado = Setting("CedulaAutorizado", "");
            NombreAutorizado = Setting("NombreAutorizado", "");
            TipoAutorizado = Setting("TipoAutorizado", "");
            CorreoEnvioReportes = Setting("CorreoEnvioReportes", "");
            EmailRemitenteDireccion = Setting("EmailRemitenteDireccion", "");
            EmailRemitenteNombre = Setting("EmailRemitenteNombre", "");
            EmailHost = Setting("EmailHost", "");
            EmailPort = int.Parse(Setting("EmailPort", "25"));
            EmailEnableSSL = bool.Parse(Setting("EmailEnableSSL", "false"));
            EmailUseDefaultCredentials = bool.Parse(Setting("EmailUseDefaultCredentials", "false"));
            EmailCredentialsUsername = Setting("EmailCredentialsUsername", "");
            EmailCredentialsPassword = Setting("EmailCredentialsPassword", "");
        }

        public long CustomerId { get; }
        public string CICLONVersion { get; }
        public bool Debug { get; }
        public string EndPointRoot { get; }
        public string RutaReporteAlmacenamiento { get; }
        public string RutaCodigoAutorizacion { get; }
        public string RutaFirmador { get; }
        public string CedulaAutorizado { get; }
        public string NombreAutorizado { get; }
        public string TipoAutorizado { get; }
        public string CorreoEnvioReportes { get; }
        public string EmailRemitenteDireccion { get; }
        public string EmailRemitenteNombre { get; }
        public string EmailHost { get; }
        public int EmailPort { get; }
        public bool EmailEnableSSL { get; }
        public bool EmailUseDefaultCredentials { get; }
        public string EmailCredentialsUsername { get; }
        public string EmailCredentialsPassword { get; }

        public static string Setting(string key, string defaultValue)
        {
            return ConfigurationManager.AppSettings[key] ?? defaultValue;
        }
    }
}
