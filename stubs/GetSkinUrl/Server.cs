// Stand-in for the GetSkinUrl web service, which can't be had here: an HttpListener that
// answers the SOAP 1.1 call GetSkinURL with the address that it is given at start.
// Usage: mono GetSkinUrlStub.exe PREFIX ADDRESS
//   e.g. mono GetSkinUrlStub.exe http://127.0.0.1:8089/ https://skins.example.org/
using System;
using System.Net;
using System.Security;
using System.Text;
using System.Threading;

namespace GetSkinUrlStub
{
	public static class Server
	{
		public static void Main(string[] args)
		{
			Start(args[0], args[1]);
			Console.WriteLine("GetSkinUrl stand-in on " + args[0] + " answers " + args[1]);
			Thread.Sleep(Timeout.Infinite);
		}

		public static HttpListener Start(string prefix, string address)
		{
			HttpListener listener = new HttpListener();
			listener.Prefixes.Add(prefix);
			listener.Start();
			Thread thread = new Thread(delegate ()
			{
				try
				{
					while (true)
						Answer(listener.GetContext(), address);
				}
				catch (Exception) when (!listener.IsListening)
				{
				}
			});
			thread.IsBackground = true;
			thread.Start();
			return listener;
		}

		static void Answer(HttpListenerContext context, string address)
		{
			bool known = context.Request.Headers["SOAPAction"] == "\"http://tempuri.org/GetSkinURL\"";
			string body = known
				? "<GetSkinURLResponse xmlns=\"http://tempuri.org/\"><GetSkinURLResult>" + SecurityElement.Escape(address) + "</GetSkinURLResult></GetSkinURLResponse>"
				: "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>Unknown call</faultstring></soap:Fault>";
			byte[] bytes = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
				+ body + "</soap:Body></soap:Envelope>");
			context.Response.StatusCode = known ? 200 : 500;
			context.Response.ContentType = "text/xml; charset=utf-8";
			context.Response.OutputStream.Write(bytes, 0, bytes.Length);
			context.Response.Close();
		}
	}
}
