/*
 * A list of Entidad2D items tied to one catalog. It keeps the application, that application's
 * catalog, the catalog file and key, and a Rank that starts at -1, and exposes them read-only
 * except Rank. When no file name is given, the constructor uses the file name the catalog reports
 * instead.
 */
using KD.SDK;
using System;
using System.Collections.Generic;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaEntidades2D : List<Entidad2D>
    {
        #region Instance variables
        private Catalog _Catalog;
        private Appli _Appli;
        private string _FicheroCatalogo;
        private string _ClaveCatalogo;
        /// <summary>
        /// Starts at -1 and is changed only through the Rank setter.
        /// </summary>
        private int _Rank = -1;
        #endregion


        #region Constructors
        public TablaEntidades2D(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            this._Appli = appli;
            this._Catalog = appli.Catalog;
            this._FicheroCatalogo = ficheroCatalogo;
            this._ClaveCatalogo = claveCatalogo;

            // An empty or null file name is replaced by the catalog's own file info, so later
            // users of FicheroCatalogo get a file name whenever the catalog reports one.
            if (String.IsNullOrEmpty(this._FicheroCatalogo))
            {
                this._FicheroCatalogo = this._Catalog.GetInfo(KD.SDK.CatalogEnum.InfoId.eCId_File);
            }
        }
        #endregion

        #region Accessors
        public Catalog CurrentCatalog
        {
            get
            {
                return this._Catalog;
            }
        }
        public string FicheroCatalogo
        {
            get
            {
                return this._FicheroCatalogo;
            }
        }
        public string ClaveCatalogo
        {
            get
            {
                return this._ClaveCatalogo;
            }
        }
        public int Rank
        {
            get { return this._Rank; }
            set { this._Rank = value; }
        }
        #endregion
    }
}
