// Stand-in for the currency-rate server: answers every GET on 127.0.0.1:<port>/ with the rate it
// holds, as plain text with "." decimals.
//   RateServer <port> <rate>
using System;
using System.Globalization;
using System.Net;
using System.Text;
using System.Threading;

/// <summary>
/// Serves the current Cambio value, formatted with invariant culture, as plain text to each request
/// that a background thread takes from the listener; setting Cambio changes later answers.
/// </summary>
public class ServidorCambio : IDisposable
{
    private readonly HttpListener _Listener = new HttpListener();

    public double Cambio { get; set; }

    public ServidorCambio(int puerto, double cambio)
    {
        Cambio = cambio;
        _Listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", puerto));
        _Listener.Start();
        new Thread(Atiende) { IsBackground = true }.Start();
    }

    private void Atiende()
    {
        while (_Listener.IsListening)
        {
            try
            {
                HttpListenerContext contexto = _Listener.GetContext();
                byte[] respuesta = Encoding.ASCII.GetBytes(Cambio.ToString(CultureInfo.InvariantCulture));
                contexto.Response.ContentType = "text/plain";
                contexto.Response.OutputStream.Write(respuesta, 0, respuesta.Length);
                contexto.Response.Close();
            }
            catch (Exception)
            {
            }
        }
    }

    public void Dispose()
    {
        _Listener.Close();
    }

    public static void Main(string[] args)
    {
        using (new ServidorCambio(int.Parse(args[0]), double.Parse(args[1], CultureInfo.InvariantCulture)))
        {
            Console.WriteLine("Servidor de cambio en http://127.0.0.1:{0}/ con el cambio {1}", args[0], args[1]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
