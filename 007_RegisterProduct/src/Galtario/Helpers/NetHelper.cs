/*
 * Sends one form-encoded POST and returns the reply text, reporting failures as an HTTP status
 * code rather than throwing a WebException.
 */
using System;
using System.IO;
using System.Net;
using System.Text;

namespace RegisterProduct.Galtario.Helpers
{
    internal static class NetHelper
    {
        /// <summary>
        /// Posts postData (form-encoded) to url through the system's proxy settings; response gets the body. Returns the
        /// HTTP status, or ServiceUnavailable when no server answers.
        /// </summary>
        internal static HttpStatusCode Download(Uri url, string postData, ref string response)
        {
            try
            {
                var request = (HttpWebRequest)WebRequest.Create(url);
                request.Method = "POST";
                request.ContentType = "application/x-www-form-urlencoded";
                byte[] data = Encoding.UTF8.GetBytes(postData);
                // ContentLength must be the byte count after UTF-8 encoding, not the string
                // length; "é" is one char but two bytes.
                request.ContentLength = data.Length;
                using (Stream stream = request.GetRequestStream())
                    stream.Write(data, 0, data.Length);
                using (var webResponse = (HttpWebResponse)request.GetResponse())
                using (var reader = new StreamReader(webResponse.GetResponseStream()))
                {
                    response = reader.ReadToEnd();
                    return webResponse.StatusCode;
                }
            }
            catch (WebException ex)
            {
                // An error answer such as 404 or 500 yields its own status and leaves response
                // unchanged; no HTTP response at all means no server was reached.
                var webResponse = ex.Response as HttpWebResponse;
                return webResponse == null ? HttpStatusCode.ServiceUnavailable : webResponse.StatusCode;
            }
        }
    }
}
