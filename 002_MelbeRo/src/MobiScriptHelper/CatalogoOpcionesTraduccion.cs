/*
 * Holds the translation settings that Dico reads: which text goes into the short description (one
 * of the TIPO_CARGA constants) and a method number. When no options were assigned, Dico's Opciones
 * getter creates one with both values set to 0.
 */
namespace MelbeRo.MobiScriptHelper
{
    public class CatalogoOpcionesTraduccion
    {
        public const int TIPO_CARGA_DESC_REFERENCIA = 0;
        public const int TIPO_CARGA_DESC_DESC_CORTA = 1;
        public const int TIPO_CARGA_DESC_DESC_LARGA = 2;
        /// <summary>
        /// With this value, Dico's reference-based translation goes ahead even when no article
        /// matches, and uses the catalog's own reference text.
        /// </summary>
        public const int TIPO_CARGA_SOLO_REF_CATALOGO = 3;
        /// <summary>
        /// Dico's reference-based translation writes an empty short description in this mode, so
        /// nothing is stored for it; the table-based translation writes no short text either.
        /// </summary>
        public const int TIPO_CARGA_NO_ESTABLECER = -1;

        private int _TipoCargaDescripcion;

        private int _Metodo;

        public CatalogoOpcionesTraduccion(int tipoCargaDescripcion, int metodo)
        {
            this._TipoCargaDescripcion = tipoCargaDescripcion;
            this._Metodo = metodo;
        }

        public int TipoCargaDescripcion
        {
            get { return this._TipoCargaDescripcion; }
            set { this._TipoCargaDescripcion = value; }
        }

        public int Metodo
        {
            get { return this._Metodo; }
            set { this._Metodo = value; }
        }
    }
}
