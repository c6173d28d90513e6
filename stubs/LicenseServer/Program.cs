// Stand-in for the licensing service behind TLLInitChunk.APIURL, which can't be had here.
// Listens on http://127.0.0.1:PORT/ (PORT from the first argument, 8765 otherwise), writes each
// request's body to standard output on one line, and answers every request with the same
// refusal text: it never grants, activates or deactivates anything.
using System;
using System.IO;
using System.Net;
using System.Text;

internal static class Program
{
    private const string Refusal = "Refused: this stand-in licensing service grants nothing.";

    private static void Main(string[] args)
    {
        string port = args.Length > 0 ? args[0] : "8765";
        HttpListener listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        listener.Start();
        Console.WriteLine("Listening on http://127.0.0.1:" + port + "/");
        while (true)
        {
            HttpListenerContext context = listener.GetContext();
            using (StreamReader reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
            {
                Console.WriteLine(reader.ReadToEnd().Replace("\r", " ").Replace("\n", " "));
            }
            byte[] reply = Encoding.UTF8.GetBytes(Refusal);
            context.Response.ContentType = "text/plain; charset=utf-8";
            context.Response.OutputStream.Write(reply, 0, reply.Length);
            context.Response.Close();
        }
    }
}
