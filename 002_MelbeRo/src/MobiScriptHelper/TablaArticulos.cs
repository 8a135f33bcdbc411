/*
 * Keeps an ordered list of Articulo items for one catalog file and key, and resolves the Bloque
 * they belong to. With no parent given, BloquePadre builds one lazily: it creates a TablaBloques
 * for the same catalog, finds the first article's reference in the catalog article table, and
 * loads the block from that rank. AddWrite also writes each article at a rank and line before
 * appending it.
 */
using System.Collections.Generic;
using System.Linq;
using KD.SDK;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaArticulos: List<MelbeRo.MobiScriptHelper.Articulo>
    {
        private Appli _Appli;
        private KD.SDK.Catalog _Catalog;
        private string _FicheroCatalogo;
        private string _ClaveCatalogo;
        private Bloque _Parent;

        /// <summary>
        /// Block table shared by the BloquePadre getter and setter. Once set it is never replaced,
        /// even if a different parent is assigned later.
        /// </summary>
        private TablaBloques _TablaBloques;

        public TablaArticulos( Appli appli, string ficheroCatalogo, string claveCatalogo, Bloque parent = null )
        {
            _Appli          = appli;
            _Catalog        = _Appli.Catalog;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo  = claveCatalogo;
            _Parent         = parent;
        }

        public KD.SDK.Catalog CurrentCatalog
        {
            get
            {
                return _Catalog;
            }
        }

        public string FicheroCatalogo
        {
            get
            {
                return _FicheroCatalogo;
            }
            set
            {
                _FicheroCatalogo = value;
            }
        }

        public string ClaveCatalogo
        {
            get
            {
                return _ClaveCatalogo;
            }
            set
            {
                _ClaveCatalogo = value;
            }
        }

        public Bloque BloquePadre
        {
            get
            {
                if ( _Parent == null )
                {
                    if ( _TablaBloques == null )
                    {
                        _TablaBloques = new TablaBloques( _Appli, _FicheroCatalogo, _ClaveCatalogo, null );
                    }

                    _Parent = new Bloque( _TablaBloques, _FicheroCatalogo, _ClaveCatalogo );

                    // First throws on an empty list, so reading BloquePadre with no parent needs
                    // at least one article already added.
                    MelbeRo.MobiScriptHelper.Articulo varArticulo    = this.First();

                    int rank    = _Catalog.TableGetLineRankFromName( CatalogEnum.TableId.Article, -1, 0, varArticulo.Referencia, false );

                    _Parent.LoadFromArticleRank( rank );
                }
                else
                {
                    if ( _TablaBloques == null )
                    {
                        // With a parent already known, its Parent is reused as the block table, so
                        // both refer to the same TablaBloques.
                        _TablaBloques = _Parent.Parent;
                    }
                }
                return _Parent;
            }
            set
            {
                _Parent = value;
                if ( _TablaBloques == null )
                {
                    _TablaBloques = _Parent.Parent;
                }
            }
        }


        public void Add( string referencia, string sentido, int ancho, int profundidad, int altura )
        {
            MelbeRo.MobiScriptHelper.Articulo newArticulo = new Articulo( referencia, sentido, ancho, profundidad, altura, "", "", "" , this);
            this.Add( newArticulo );
        }

        public void AddWrite( string referencia, string sentido, int ancho, int profundidad, int altura, int rank, int linea )
        {
            MelbeRo.MobiScriptHelper.Articulo newArticulo = new Articulo( referencia, sentido, ancho, profundidad, altura, "", "", "", this  );
            // Write runs before the article is appended, so if it throws the list is left
            // unchanged.
            newArticulo.Write( rank, linea );
            this.Add( newArticulo );
        }

        /// <summary>
        /// Called on a TablaArticulos, this instance method is chosen over LINQ's Last, so an empty
        /// list gives the default value instead of an exception.
        /// </summary>
        public Articulo Last()
        {
            return this.LastOrDefault();
        }
    }
    
}
