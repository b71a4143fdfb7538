/*
 * Downloads a web page as text. DownloadString and DownloadStringWith create a GET request with a
 * fixed user agent. ReadResponse reads the whole body with the given encoding, or with one taken
 * from the response. Network and HTTP errors from GetResponse reach the caller.
 */
using System.IO;
using System.Net;
using System.Text;

internal sealed class WebTextClient {
    public static string DownloadString(string url) {
        return DownloadStringWith(url, null);
    }

    public static string DownloadStringWith(string url, Encoding encoding) {
        HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(url);
        httpWebRequest.UserAgent = StringResolver.Decode(-75751555);
        return ReadResponse(httpWebRequest, encoding);
    }

    public static string ReadResponse(HttpWebRequest request, Encoding encoding) {
        string text = string.Empty;
        HttpWebResponse httpWebResponse = null;
        Stream stream = null;
        StreamReader streamReader = null;
        try {
            httpWebResponse = (HttpWebResponse)request.GetResponse();
            // With no encoding given, the response's CharacterSet (the Content-Type charset) names it. When
            // Encoding.GetEncoding rejects that name, for example an empty charset, UTF-8 is used.
            if (encoding == null) {
                try {
                    encoding = Encoding.GetEncoding(httpWebResponse.CharacterSet);
                }
                catch {
                    encoding = Encoding.UTF8;
                }
            }

            stream = httpWebResponse.GetResponseStream();
            streamReader = new StreamReader(stream, encoding);
            text = streamReader.ReadToEnd();
        }
        finally {
            if (stream != null) {
                stream.Close();
            }

            if (streamReader != null) {
                streamReader.Close();
            }
        }

        return text;
    }
}
