using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BriroNia.Utils;

namespace BriroNia.Forms
{
    /// <summary>
    /// Utilidades de los formularios: textos, colocación de controles y traducción.
    /// </summary>
    public static class Extensions
    {
        public static string CapitalizaPrimeraLetra(this string texto)
        {
            return string.IsNullOrEmpty(texto) ? texto : char.ToUpper(texto[0]) + texto.Substring(1);
        }

        /// <summary>
        /// La posición que centra el control dentro del panel.
        /// </summary>
        public static Point CenterControlInPanel(this Control panel, Control control)
        {
            return new Point((panel.Width - control.Width) / 2, (panel.Height - control.Height) / 2);
        }

        /// <summary>
        /// El fichero de traducción: el de la aplicación, u otro de su carpeta con ese nombre.
        /// </summary>
        public static string TraduceFile(KD.SDK.Appli appli, string nombre)
        {
            return string.IsNullOrEmpty(nombre) ? Config.PathTranslation : Path.Combine(Path.GetDirectoryName(Config.PathTranslation), nombre);
        }

        /// <summary>
        /// Traduce el texto de cada control del formulario con las traducciones de la aplicación.
        /// </summary>
        public static void TraduceGeneric(Control control, KD.SDK.Appli appli, string nombre)
        {
            if (Plugin.Traduce == null)
                return;
            foreach (Control hijo in Controles(control))
            {
                if (!string.IsNullOrEmpty(hijo.Text) && !(hijo is TextBox))
                    hijo.Text = Plugin.Traduce.TraduceText(hijo.Text);
            }
        }

        internal static IEnumerable<Control> Controles(Control control)
        {
            foreach (Control hijo in control.Controls)
            {
                yield return hijo;
                foreach (Control nieto in Controles(hijo))
                    yield return nieto;
            }
        }
    }

    public static class ExtensionsTraduce
    {
        /// <summary>
        /// Escribe un fichero de traducción con los textos de los controles del formulario, cada uno
        /// en todos los idiomas.
        /// </summary>
        public static void GenerateFile(Control control, string fichero)
        {
            List<string> idiomas = Config.Languages;
            var lineas = new List<string> { "\"" + string.Join("\";\"", idiomas) + "\"" };
            foreach (string texto in Extensions.Controles(control).Where(c => !(c is TextBox)).Select(c => c.Text).Where(t => !string.IsNullOrEmpty(t)).Distinct())
                lineas.Add(string.Join(";", idiomas.Select(i => "\"" + texto + "\"")));
            File.WriteAllLines(fichero, lineas);
        }
    }
}
