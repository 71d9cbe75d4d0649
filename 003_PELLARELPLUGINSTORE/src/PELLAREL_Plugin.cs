/*
 * Wraps one shared WebClient to fetch pages by GET or POST with a caller-chosen Referer and
 * User-Agent, and validates file names against the platform's invalid-character sets. The
 * constructor creates the client through the Descargador_HTML property, which attaches the
 * progress handler; that handler stores the latest percentage as text in
 * Descargador_HTML_ProgressActual. Both page methods reset the headers on the same client, so
 * calls on one instance should not overlap. FilenameIsOK is static and touches no instance state.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace PELLAREL_PLUGIN_STORE
{

    public class PELLAREL_Plugin
    {
        // RECUERDA EL PLUGIN DEBE DE TENER LAS FIRMAS SIGUIENTES
        // PELLAREL_PLUGIN (ES LA CLASE Y EL NOMBRE DEL PLUGIN)
        // NOMBRE(string) : NOMBRE
        // ASYNC(bool) : ASYNC
        // ESTADO (string oque haga el plugin) ejemplo lo es... Cargando, actualizando, empacando, etc
        // IMPORTANTE EL CÓDIGO DEL PLUGIN DEBE DE SER UNA CLASE PUBLICA
        private string URL_TRABAJO_PLUGIN;
        public string NOMBRE;
        /// <summary>
        /// Declared as object but set to a boxed bool in the constructor, so readers must cast
        /// before use.
        /// </summary>
        public object ASYNC;
        public string ESTADO;
        private WebClient _Descargador_HTML;

        /// <summary>
        /// Routing every assignment through this setter moves the progress subscription to the new
        /// client, so a replaced client stops writing into Descargador_HTML_ProgressActual.
        /// </summary>
        private WebClient Descargador_HTML
        {
            get
            {
                return _Descargador_HTML;
            }
            set
            {
                if (_Descargador_HTML != null)
                {
                    _Descargador_HTML.DownloadProgressChanged -= Descargador_HTML_DownloadProgressChanged;
                }

                _Descargador_HTML = value;
                if (_Descargador_HTML != null)
                {
                    _Descargador_HTML.DownloadProgressChanged += Descargador_HTML_DownloadProgressChanged;
                }
            }
        }

        private string Descargador_HTML_ProgressActual;
        private string UserAgent_1;
        private string UserAgent_2;
        private string UserAgent_3;

        public PELLAREL_Plugin()
        {
            // Captured once at construction, so later changes to the process working directory do
            // not affect this value.
            URL_TRABAJO_PLUGIN = Directory.GetCurrentDirectory();
            NOMBRE = "Tienda";
            ASYNC = false;
            ESTADO = "";
            Descargador_HTML = new WebClient();
            Descargador_HTML_ProgressActual = "0%";
            UserAgent_1 = "Mozilla/5.0 (Android; Mobile; rv:30.0) Gecko/30.0 Firefox/30.0";
            UserAgent_2 = "Dalvik/1.6.0 (Linux; U; Android 4.4.2; TegraNote-P1640 Build/KOT49H)";
            UserAgent_3 = "Mozilla/5.0 (Windows NT 6.3; rv:36.0) Gecko/20100101 Firefox/36.0";
        }

        /// <summary>
        /// Deletes the file only when it exists, so a missing path is not an error; the return
        /// value is always null.
        /// </summary>
        public object BorrarSiExiste(string RutaOrigen)
        {
            if (File.Exists(RutaOrigen))
                File.Delete(RutaOrigen);

            return null;
        }

        private void Descargador_HTML_DownloadProgressChanged(object sender, System.Net.DownloadProgressChangedEventArgs e)
        {
            // Stored as text with a percent sign, for example 42 becomes "42%"; it starts at "0%"
            // from the constructor.
            Descargador_HTML_ProgressActual = e.ProgressPercentage + "%";
        }

        public string GetPageHTMLCustom(string URL, string UserAgent_Custom, string Referer_Custom)
        {
            string HTML = "";
            Descargador_HTML.Encoding = Encoding.UTF8;
            // Clearing first keeps the Referer and User-Agent of an earlier call on this shared
            // client from leaking into this request.
            Descargador_HTML.Headers.Clear();
            Descargador_HTML.Headers[HttpRequestHeader.Referer] = Referer_Custom;
            Descargador_HTML.Headers[HttpRequestHeader.UserAgent] = UserAgent_Custom;

            try
            {
                HTML = Descargador_HTML.DownloadString(URL);
            }
            catch (WebException ex)
            {
                // An HTTP error status such as 404 still carries a body, which is returned as the
                // page; failures with no response leave HTML as "", and exceptions other than
                // WebException propagate to the caller.
                if (ex.Response != null)
                {
                    using (StreamReader sr = new StreamReader(ex.Response.GetResponseStream()))
                    {
                        HTML = sr.ReadToEnd();
                    }
                }
            }

            return HTML;
        }



        /// <summary>
        /// Same header handling and error-body fallback as GetPageHTMLCustom, but sends POST as the
        /// request body through UploadString; the UTF-8 setting applies to both the body sent and
        /// the text read back.
        /// </summary>
        public string GetPageHTMLCustom_POST(string POST, string URL, string UserAgent_Custom, string Referer_Custom)
        {
            string HTML = "";
            Descargador_HTML.Encoding = Encoding.UTF8;
            Descargador_HTML.Headers.Clear();
            Descargador_HTML.Headers[HttpRequestHeader.Referer] = Referer_Custom;
            Descargador_HTML.Headers[HttpRequestHeader.UserAgent] = UserAgent_Custom;


            try
            {
                HTML = Descargador_HTML.UploadString(URL, POST);
            }
            catch (WebException ex)
            {
                if (ex.Response != null)
                {
                    using (StreamReader sr = new StreamReader(ex.Response.GetResponseStream()))
                    {
                        HTML = sr.ReadToEnd();
                    }
                }
            }


            return HTML;
        }


        /// <summary>
        /// Returns true when no invalid character is found; on failure firstCharIndex receives the
        /// position of the offending character.
        /// </summary>
        public static bool FilenameIsOK(string fileName, [Optional, DefaultParameterValue(false)] bool allowPathDefinition, [Optional, DefaultParameterValue(0)] ref int firstCharIndex)
        {
            // Contains path definition? Is full path?
            // Path.GetFileName("./fname.ext") -> "fname.ext"
            // Path.GetDirectoryName("./fname.ext") -> "."
            // Path.GetFileName("relpath/fname.ext") -> "fname.ext"
            // Path.GetDirectoryName("relpath/fname.ext") -> "relpath"
            // Path.GetFileName("c:/fname.ext") -> "fname.ext"
            // Path.GetDirectoryName("c:/fname.ext") -> "c:/"
            // Path.GetFileName("c:/relpath/fname.ext") -> "fname.ext"
            // Path.GetDirectoryName("c:/relpath/fname.ext") -> "c:/relpath"
            // http://msdn.microsoft.com/library/windows/desktop/aa365247(v=vs.85).aspx#maxpath
            string name = string.Empty;
            string path = string.Empty;
            // Without path definition the whole input is checked as a bare name and path stays
            // empty, so any separator counts as an invalid file-name character.
            if (allowPathDefinition == true)
            {
                name = Path.GetFileName(fileName);
                path = Path.GetDirectoryName(fileName);
            }
            else
            {
                name = fileName;
            }

            // Verify variable is valid
            if (Microsoft.VisualBasic.Information.IsNothing(firstCharIndex) == false)
            {
                // Intersect keeps the order of name, so First is the earliest invalid character in
                // the name.
                IEnumerable<char> f = name.Intersect(Path.GetInvalidFileNameChars());
                if (f.Any())
                {
                    // The index is offset by the text before the file name, the separator included,
                    // so that it points into the full input.
                    firstCharIndex = fileName.Length - name.Length + name.IndexOf(f.First());
                    return false;
                }
                else
                {
                    // If we didn't find the problem in the filename, continue with the directory path
                    f = path.Intersect(Path.GetInvalidPathChars());
                    if (f.Any())
                    {
                        // The directory part is only checked when the name part passed, so a bad
                        // name is reported first.
                        firstCharIndex = path.IndexOf(f.First());
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
            }
            else
            {
                // Boolean-only check of both parts, leaving firstCharIndex untouched.
                return (name.Intersect(Path.GetInvalidFileNameChars()).Any() == false) && (path.Intersect(Path.GetInvalidPathChars()).Any() == false);
            }
        }
    }
}
