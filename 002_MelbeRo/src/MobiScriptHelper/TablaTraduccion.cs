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
        private List<string> _Idiomas = new List<string>();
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
            // Without a file name the language list stays empty.
            if (!String.IsNullOrEmpty(this._Fichero))
            {
                this._Idiomas = new List<string>();
                Carga(colReferencia, idiomaEnCabecera);
            }
        }

        /// <summary>
        /// Lee el fichero de traducciones (texto separado por tabuladores). Con el idioma en la
        /// cabecera, la primera fila da el idioma de cada columna y cada fila siguiente la referencia
        /// (en colReferencia) y sus textos; si no, cada fila es referencia, idioma y texto, a partir
        /// de colReferencia.
        /// </summary>
        private void Carga(int colReferencia, bool idiomaEnCabecera)
        {
            if (!System.IO.File.Exists(this._Fichero))
                return;
            string[] lineas = System.IO.File.ReadAllLines(this._Fichero);
            string[] cabecera = idiomaEnCabecera && lineas.Length > 0 ? lineas[0].Split('\t') : null;
            foreach (string linea in lineas.Skip(idiomaEnCabecera ? 1 : 0).Where(x => x.Trim() != ""))
            {
                string[] campos = linea.Split('\t');
                if (campos.Length <= colReferencia)
                    continue;
                TablaTraduccionTexto texto = this.FirstOrDefault(x => x.Referencia == campos[colReferencia]);
                if (texto == null)
                {
                    texto = new TablaTraduccionTexto(this) { Referencia = campos[colReferencia] };
                    this.Add(texto);
                }
                for (int c = 0; c < campos.Length; c++)
                {
                    if (cabecera != null && c != colReferencia && c < cabecera.Length)
                        texto.Textos[cabecera[c]] = campos[c];
                    else if (cabecera == null && c == colReferencia + 2)
                        texto.Textos[campos[c - 1]] = campos[c];
                }
            }
            this._Idiomas.AddRange(this.SelectMany(x => x.Textos.Keys).Distinct());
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
