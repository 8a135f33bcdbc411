using System;
using System.Collections.Generic;
using System.Linq;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// Translation rows keyed by reference prefix, with one text per language.
    /// </summary>
    public class TablaTraduccion: List<TablaTraduccionTexto>
    {
        private KD.SDK.Catalog _Catalog;
        private string _Fichero;
        private List<string> _Idiomas;
        private string _IdiomaTraduccion;

        public List<string> Idiomas
        {
            get { return this._Idiomas; }
            set { this._Idiomas = value; }
        }
        public string IdiomaTraduccion
        {
            get { return this._IdiomaTraduccion; }
            set { this._IdiomaTraduccion = value; }
        }

        public TablaTraduccion(string fichero, KD.SDK.Catalog catalog, int colReferencia = 0, bool idiomaEnCabecera = false )
        {
            this._Catalog = catalog;
            this._Fichero = fichero;
            // The language list exists only when a file name is given; otherwise
            // ComprobarIdiomaTraduccion would dereference null.
            if (!String.IsNullOrEmpty(this._Fichero))
            {
                this._Idiomas = new List<string>();
            }
        }

        /// <summary>
        /// Returns whether the language is listed, and selects it only in that case.
        /// </summary>
        public bool ComprobarIdiomaTraduccion(string idioma)
        {
            bool Contenido = this._Idiomas.Contains(idioma);

            if (Contenido)
            {
                this._IdiomaTraduccion = idioma;
            }
            return Contenido;

        }
    }
}
