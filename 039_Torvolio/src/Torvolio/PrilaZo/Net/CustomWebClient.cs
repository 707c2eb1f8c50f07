using System;
using System.Net;

namespace Torvolio.PrilaZo.Net
{
    /// <summary>
    /// A <see cref="WebClient"/> with configurable <see cref="TimeOut"/> value.
    /// </summary>
    public class CustomWebClient : WebClient
    {
        /// <summary>
        /// Timeout in milliseconds applied to every request this client creates; the default is
        /// 10000 ms, which is 10 seconds.
        /// </summary>
        private int _TimeOut = Timeout;
        private const int Timeout = 10000;

        /// <summary>
        /// Gets or sets the Time Out value for the connection
        /// </summary>
        public int TimeOut
        {
            get { return _TimeOut; }
            set { _TimeOut = value; }
        }

        protected override WebRequest GetWebRequest(Uri address)
        {
            var request = base.GetWebRequest(address);
            // Setting the timeout per request keeps a later change to TimeOut effective for the
            // next call without rebuilding the client.
            request.Timeout = _TimeOut;
            return request;
        }
    }
}
