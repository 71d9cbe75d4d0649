/*
 * Tests PELLAREL_Plugin's page fetches against a local HttpListener that echoes what each request
 * carried, so the returned text shows what was sent and received. They also check that
 * FilenameIsOK reports where a file name fails.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using PELLAREL_PLUGIN_STORE;
using Xunit;

namespace PELLARELPLUGINSTORE.Tests
{
    public class TiendaTests
    {
        /// <summary>
        /// Serves one request on 127.0.0.1 and answers with the request's method, agent, referer and
        /// body, under the given status.
        /// </summary>
        private static string Servir(int estado, Func<string, string> llamada)
        {
            // Binding to port 0 lets the system choose a free port, which is read and then
            // released so HttpListener can take it.
            var libre = new TcpListener(IPAddress.Loopback, 0);
            libre.Start();
            int puerto = ((IPEndPoint)libre.LocalEndpoint).Port;
            libre.Stop();
            var servidor = new HttpListener();
            servidor.Prefixes.Add("http://127.0.0.1:" + puerto + "/");
            servidor.Start();
            try
            {
                // Only one request is answered, on a background task started before the call so
                // the client's request has a listener.
                Task atender = Task.Run(() =>
                {
                    HttpListenerContext contexto = servidor.GetContext();
                    string cuerpo = new StreamReader(contexto.Request.InputStream).ReadToEnd();
                    // The trailing "ñ" shows whether the reply was read as UTF-8.
                    byte[] respuesta = Encoding.UTF8.GetBytes(contexto.Request.HttpMethod + "|" + contexto.Request.UserAgent + "|" + contexto.Request.UrlReferrer + "|" + cuerpo + "|ñ");
                    contexto.Response.StatusCode = estado;
                    contexto.Response.OutputStream.Write(respuesta, 0, respuesta.Length);
                    contexto.Response.Close();
                });
                string html = llamada("http://127.0.0.1:" + puerto + "/pagina");
                // Waits at most ten seconds for the handler to finish writing before the listener
                // is closed.
                atender.Wait(10000);
                return html;
            }
            finally
            {
                servidor.Close();
            }
        }

        [Fact]
        public void GetPageHTMLCustom_SendsAgentAndReferer_AndReturnsTheBody_EvenOfAnError()
        {
            var plugin = new PELLAREL_Plugin();
            // A GET has no body, so the body field between the last separators is empty.
            Assert.Equal("GET|Agente/1.0|http://origen.test/||ñ", Servir(200, url => plugin.GetPageHTMLCustom(url, "Agente/1.0", "http://origen.test/")));
            // With status 404 the text must still be the response body, not an error.
            Assert.Equal("GET|Agente/2.0|http://otro.test/||ñ", Servir(404, url => plugin.GetPageHTMLCustom(url, "Agente/2.0", "http://otro.test/")));
        }

        [Fact]
        public void GetPageHTMLCustom_POST_SendsTheText_AndReturnsTheBody_EvenOfAnError()
        {
            var plugin = new PELLAREL_Plugin();
            Assert.Equal("POST|Agente/1.0|http://origen.test/|a=1&b=ñ|ñ", Servir(200, url => plugin.GetPageHTMLCustom_POST("a=1&b=ñ", url, "Agente/1.0", "http://origen.test/")));
            Assert.Equal("POST|Agente/1.0|http://origen.test/|x|ñ", Servir(500, url => plugin.GetPageHTMLCustom_POST("x", url, "Agente/1.0", "http://origen.test/")));
        }

        [Fact]
        public void FilenameIsOK_GivesFalseAndTheIndexOfTheBadCharacter()
        {
            int indice = -1;
            // The '/' in "ab/c" sits at index 2.
            Assert.False(PELLAREL_Plugin.FilenameIsOK("ab/c", false, ref indice));
            Assert.Equal(2, indice);
            Assert.True(PELLAREL_Plugin.FilenameIsOK("abc.m3u", false, ref indice));
        }
    }
}
