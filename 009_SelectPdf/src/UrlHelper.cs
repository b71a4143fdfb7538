sealed class UrlHelper
{
    public const string InternalUrl = "pptr:internal";
    
    public static string ResolveUrl(string url)
    {
        var answer = "file:///";
        
        if (url == null)
            url = "app";
        
        answer += url;
        
        return answer;
    }
}
