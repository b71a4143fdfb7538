namespace Mimerex.API.ExternService.WebService.Model
{
    public class KeyValue
    {
        public string Key { get; set; }
        public string Value { get; set; }
    }

    public class AzureApplicationOptions
    {
        public string ApplicationId { get; set; }
        public string TenantId { get; set; }
    }
}
