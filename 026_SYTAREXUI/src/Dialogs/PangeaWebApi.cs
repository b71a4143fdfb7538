using System.Net;
using System.Text;
using Newtonsoft.Json;

namespace PangeaWebApi
{
    /// <summary>
    /// One error report as the telemetry service's ErrorReports entity set holds it.
    /// </summary>
    public class ErrorReport
    {
        public string UUID { get; set; }
        public DateTimeOffset Created { get; set; }
        public DateTimeOffset Modified { get; set; }
        public DateTimeOffset Reported { get; set; }
        public string ProductName { get; set; }
        public string Version { get; set; }
        public string Status { get; set; }
        public string ErrorMessage { get; set; }
        public string CallStack { get; set; }
        public string Steps { get; set; }
        public string UserFullName { get; set; }
        public string UserEmail { get; set; }
        public string UserPhoneNumber { get; set; }

        public static ErrorReport CreateErrorReport(DateTimeOffset created, DateTimeOffset modified, DateTimeOffset reported, string uuid)
            => new ErrorReport { Created = created, Modified = modified, Reported = reported, UUID = uuid };
    }

    /// <summary>
    /// The client of the telemetry service (an OData service): added entities are posted as JSON
    /// to their entity set by SaveChanges.
    /// </summary>
    public class Container
    {
        private readonly Uri _serviceRoot;
        private readonly List<ErrorReport> _errorReports = new List<ErrorReport>();

        public Container(Uri serviceRoot)
        {
            _serviceRoot = serviceRoot;
        }

        public void AddToErrorReports(ErrorReport errorReport) => _errorReports.Add(errorReport);

        public void SaveChanges()
        {
            using (var client = new WebClient())
            {
                client.Headers[HttpRequestHeader.ContentType] = "application/json";
                client.Encoding = Encoding.UTF8;
                foreach (var report in _errorReports.ToList())
                {
                    client.UploadString(new Uri(_serviceRoot.AbsoluteUri.TrimEnd('/') + "/ErrorReports"), "POST", JsonConvert.SerializeObject(report));
                    _errorReports.Remove(report);
                }
            }
        }
    }
}
