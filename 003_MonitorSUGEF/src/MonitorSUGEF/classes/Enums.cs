using System;
using OpenQA.Selenium;

namespace MonitorSUGEF.classes
{
    /// <summary>Person types as the SUGEF portals code them (TiposPersona, TipoPersona, IdTipoPersona).</summary>
    public enum IdentificationType
    {
        Fisica = 1,
        PersonaJuridica = 2,
        Extranjero = 3,
        LFisicaActEconomica = 4
    }

    public enum CICOCIdentificationType
    {
        Fisica = 1,
        Juridica = 2
    }

    /// <summary>Request states kept by the backend: 1 waits to be taken (or retried), 4 is being processed, 5 is done, 99 is cancelled.</summary>
    public enum RequestStatus
    {
        Pendiente = 1,
        DataWithErrors = 2,
        EnProceso = 4,
        Finalizado = 5,
        Cancelado = 99
    }

    public enum CICOCRequestState
    {
        Finalizado = 5
    }

    /// <summary>Billed services.</summary>
    public enum ServiceType
    {
        ReporteCICOC = 1
    }

    /// <summary>Which report layout the parsing API reads.</summary>
    public enum ParsingMethod
    {
        CIC,
        CICOC
    }

    public enum CicPageResultKind
    {
        None,
        Target,
        Message,
        Timeout
    }

    /// <summary>What a wait on a CIC page ended with: the element looked for, a message of the site, or nothing.</summary>
    public class CicPageResult
    {
        public CicPageResultKind Kind { get; set; }
        public IWebElement Element { get; set; }
        public string Message { get; set; }
    }

    /// <summary>A CICOC failure that must not be retried.</summary>
    public class CicocNonRetryableException : Exception
    {
        public CicocNonRetryableException(string message) : base(message)
        {
        }
    }
}
