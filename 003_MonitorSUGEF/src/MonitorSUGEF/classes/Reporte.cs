using System.Collections.Generic;
using System.Net.Http;
using System.Threading;
using Newtonsoft.Json;

namespace MonitorSUGEF.classes
{
    /// <summary>
    /// A credit report read by the parsing API (/api/report/ProcessReport) from the portal's HTML:
    /// the person and the credit operations. Building one parses and stores it.
    /// </summary>
    public class Reporte
    {
        [JsonConstructor]
        public Reporte()
        {
        }

        public Reporte(string html, string serialNumber, double codigoCliente, byte[] documentoFirmado, ParsingMethod parsingMethod, string requestId)
        {
            var parsed = Utils.ParseDocumentApi(new ReportModel
            {
                Html = html,
                SerialNumber = serialNumber,
                CodigoCliente = codigoCliente,
                DocumentoFirmado = documentoFirmado,
                ParsingMethod = parsingMethod,
                RequestId = requestId
            });
            JsonConvert.PopulateObject(JsonConvert.SerializeObject(parsed), this);
            ReporteRaw = html;
        }

        public string RequestId { get; set; }
        public string Identificacion { get; set; }
        public string Nombre { get; set; }
        public string FechaReporte { get; set; }
        public List<ReporteOperacion> Operaciones { get; set; } = new List<ReporteOperacion>();
        public string ReporteRaw { get; set; }

        /// <summary>Stores the parsed report in the backend's report database.</summary>
        public void GestionarBD_Externa()
        {
            DataAccess.SendAsync<object>(HttpMethod.Post, "/api/report/SaveReport", this, CancellationToken.None).GetAwaiter().GetResult();
        }
    }

    public class ReporteOperacion
    {
        public string Entidad { get; set; }
        public string TipoOperacion { get; set; }
        public string Moneda { get; set; }
        public decimal Saldo { get; set; }
        public int DiasAtraso { get; set; }
    }

    /// <summary>What the parsing API is asked to read.</summary>
    public class ReportModel
    {
        public string Html { get; set; }
        public string SerialNumber { get; set; }
        public double CodigoCliente { get; set; }
        public byte[] DocumentoFirmado { get; set; }
        public ParsingMethod ParsingMethod { get; set; }
        public string RequestId { get; set; }
    }

    /// <summary>The backend's answer: Ok, a message, and the data asked for.</summary>
    public class ResponseModel
    {
        public bool Ok { get; set; }
        public string Mensaje { get; set; }
        public object Data { get; set; }
    }

    /// <summary>One value sent to the backend as a JSON body.</summary>
    public class ValueBody<T>
    {
        public ValueBody(T value)
        {
            Value = value;
        }

        public T Value { get; set; }
    }
}
