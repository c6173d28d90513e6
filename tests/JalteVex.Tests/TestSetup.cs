using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using JalteVex.EasyIntegration;
using Microsoft.Win32;
using Xunit;

// The tests share DeveloperLicense's static state and open modal forms, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace JalteVex.Tests
{
    internal static class TestData
    {
        public const string Refusal = "Refused by the test listener.";

        public const string UnsignedLicenseXml = "<License><IsDemo>false</IsDemo></License>";

        public static string Base64(string text)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(text));
        }

        /// <summary>
        /// Encrypts in the form Rijndael.DecryptString reads: the IV, then the CBC cipher text,
        /// under the SHA-256 of the key text.
        /// </summary>
        public static byte[] Encrypt(string text, string key)
        {
            using (RijndaelManaged aes = new RijndaelManaged())
            using (SHA256 sha = SHA256.Create())
            {
                aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(key));
                aes.GenerateIV();
                byte[] plain = Encoding.UTF8.GetBytes(text);
                return aes.IV.Concat(aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)).ToArray();
            }
        }

        public static int FreePort()
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }
    }

    /// <summary>
    /// The example's init_chunk.json, read through JsonHelper, with the license kept in a registry
    /// key of the test's own under HKEY_CURRENT_USER, which Dispose removes.
    /// </summary>
    internal sealed class RegistryChunk : IDisposable
    {
        public readonly TLLInitChunk Chunk;

        public RegistryChunk(string apiUrl = "")
        {
            Chunk = JsonHelper.JsonDeserialize<TLLInitChunk>(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "init_chunk.json")));
            Chunk.LicenseFilePath = string.Empty;
            Chunk.RegistryKey = @"\Software\JalteVexTests" + Guid.NewGuid().ToString("N");
            Chunk.APIURL = apiUrl;
        }

        public object StoredValue
        {
            get { return Registry.GetValue(Chunk.LicenseRegistryFullPath, Chunk.RegistryValueName, null); }
        }

        public void Store(byte[] data)
        {
            Registry.SetValue(Chunk.LicenseRegistryFullPath, Chunk.RegistryValueName, data, RegistryValueKind.Binary);
        }

        public void Dispose()
        {
            Registry.CurrentUser.DeleteSubKeyTree(Chunk.RegistryKey.Substring(1), false);
        }
    }

    /// <summary>
    /// A licensing service of the test's own on 127.0.0.1 that answers every request with one
    /// reply and keeps the request bodies.
    /// </summary>
    internal sealed class RefusingListener : IDisposable
    {
        public readonly string Url = "http://127.0.0.1:" + TestData.FreePort() + "/";
        private readonly BlockingCollection<string> requests = new BlockingCollection<string>();
        private readonly HttpListener listener = new HttpListener();
        private readonly string reply;

        public RefusingListener(string reply = TestData.Refusal)
        {
            this.reply = reply;
            listener.Prefixes.Add(Url);
            listener.Start();
            listener.BeginGetContext(OnRequest, null);
        }

        private void OnRequest(IAsyncResult result)
        {
            HttpListenerContext context;
            try
            {
                context = listener.EndGetContext(result);
                listener.BeginGetContext(OnRequest, null);
            }
            catch (Exception)
            {
                return;
            }
            using (StreamReader reader = new StreamReader(context.Request.InputStream))
            {
                requests.Add(reader.ReadToEnd());
            }
            byte[] body = Encoding.UTF8.GetBytes(reply);
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }

        public string NextRequest()
        {
            string request;
            Assert.True(requests.TryTake(out request, 20000), "no request reached the listener");
            return request;
        }

        public void Dispose()
        {
            listener.Close();
        }
    }
}
