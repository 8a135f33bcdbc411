/*
 * One entry of a translation table: a reference and a map from language name to text, plus a link
 * to the table that holds it. The map is created on the first read of Textos, so the table loader
 * can add entries to it directly.
 */
using System.Collections.Generic;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaTraduccionTexto
    {
        private string _Referencia;
        private Dictionary<string, string> _Textos;
        TablaTraduccion _Parent;

        public TablaTraduccionTexto(TablaTraduccion parent)
        {
            this._Parent = parent;
        }

        public string Referencia
        {
            get { return this._Referencia; }
            set { this._Referencia = value; }
        }

        public Dictionary<string, string> Textos
        {
            get { if(this._Textos == null)
                {
                    this._Textos = new Dictionary<string, string>();
                }
                return this._Textos; }
            set { this._Textos = value; }
        }
    }
}
