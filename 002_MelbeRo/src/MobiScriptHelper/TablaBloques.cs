using KD.SDK;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// --BLOQUES--
    /// Clase que representa los bloques de un catalogo de VellerelWin. (equivale a la Tabla de bloques de UNA seccion)
    /// </summary>
    public class TablaBloques : List<Bloque>
    {
        private KD.SDK.Appli _Appli;
        private KD.SDK.Catalog _Catalog;

        private int _Rank;

        /// <summary>
        /// Numero total de articulos que contiene la tabla de bloques (que al ser el total no es equivalente a la cantidad de lineas = bloques)
        /// </summary>
        private int _NArticulos = -1;

        public TablaBloques(KD.SDK.Appli appli, string ficheroCatalogo, string claveCatalogo, Seccion secc = null)
        {
            this._Appli = appli;
            this._Catalog = appli.Catalog;
            this._FicheroCatalogo = ficheroCatalogo;
            this._ClaveCatalogo = claveCatalogo;
            this._Parent = secc;

            _ListadoArticulos = new List<Articulo>();
        }

        public KD.SDK.Appli CurrentAppli
        {
            get { return _Appli; }
        }

        public KD.SDK.Catalog CurrentCatalog
        {
            get { return _Appli.Catalog; }
        }

        public int Rank
        {
            get { return _Rank; }
            set { _Rank = value; }
        }

        public int NArticulos
        {
            get
            {
                if (this._NArticulos < 0)
                {
                    this._NArticulos = this.Sum(x => x.NArticulos);
                }
                return this._NArticulos;
            }
        }

        private string _FicheroCatalogo;
        public string FicheroCatalogo
        {
            get { return _FicheroCatalogo; }
            set { _FicheroCatalogo = value; }
        }

        private string _ClaveCatalogo;
        public string ClaveCatalogo
        {
            get { return _ClaveCatalogo; }
            set { _ClaveCatalogo = value; }
        }

        private Seccion _Parent;
        public Seccion ParentSeccion
        {
            get { return _Parent; }
        }

        /// <summary>
        /// Metodo que carga todos los bloques de un catalogo (todos los bloques de catalogo para todas las secciones o capitulo)
        /// </summary>
        public void Carga()
        {
            int nSecc = _Catalog.TableGetLinesNb((KD.SDK.CatalogEnum.TableId)Tabla.Secciones, -1);
            List<Bloque> bloques = new List<Bloque>();
            for (int rankSecc = 0; rankSecc < nSecc; rankSecc++)
            {
                // Each call clears the list, so each section's blocks are kept aside.
                this.LoadByRank(rankSecc);
                bloques.AddRange(this);
            }
            this.Clear();
            this.AddRange(bloques);
        }

        /// <summary>
        /// Metodo que calcula y carga todos los bloques de una seccion, a partir de su posicion en la tabla de secciones, y carga todos sus articulos, seleccionando o no si quieres carga sus precios tambien.
        /// </summary>
        /// <param name="rank">Rank del bloque que quieres carga</param>
        public void LoadByRank(int rank, bool loadPrices = false)
        {
            this.Clear();
            _ListadoArticulos = null;
            this.Rank = rank;

            int nBlocks = _Appli.Catalog.TableGetLinesNb((KD.SDK.CatalogEnum.TableId)Tabla.Bloques, rank);
            int rankArticulos = RankArticulos(rank);
            int nBlocksAcumulado = 0;

            Bloque tb = null;
            for (int bloque = 0; bloque < nBlocks; bloque++)
            {
                tb = new Bloque(this, this._FicheroCatalogo, this._ClaveCatalogo);
                // Set before Read, which may replace it with the value on the line.
                tb.NBloques = nBlocks;
                tb.Read(rank, bloque);
                // Each block's first article row is the section's start plus the NBloques of the
                // blocks read before it; for NBloques 2 and 3 the starts are base, base+2 and
                // base+5.
                tb.RankArticulos = rankArticulos + nBlocksAcumulado;
                nBlocksAcumulado += tb.NBloques;
                tb.LoadArticulos(loadPrices);
                this.Add(tb);
            }
        }

        /// <summary>
        /// Calcula el rank del catalogo Articulos cuando hemos cambiado de capitulo, y el TablaCatalogo.Carga() no lo ha generado
        /// </summary>
        /// <param name="capitulo"></param>
        private int RankArticulos(int capitulo)
        {
            int rankArticulos = 0;
            // Sums the article counts of every block in all earlier sections to give the section's
            // first article row.
            for (int indexSecciones = 0; indexSecciones < capitulo; indexSecciones++)
            {
                int total = _Appli.Catalog.TableGetLinesNb((KD.SDK.CatalogEnum.TableId)Tabla.Bloques, indexSecciones); //total de bloques en la seccion
                for (int indexBloques = 0; indexBloques < total; indexBloques++)
                {
                    int rankArticulosPredecesores;
                    // A cell that does not parse counts as 0.
                    int.TryParse(_Appli.Catalog.TableGetLineInfo((KD.SDK.CatalogEnum.TableId)Tabla.Bloques, indexSecciones, indexBloques, (int)TablaBloquesCol.Articulos), out rankArticulosPredecesores);
                    rankArticulos += rankArticulosPredecesores;
                }
            }

            return rankArticulos;
        }

        private List<Articulo> _ListadoArticulos;
        public List<Articulo> ListadoArticulos
        {
            get
            {
                if (_ListadoArticulos == null)
                {
                    _ListadoArticulos = new List<Articulo>();
                }
                // Built once from the blocks, and again after LoadByRank; it is not rebuilt after
                // Add while it holds items.
                if (_ListadoArticulos.Count == 0)
                {
                    foreach (Bloque item in this)
                    {
                        _ListadoArticulos.AddRange(item.Articulos.ToList());
                    }
                }
                return _ListadoArticulos;
            }
        }

        public Bloque AddByCodigo(string code, string script, string reference, int nBlocks, string instalType, int alturaInstal, string tarificacion, string familia, string longDescription, int rank, int line)
        {
            this.Add(code, script, reference, nBlocks, instalType, alturaInstal, tarificacion, familia, longDescription);
            Bloque blo = this.Last();
            blo.WriteByCodigo(rank, line);

            return blo;
        }

        public void AddWrite(Bloque bloque, int rank, int line, ref int rankArticulos, bool insert = false)
        {
            this.Add(bloque.Codigo, bloque.Script, bloque.DescripcionCorta, bloque.NBloques, "", bloque.AlturaInstal, bloque.Tarificacion, bloque.Familia, bloque.Descripcion);
            Bloque blo = this.Last();
            blo.Write(rank, line, insert);
            int indiceUltimoArticulo = -1;

            //Añadimos los articulos que estuviesemos usando
            foreach (Articulo item in bloque.Articulos)
            {
                // A negative value asks for the section's start to be computed, and the result is
                // stored back through ref.
                if (rankArticulos < 0)
                {
                    rankArticulos = this.RankArticulos(rank);
                }
                blo.RankArticulos = rankArticulos;
                // Rows go one after another from rankArticulos: 0, 1, 2 for three articles.
                blo.Articulos.AddWrite(item.Referencia, item.Sentido, item.Ancho, item.Profundidad, item.Altura, -1, rankArticulos + (indiceUltimoArticulo += 1));
            }

            // Advances by the block's NBloques, not by how many articles were written.
            rankArticulos += bloque.NBloques;
        }

        public void AddWrite(string reference, int nBlocks, int alturaInstal, string tarifacion, string familia, string descripcion, int rank, int line)
        {
            this.Add("", "", reference, nBlocks, "", alturaInstal, tarifacion, familia, descripcion);
            this.Last().Write(rank, line, false);
        }

        public void Add(string reference, int nBlocks, int alturaInstal, string tarifacion, string familia, string descripcion)
        {
            this.Add("", "", reference, nBlocks, "", alturaInstal, tarifacion, familia, descripcion);
        }

        public void Add(string code, string script, string reference, int nBlocks, string instalType, int alturaInstal, string tarificacion, string familia, string longDescription)
        {
            Bloque tb = new Bloque(code, script, reference, nBlocks, instalType, alturaInstal, tarificacion, familia, longDescription, this);
            this.Add(tb);
        }

        public Bloque Last()
        {
            return this.LastOrDefault();
        }

        public void BorrarScript(int rank, int line)
        {
            this.BorrarScripts(rank, line);
        }

        public void BorrarScripts(int rank, int line, int nScripts = 1)
        {
            Bloque tb = new Bloque(this);
            // A temporary block is used only to delete lines; this list is not changed.
            tb.DeleteLines(rank, line, nScripts);
        }
    }
}
