using System;
using System.Net;

namespace SYTAREX.Services
{
    public class WebClientWithTimeout : WebClient
    {
        private int _timeoutSeconds;

        public WebClientWithTimeout()
        {
            _timeoutSeconds = 30;
        }

        protected override WebRequest GetWebRequest(Uri uri)
        {
            WebRequest wr = base.GetWebRequest(uri);
            wr.Timeout = _timeoutSeconds * 1000;
            return wr;
        }

        public int TimeoutSeconds
        {
            get
            {
                return _timeoutSeconds;
            }
            set
            {
                _timeoutSeconds = value;
            }
        }
    }
}
