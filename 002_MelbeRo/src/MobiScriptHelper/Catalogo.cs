/*
 * Groups one catalog's tables: sections, blocks, models, 2D entities and 3D entities. All five are
 * built from the same application, catalog file and key. The class also keeps the application and
 * the file name, which it needs to count chapters and to save. Loading is left to the caller; only
 * models have a shortcut, CargaModelos.
 */
using KD.SDK;

namespace MelbeRo.MobiScriptHelper
{
    public class Catalogo
    {
        #region Instance variables.
        private TablaSecciones _Secciones;
        private TablaBloques _Bloques;
        private TablaModelos _Modelos;
        private TablaEntidades2D _Entidades2D;
        private TablaEntidades3D _Entidades3D;
        private Appli _Appli;
        private string _FicheroCatalogo;
        #endregion
         
        #region Constructors
        /// <summary>
        /// Creates the five tables in order, each getting the same appli, file and key.
        /// </summary>
        public Catalogo(KD.SDK.Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            this._Secciones = new TablaSecciones(appli, ficheroCatalogo, claveCatalogo);
            this._Bloques = new TablaBloques(appli, ficheroCatalogo, claveCatalogo);
            this._Modelos = new TablaModelos(appli, ficheroCatalogo, claveCatalogo);
            this._Entidades2D = new TablaEntidades2D(appli, ficheroCatalogo, claveCatalogo);
            this._Entidades3D = new TablaEntidades3D(appli, ficheroCatalogo, claveCatalogo);
            this._FicheroCatalogo = ficheroCatalogo;
            this._Appli = appli;
        }
        #endregion
        #region Accessors
        public MelbeRo.MobiScriptHelper.TablaSecciones Secciones
        {
            get { return this._Secciones; }
            set { this._Secciones = value; }
        }
        public MelbeRo.MobiScriptHelper.TablaBloques Bloques
        {
            get { return this._Bloques; }
            set { this._Bloques = value; }
        }
        public MelbeRo.MobiScriptHelper.TablaModelos Modelos
        {
            get { return this._Modelos; }
            set { this._Modelos = value; }
        }
        public MelbeRo.MobiScriptHelper.TablaEntidades2D Entidades2D
        {
            get { return this._Entidades2D; }
            set { this._Entidades2D = value; }
        }
        public MelbeRo.MobiScriptHelper.TablaEntidades3D Entidades3D
        {
            get { return this._Entidades3D; }
            set { this._Entidades3D = value; }
        }
        /// <summary>
        /// Counts the lines of the catalog's file table each time it is read, and gives 0 when no
        /// application is held.
        /// </summary>
        public int NCapitulos
        {
            get
            {
                if (this._Appli != null)
                {
                    return this._Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.eTId_Files, -1);
                }
                return 0;
            }
        }
        #endregion
        #region Otros
        /// <summary>
        /// Loads the models table with false as the argument and returns whatever Carga reports.
        /// </summary>
        public int CargaModelos()
        {
            return this._Modelos.Carga(false);
        }
        /// <summary>
        /// Saves the catalog to the file name given to the constructor and returns the result of
        /// FileSave.
        /// </summary>
        public bool Save()
        {
            return this._Appli.Catalog.FileSave(this._FicheroCatalogo);
        }
        #endregion
    }
}
