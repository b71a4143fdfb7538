using System;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

namespace MonitorSUGEF.classes
{
    /// <summary>
    /// A CIC credit-report request as the backend's request API keeps it. JobType 7 needs an
    /// authorization registered first (from the signature and the identification images), 3 asks
    /// for the public report and 4 and 6 for the authorized one.
    /// </summary>
    public class CICRequest
    {
        public Guid RequestID { get; set; }
        public string Lote { get; set; }
        public int JobType { get; set; }
        public int Status { get; set; }
        public string Resultado { get; set; }
        public int Processing { get; set; }
        public string Identification { get; set; }
        public int IdentificationType { get; set; }
        public string PersonName { get; set; }
        public byte[] Signature { get; set; }
        public byte[] IdDocumentFront { get; set; }
        public byte[] IdDocumentBack { get; set; }
        public byte[] IdentificationDocument { get; set; }
        public byte[] AuthDocument { get; set; }

        public string IdentificationTypeName()
        {
            return Catalogos.TipoIdentificacion(IdentificationType);
        }

        public static Task<CICRequest> GetCICRequestFromAPIAsync(string reqid)
        {
            return DataAccess.SendAsync<CICRequest>(HttpMethod.Get, "/api/request/cic/" + reqid, null, CancellationToken.None);
        }

        public Task SaveAsync()
        {
            return DataAccess.SendAsync<object>(HttpMethod.Put, "/api/request/cic/" + RequestID, this, CancellationToken.None);
        }
    }
}
