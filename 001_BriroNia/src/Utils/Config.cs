using System.Collections.Generic;
using System.IO;
using System.Linq;
using QuaneRix.Application;

namespace BriroNia.Utils
{
    /// <summary>
    /// Configuración del plug-in: el fichero PluginConfig.ini de su carpeta, sección [Config]. Las
    /// rutas relativas lo son a la carpeta del plug-in; las carpetas terminan en separador.
    /// </summary>
    public static class Config
    {
        private static List<string> _Languages;

        private static IniConfig Ini
        {
            get { return new IniConfig(PathPlugin + "PluginConfig.ini"); }
        }

        private static string Ruta(string clave, string porDefecto)
        {
            string valor = Ini.GetConfigValue(clave).Trim();
            return Path.Combine(PathPlugin, string.IsNullOrEmpty(valor) ? porDefecto : valor);
        }

        public static string PathPlugin
        {
            get { return Path.GetDirectoryName(typeof(Config).Assembly.Location) + Path.DirectorySeparatorChar; }
        }

        public static string PathImagesResources
        {
            get { return Ruta("PathImagesResources", "Images").TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar; }
        }

        public static string PathTranslation
        {
            get { return Ruta("PathTranslation", "Translations.txt"); }
        }

        public static string PathSceneXml
        {
            get { return Ruta("PathSceneXml", Path.Combine(Path.GetTempPath(), "escena.xml")); }
        }

        /// <summary>
        /// Los idiomas de la traducción, en el orden de sus columnas.
        /// </summary>
        public static List<string> Languages
        {
            get
            {
                if (_Languages == null)
                    _Languages = Ini.GetConfigValue("Languages").Split(';').Select(x => x.Trim()).Where(x => x != "").ToList();
                return _Languages;
            }
            set { _Languages = value; }
        }

        /// <summary>
        /// Las claves con las que el plug-in abre los catálogos cifrados.
        /// </summary>
        public static List<string> Claves
        {
            get { return Ini.GetConfigValue("Claves").Split(';').Where(x => x != "").ToList(); }
        }

        /// <summary>
        /// Añade una clave a la lista guardada.
        /// </summary>
        public static string NuevaClave
        {
            set
            {
                List<string> claves = Claves;
                if (!claves.Contains(value))
                    claves.Add(value);
                Ini.SetConfigValueWithEqReWrite("Config", "Claves", string.Join(";", claves));
            }
        }

        /// <summary>
        /// Versión de las reglas de especiales (1: las de la primera versión).
        /// </summary>
        public static int Version
        {
            get
            {
                int version;
                return int.TryParse(Ini.GetConfigValue("Version"), out version) ? version : 2;
            }
        }
    }
}
