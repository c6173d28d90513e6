#pragma warning disable 1591

namespace JalteVex
{
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.Net;
    using System.Text;

    internal static class WebApiClient
    {
        /// <summary>
        /// Posts the request as a form body and returns the reply text. Never throws: a failed call
        /// returns errorPrefix followed by the exception's message.
        /// </summary>
        public static string Send(string url, string request, string errorPrefix)
        {
            string result;
            try
            {
                using (WebClient client = new WebClient())
                {
                    client.Encoding = Encoding.UTF8;
                    client.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
                    result = client.UploadString(url, request);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                result = errorPrefix + ex.Message;
                ProjectData.ClearProjectError();
            }
            return result;
        }
    }
}
