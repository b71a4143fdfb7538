using System;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

namespace MonitorSUGEF.classes
{
    /// <summary>
    /// A CICOC request (a credit offerer's report with the person's authorization and the credit
    /// conditions) as the backend's request API keeps it.
    /// </summary>
    public class CICOCRequest
    {
        public Guid RequestID { get; set; }
        public int Status { get; set; }
        public string Resultado { get; set; }
        public int Processing { get; set; }
        public string UserEmail { get; set; }
        public string Identification { get; set; }
        public int IdentificationType { get; set; }
        public string PersonName { get; set; }
        public string PersonLastName1 { get; set; }
        public string PersonLastName2 { get; set; }
        public string RepIdentification { get; set; }
        public int RepIdentificationType { get; set; }
        public string RepName { get; set; }
        public string RepLastName1 { get; set; }
        public string RepLastName2 { get; set; }
        public string RequesterCellPhone { get; set; }
        public string RequesterEmail { get; set; }
        public int CreditType { get; set; }
        public int Currency { get; set; }
        public decimal Amount { get; set; }
        public decimal EffectiveRate { get; set; }
        public decimal NominalRate { get; set; }
        public int Periods { get; set; }
        public byte[] IdDocumentFront { get; set; }
        public byte[] IdDocumentBack { get; set; }
        public byte[] Signature { get; set; }
        public byte[] SignedDocument { get; set; }
        public byte[] IdentificationDocument { get; set; }
        public byte[] PersoneriaJuridica { get; set; }
        public string ContenidoReporte { get; set; }

        public string IdentificationTypeName()
        {
            return IdentificationTypeName(IdentificationType);
        }

        public string IdentificationTypeName(int identificationType)
        {
            return Catalogos.TipoIdentificacion(identificationType);
        }

        public string CurrencyName()
        {
            return Catalogos.Moneda(Currency);
        }

        public string CreditTypeName()
        {
            return Catalogos.TipoCredito(CreditType);
        }

        public static Task<CICOCRequest> GetCICOCRequestFromAPIAsync(string reqid)
        {
            return DataAccess.SendAsync<CICOCRequest>(HttpMethod.Get, "/api/request/cicoc/" + reqid, null, CancellationToken.None);
        }

        public void Save()
        {
            DataAccess.SendAsync<object>(HttpMethod.Put, "/api/request/cicoc/" + RequestID, this, CancellationToken.None).GetAwaiter().GetResult();
        }

        /// <summary>Sends the request back to the requester to be completed again, with the reason.</summary>
        public void ReSendRequest(string mensaje)
        {
            DataAccess.SendAsync<object>(HttpMethod.Post, $"/api/request/cicoc/{RequestID}/resend", new { Mensaje = mensaje }, CancellationToken.None).GetAwaiter().GetResult();
        }
    }
}
