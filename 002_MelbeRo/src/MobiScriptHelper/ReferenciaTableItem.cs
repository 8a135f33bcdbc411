/*
 * Holds catalog references in memory. TablaReferencias is a list of ReferenciaTableItem rows, kept
 * together with the application, catalog, file name and key they come from, and it can build its
 * owning Bloque on demand. Each ReferenciaTableItem reads one line of T_DOORS, taking column 0 as
 * Referencia, column 1 as Sentido, and the whole line as a list of strings. The parent Bloque is
 * built lazily from the article whose name matches the first item's reference.
 */
using KD;
using KD.SDK;
using static KD.SDK.CatalogEnum;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace MelbeRo.MobiScriptHelper
{   
    public class TablaReferencias : List<ReferenciaTableItem>
    {
        private Appli _Appli;
        private Catalog _Catalog;
        private int _Rank;
        private string _FicheroCatalogo;
        private string _ClaveCatalogo;
        private Bloque _Parent;
        private TablaBloques _TablaBloques;

        /// <summary>
        /// Leaves application, catalog, file and key null. BloquePadre then has no catalog to
        /// search unless a parent is assigned first.
        /// </summary>
        public TablaReferencias()
        {
            
        }

        public TablaReferencias(Appli appli, string ficheroCatalogo, string claveCatalogo, Bloque parent)
        {
            _Catalog = appli.Catalog;
            _Appli = appli;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
            _Parent = parent;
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
        public Bloque BloquePadre
        {
            get
            {
                // With no parent set, builds one: a TablaBloques with no parent of its own, a new
                // Bloque on it, and that Bloque loaded from the T_ARTICLES line named by the first
                // item's reference. The list must hold at least one item, since First throws on an
                // empty list.
                if (_Parent == null)
                {
                    if (_TablaBloques == null)
                    {
                        _TablaBloques = new TablaBloques(_Appli, _FicheroCatalogo, _ClaveCatalogo, null);
                    }


                    _Parent = new Bloque(_TablaBloques, _FicheroCatalogo, _ClaveCatalogo);


                    ReferenciaTableItem item = this.First();
                    int atRank = _Catalog.TableGetLineRankFromName(KD.SDK.CatalogEnum.TableId.T_ARTICLES, -1, 0, item.Referencia, false);
                    _Parent.LoadFromArticleRank(atRank);
                }
                else
                {
                    // When a parent already exists, its Parent table is reused as the block table.
                    if (_TablaBloques == null)
                    {
                        _TablaBloques = _Parent.Parent;
                    }
                }
                return _Parent;
            }
            set
            {
                _Parent = value;

                // Takes the block table from the new parent only when none is held yet. A table
                // set earlier is kept even if the new parent has a different one, and a null value
                // throws here.
                if (_TablaBloques == null)
                {
                    _TablaBloques = _Parent.Parent;
                }
            }
        }
    }

    

    public class ReferenciaTableItem : MobiScriptTableItem
    {
        private string _Referencia;
        private string _Sentido;
        private List<string> _Referencias;
        /// <summary>
        /// Supplies catalog, file and key to the base constructor.
        /// </summary>
        private TablaPrecios _Parent;

        public ReferenciaTableItem(TablaPrecios parent)
            : base(KD.SDK.CatalogEnum.TableId.T_DOORS, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
        }

        /// <summary>
        /// Stores Referencia and Sentido only; Referencias stays null until Read is called.
        /// </summary>
        public ReferenciaTableItem(string referencia, string sentido, string precio, TablaPrecios parent)
            : base(KD.SDK.CatalogEnum.TableId.T_DOORS, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Referencia = referencia;
            _Sentido = sentido;
            
        }
        /// <summary>
        /// Referencia únicamente
        /// </summary>
        public string Referencia
        {
            get { return _Referencia; }
            set { _Referencia = value; }
        }

        /// <summary>
        /// Sentido únicamente
        /// </summary>
        public string Sentido
        {
            get { return _Sentido; }
            set { _Sentido = value; }
        }
        /// <summary>
        /// Lista con todas las propiedades
        /// </summary>
        public List<string> Referencias
        {
            get { return _Referencias; }
            set { _Referencias = value; }
        }

        /// <summary>
        /// Lectura de los datos. Cambia el estado actual.
        /// </summary>

        public void ReadByName(string referencia)
        {
            // Finds the line whose name matches referencia, then reads that line at rank -1.
            int row = LineRank(referencia, -1, 0, true, false);
            Read(-1, row, false);
        }

        /// <summary>
        /// Lectura de la referencia, el sentido y todas las columnas de la línea.
        /// </summary>
        /// <param name="rank"></param>
        /// <param name="line"></param>
        /// <param name="loadPrices"></param>
        public void Read(int rank = -1, int line = -2, bool loadPrices = false)
        {
            _Referencia = ReadReferencia(rank, line);
            _Sentido = ReadSentido(rank, line);
            // Referencias receives every column of the line, including the two that were already
            // read into separate fields.
            _Referencias = ReadLine(rank, line);
        }
        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }
        public string ReadSentido(int rank, int line)
        {
            return ReadColumnString(rank, line, 1);
        }
    }
}
