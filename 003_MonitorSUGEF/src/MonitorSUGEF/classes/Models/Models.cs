using System;
using System.Collections.Generic;

namespace MonitorSUGEF.classes.Models
{
    /// <summary>A batch user signed in on the batch tab. Role 2 may see every user's batches.</summary>
    public class user
    {
        public string Usuario { get; set; }
        public int Rol { get; set; }
        public string CorreoElectronico { get; set; }
    }

    /// <summary>A batch as listed by date.</summary>
    public class LotesModel
    {
        public Guid LoteID { get; set; }
        public string Identificator { get; set; }
        public DateTime Fecha { get; set; }
        public DateTime UltimaAccion { get; set; }
    }

    public class LoteDetail
    {
        public string Identificador { get; set; }
        public string Estado { get; set; }
        public string Fecha { get; set; }
        public string Duracion { get; set; }
        public int Cantidad { get; set; }
    }

    /// <summary>How many requests of a batch are in one state.</summary>
    public class LoteEstado
    {
        public int Estado { get; set; }
        public int Cantidad { get; set; }
    }

    /// <summary>One chunk of a batch upload; the first chunk creates the batch.</summary>
    public class BulkCicRequestUploadDto
    {
        public string NombreLote { get; set; }
        public string Usuario { get; set; }
        public string CorreoElectronico { get; set; }
        public long CustomerId { get; set; }
        public int ChunkNumber { get; set; }
        public int TotalChunks { get; set; }
        public List<BulkCicRequestItemDto> Requests { get; set; } = new List<BulkCicRequestItemDto>();
    }

    public class BulkCicRequestItemDto
    {
        public int IdentificationType { get; set; }
        public string Identification { get; set; }
        public int JobType { get; set; }
    }

    public class BulkCicRequestResultDto
    {
        public int Insertados { get; set; }
    }
}

namespace MonitorSUGEF.classes.Models
{
    /// <summary>A request handed to a worker by the backend: its id and whether it is a CIC or a CICOC request.</summary>
    public class SolicitudPendiente
    {
        public string RequestID { get; set; }
        public string Tipo { get; set; }
    }
}
