/*
 * Builds, for one article, a list of its price columns grouped by the group tag in each column
 * title. Titles come from the catalog's price table and values come from the article's price
 * entry.
 */
namespace MelbeRo.MobiScriptHelper
{
    public class ArticuloPrecioHelper
    {
        private Articulo _Articulo;
        private KD.SDK.Catalog _Catalog;
        private ListaArticuloPrecioGrupo _ListaArticuloPrecioGrupo;

        /// <summary>
        /// Empty string when no article is set.
        /// </summary>
        public string Referencia
        {
            get
            {
                string referencia = "";
                if (_Articulo != null)
                {
                    referencia = _Articulo.Referencia;
                }

                return referencia;
            }
        }

        public ArticuloPrecioHelper(Articulo articulo, KD.SDK.Catalog catalog)
        {
            _Articulo = articulo;
            _Catalog = catalog;

            // Groups are built at construction only if the article's PrecioItem lookup finds an
            // entry; otherwise the list stays empty until Inicializa is called.
            if (_Articulo.PrecioItem != null)
            {
                Inicializa();
            }
        }

        public Articulo Articulo
        {
            get { return _Articulo; }
            set { _Articulo = value; }
        }

        /// <summary>
        /// Lista con los precios y sus agrupaciones o NoAgrupables.
        /// </summary>
        public ListaArticuloPrecioGrupo ListaArticuloPrecioGrupo
        {
            get
            {
                // Created on demand, so this getter never returns null.
                if (_ListaArticuloPrecioGrupo == null)
                {
                    _ListaArticuloPrecioGrupo = new ListaArticuloPrecioGrupo();
                }
                return _ListaArticuloPrecioGrupo;
            }
            set
            {
                _ListaArticuloPrecioGrupo = value;
            }
        }

        /// <summary>
        /// Inicializa la lista de precios.
        /// </summary>
        public void Inicializa()
        {
            if(_Articulo.PrecioItem.Precios != null)
            {
                _ListaArticuloPrecioGrupo = new ListaArticuloPrecioGrupo();
                // A missing rank is looked up by the article's Referencia in the articles table
                // and stored back on the article, so the title lookups below have a row.
                if(_Articulo.Rank <= 0)
                {
                    _Articulo.Rank = _Catalog.TableGetLineRankFromName((KD.SDK.CatalogEnum.TableId)Tabla.Articulos, -1, 0, _Articulo.Referencia, false);
                }
                int totalColumnas = _Articulo.PrecioItem.Precios.Count;
                // Skips columns 0 and 1. In ListaArticuloPrecioGrupo.Add, the column titled
                // "Precio" becomes PrecioColumnaInit. Grouped columns are kept once per group and
                // price, and are dropped when the price is empty or "0". Ungrouped columns are
                // kept once per title.
                for (int i = 2; i < _Articulo.PrecioItem.Precios.Count; i++)
                {
                    string columnName = this._Catalog.TableGetColumnTitle((KD.SDK.CatalogEnum.TableId)Tabla.Precios, -1, _Articulo.Rank, totalColumnas, i);
                    _ListaArticuloPrecioGrupo.Add(columnName, _Articulo.PrecioItem.Precios[i]);
                }
            }
        }
    }
}
