/*
 * Loads and edits the T_GROUPS table of a KD catalog as a list of Seccion objects that share this
 * table's application, catalog, file name and key. Sections are read by rank, name or code through
 * Seccion's own load methods. They are written by first appending a new Seccion to the list and
 * then having that last item write itself; AddWrite with a Seccion also writes its blocks into
 * that new copy. The article count and article list are gathered from all sections on first access
 * and then cached.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using KD.SDK;
using static KD.SDK.CatalogEnum;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaSecciones : List<Seccion>
    {        
        private Appli _Appli;
        private Catalog _Catalog;
        private int _Rank;
        private string _NombreFicheroCatalogo;
        private string _NombreCatalogo;
        private string _FicheroCatalogo;
        private string _ClaveCatalogo;
        private List<Articulo> _ListadoArticulos;
        /// <summary>
        /// -1 marks the count as not yet computed.
        /// </summary>
        private int _NArticulos = -1;

        public TablaSecciones()
        {
            
        }

        /// <summary>
        /// Path and name are read from whatever the catalog held before this call. The file is
        /// loaded with the key only when T_GROUPS has no lines.
        /// </summary>
        public TablaSecciones(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            _Catalog = appli.Catalog;
            _Appli = appli;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
            _NombreFicheroCatalogo = appli.Catalog.GetInfo(KD.SDK.CatalogEnum.InfoId.CATALOG_PATH);
            _NombreCatalogo = appli.Catalog.GetInfo(KD.SDK.CatalogEnum.InfoId.CATALOG_NAME);
            if (Secciones == 0)
            {
                appli.Catalog.FileLoad(ficheroCatalogo, claveCatalogo);
            }
        }

        public Appli CurrentAppli
        {
            get { return _Appli; }
        }
       
        public Catalog CurrentCatalog
        {
            get { return _Catalog; }
        }
        public int Rank
        {
            get { return _Rank; }
            set { _Rank = value; }
        }
        public string FicheroCatalogo
        {
            get { return _FicheroCatalogo; }
            set { _FicheroCatalogo = value; }
        }
        public string ClaveCatalogo
        {
            get { return _ClaveCatalogo; }
            set { _ClaveCatalogo = value; }
        }
        public string NombreFicheroCatalogo
        {
            get { return _NombreFicheroCatalogo; }
            set { _NombreFicheroCatalogo = value; }
        }

        /// <summary>
        /// Queries the catalog on every access, so it reflects the catalog rather than the list.
        /// </summary>
        public int Secciones
        {
            get
            {
                return _Catalog.TableGetLinesNb(TableId.T_GROUPS);
            }
        }

        public int NArticulos
        {
            get
            {
                // Computed once on first read. Sections added or removed afterwards change neither
                // this count nor the cached article list below.
                if (_NArticulos < 0)
                {
                    _NArticulos = this.Sum(x => x.NArticulos);
                }
                return _NArticulos;
            }
        }

        public List<Articulo> ListadoArticulos
        {
            get 
            {
                if (_ListadoArticulos == null)
                {
                    _ListadoArticulos = new List<Articulo>();
                    foreach (Seccion seccion in this)
                    {
                        _ListadoArticulos.AddRange(seccion.ListadoArticulos);
                    }
                }
                return _ListadoArticulos; 
            }
        }
        
        public void Carga()
        {            
            LoadSecciones();
        }
        public void CargaPorNombres(List<string> nombresSecciones)
        {
            foreach (string nombreSeccion in nombresSecciones)
            {
                LoadByName(nombreSeccion);
            }
        }
        public void CargaPorCodigos(List<string> nombresCodigos)
        {
            foreach (string nombreCodigos in nombresCodigos)
            {
                LoadByCode(nombreCodigos);
            }
        }
        public void LoadByRank(int rank, bool loadPrices = false, bool loadOcultos = true)
        {
            Seccion seccion = new Seccion(this) { Rank = rank };
            seccion.LoadSeccionByRank(rank, loadPrices, loadOcultos);
            // Keeps the section only if it has a reference or at least one block, so empty table
            // lines are skipped.
            if (!string.IsNullOrEmpty(seccion.Referencia) || seccion.NBloques > 0)
            {
                Add(seccion);
            }
        }
        public void LoadByName(string name)
        {
            // Null or empty names are skipped; any other name adds a section whatever the load
            // found.
            if (!string.IsNullOrEmpty(name))
            {
                Seccion seccion = new Seccion(this);
                seccion.LoadSeccionByName(name, true);
                Add(seccion);
            }
        }
        public void LoadByCode(string code)
        {
            if (!string.IsNullOrEmpty(code))
            {
                Seccion seccion = new Seccion(this);
                seccion.LoadSeccionByCode(code, true);
                Add(seccion);
            }
        }
        ///Añade y escribe una sección oculta (referencia con prefijo @). Sin rango, se escribe tras la última línea de la tabla de secciones.
        public void AddOculta(string codigo, string referencia, int nb, int rank, int line)
        {
            if (rank < 0)
            {
                line = _Catalog.TableGetLinesNb(TableId.T_GROUPS);
            }
            AddWrite(codigo, "@" + referencia, nb, rank, line);
        }
        /// <summary>
        /// Escritura y añadido a una sección pasando sus propiedades.
        /// </summary>
        /// <param name="codigo"></param>
        /// <param name="referencia"></param>
        /// <param name="nb"></param>
        public void AddWrite(string codigo, string referencia, int nb)
        {
            Seccion seccion = new Seccion(codigo, referencia, nb, this);
            AddWrite(seccion);
        }

        /// <summary>
        /// Añade la sección indicada y modifica el catálogo para añadir dicha sección y sus bloques.
        /// </summary>
        public void AddWrite(Seccion seccion, bool insert = false)
        {
            
            // Writes the section at rank 0 and at the line held in seccion.Rank. The copy appended
            // to the list, not the argument, becomes the owner of the written blocks.
            AddWrite(seccion.Codigo, seccion.Referencia, seccion.NBloques, 0, seccion.Rank, insert);
            Seccion seccionA = Enumerable.Last(this);

            int ibloque = -1;

            int bout = -1;
            foreach (Bloque bloque in seccion.Bloques)
            {
                ibloque++;
                
                if (bloque.Rank < 0)
                {
                    bloque.Rank = seccion.Rank;
                    bloque.Line = ibloque;
                }

                // bout is passed by reference to every block's write, so each call sees the value
                // the previous call left in it.
                seccionA.Bloques.AddWrite(bloque, bloque.Rank, bloque.Line, ref bout, false);
            }
        }
        /// <summary>
        /// Añade la sección indicada y modifica el catálogo para añadir dicha sección.
        /// </summary>
        public void AddWrite(string codigo, string referencia, int nb, int rank, int line, bool insert = false)
        {
            // The section is appended before it is written, so it remains in the list even if the
            // write throws.
            Add(codigo, referencia, nb);
            Seccion seccion = Enumerable.Last(this);
            if (seccion != null)
            {
                seccion.WriteByReferenciaComp(rank, line, insert);
            }
        }
        public void Add(string codigo, string referencia, int nb)
        {
            Seccion seccion = new Seccion(codigo, referencia, nb, this);
            Add(seccion);
        }
        /// <summary>
        /// Returns null on an empty list. Other methods call Enumerable.Last explicitly because
        /// this property already takes the name Last on this class.
        /// </summary>
        public Seccion Last
        {
            get
            {
                return this.LastOrDefault();
            }
        }
        public string NombreCatalogo
        {
            get { return _NombreCatalogo; }
            set { _NombreCatalogo = value; }
        }
        public void LoadSecciones(bool loadPrices = false, bool loadOcultos = true)
        {
            // Clears the list and rebuilds it from every line of T_GROUPS, dropping the lines that
            // LoadByRank rejects.
            Clear();
            int nSecciones = _Catalog.TableGetLinesNb(KD.SDK.CatalogEnum.TableId.T_GROUPS);
            for (int i = 0; i < nSecciones; i++)
            {
                LoadByRank(i, loadPrices, loadOcultos);
            }
        }
        public void LoadSeccionPorNombre(string nombre, bool loadPrices = false, bool loadOcultos = true)
        {
            Clear();
            int nSecciones = _Catalog.TableGetLinesNb(KD.SDK.CatalogEnum.TableId.T_GROUPS);
            for (int i = 0; i < nSecciones; i++)
            {
                LoadByRank(i, loadPrices, loadOcultos);
            }
        }
        
        public void BorrarSeccion(int rank, int line)
        {
            BorrarSecciones(rank, line, 1);
        }
        public void BorrarSecciones(int rank, int line, int nSecciones = 1)
        {
            // Deletes nSecciones catalog lines starting at rank and line through a temporary
            // Seccion. The in-memory list is left unchanged.
            Seccion seccion = new Seccion(this);
            seccion.DeleteLines(rank, line, nSecciones);
        }
        /// <summary>
        /// Returns the first section with a block holding an article with this reference, or null.
        /// </summary>
        public Seccion RecuperaSeccionPorReferencia(string referencia)
        {
            Seccion secc = null;
            foreach (Seccion seccion in this)
            {
                foreach (Bloque bloque in seccion.Bloques)
                {
                    // The comparison is exact and case-sensitive. The break leaves the block loop
                    // and the check below leaves the section loop, so the first match wins.
                    bool ret = bloque.Articulos.Where(x => x.Referencia == referencia).Any();

                    if (ret)
                    {
                        secc = seccion;
                        break;
                    }
                }
                if (secc != null) break;
            }
            return secc;
        }
        
    }
}
