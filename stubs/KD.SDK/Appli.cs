// Stand-in for the CAD host's SDK: the application object. Every Appli of the process attaches to
// the one host session, as a plug-in's Appli attaches to the running host.
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace KD.SDK
{
    public class Appli
    {
        internal class SesionHost
        {
            public Scene Scene = new Scene();
            public Catalog Catalog = new Catalog();
            public Dico Dico = new Dico();
            public string Idioma = "ESP";
            public Dictionary<string, Catalog> Catalogos = new Dictionary<string, Catalog>();
        }

        internal static readonly SesionHost Sesion = new SesionHost();

        public Scene Scene
        {
            get { return Sesion.Scene; }
        }

        public Catalog Catalog
        {
            get { return Sesion.Catalog; }
        }

        public Dico Dico
        {
            get { return Sesion.Dico; }
        }

        public string GetLanguage()
        {
            return Sesion.Idioma;
        }

        /// <summary>
        /// The host's part: the language the user works in.
        /// </summary>
        public void SetLanguage(string idioma)
        {
            Sesion.Idioma = idioma;
        }

        public string AppliGetInfo(AppliEnum.Info info)
        {
            string carpeta = Path.Combine(Path.GetTempPath(), "kdhost") + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(carpeta);
            return carpeta;
        }

        /// <summary>
        /// Exports from the named catalogue the resource named like the destination file.
        /// </summary>
        public bool CatalogExportResourceFromName(string catalogName, string destFile, bool overwrite)
        {
            Catalog catalogo = Sesion.Catalogos.Values.FirstOrDefault(
                c => c.GetInfo(CatalogEnum.InfoId.CATALOG_NAME) == catalogName || c.GetInfo(CatalogEnum.InfoId.nonAppFileName) == catalogName);
            return catalogo != null && catalogo.ExportaRecurso(Path.GetFileName(destFile), destFile);
        }

        /// <summary>
        /// The file of the loaded catalogue that holds the reference as an article or a block.
        /// </summary>
        public string CatalogGetInfo(string objectRef, CatalogEnum.InfoId id)
        {
            var par = Sesion.Catalogos.FirstOrDefault(c => c.Value.Contiene(objectRef));
            return par.Key ?? "";
        }
    }

    /// <summary>
    /// Stand-in for the host's dictionary access across catalogues.
    /// </summary>
    public class Dico
    {
        /// <summary>
        /// The key's text in the session language, from the dictionary of the catalogue loaded
        /// from that file; the key itself when there is none.
        /// </summary>
        public string GetStringFromKey(string key, string catalogFile)
        {
            Catalog catalogo;
            if (string.IsNullOrEmpty(catalogFile) || !Appli.Sesion.Catalogos.TryGetValue(Path.GetFullPath(catalogFile), out catalogo))
                return key;
            return catalogo.TextoDeClave(key, Appli.Sesion.Idioma);
        }
    }
}
