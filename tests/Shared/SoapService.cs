using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

/// <summary>
/// A local stand-in of a SOAP web service for the tests that link this file: it records the body
/// of each request and answers every one with the same SOAP body, until its listener is stopped.
/// </summary>
static class SoapService
{
    /// <summary>A port of this machine that nothing listens on.</summary>
    public static int FreePort()
    {
        TcpListener free = new TcpListener(IPAddress.Loopback, 0);
        free.Start();
        int port = ((IPEndPoint)free.LocalEndpoint).Port;
        free.Stop();
        return port;
    }

    /// <summary>Starts the service on a free port of this machine and returns that port.</summary>
    public static int Start(List<string> requests, string responseBody, out HttpListener listener)
    {
        int port = FreePort();
        HttpListener server = new HttpListener();
        server.Prefixes.Add("http://127.0.0.1:" + port + "/");
        server.Start();
        byte[] reply = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
            + responseBody + "</soap:Body></soap:Envelope>");
        new Thread(() =>
        {
            try
            {
                while (true)
                {
                    HttpListenerContext context = server.GetContext();
                    lock (requests) requests.Add(new StreamReader(context.Request.InputStream).ReadToEnd());
                    context.Response.ContentType = "text/xml; charset=utf-8";
                    context.Response.OutputStream.Write(reply, 0, reply.Length);
                    context.Response.Close();
                }
            }
            catch (Exception)
            {
                // the listener was stopped
            }
        }) { IsBackground = true }.Start();
        listener = server;
        return port;
    }
}
