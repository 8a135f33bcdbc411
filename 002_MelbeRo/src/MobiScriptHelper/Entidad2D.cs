/*
 * Reads and writes one row of the catalog's 2D entity table through the MobiScriptTableItem base.
 * Column 0 holds _Referencia, 1 _Ancho, 2 _Profundidad and 3 _NBloques. Both constructors bind the
 * item to the catalog, file and key of the parent TablaEntidades2D. Read loads every field from
 * one rank and line, and Write sends them back in column order. WriteByReferencia first looks the
 * reference up and, when needed, inserts a line so the row goes to its own place.
 */
using KD.SDK;
using System.Windows.Forms;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// Entidades bidimensionales para ti mismo
    /// </summary>
    public class Entidad2D : MobiScriptTableItem
    {
        /// <summary>
        /// Set by both constructors. WriteByReferencia stores its lookup result in this parent's
        /// Rank, so the parent keeps the last looked-up line.
        /// </summary>
        TablaEntidades2D _Parent = null;
        string _Referencia = "";
        int _Ancho = 0;
        int _Profundidad = 0;
        int _NBloques = 0;
        /// <summary>
        /// Created only by the full constructor; with the parent-only constructor it stays null.
        /// </summary>
        TablaPrimitivas2D _Primitivas2D = null;


        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="parent"></param>
        public Entidad2D(TablaEntidades2D parent): base(CatalogEnum.TableId.TableIdEntity2d, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
        }


        public Entidad2D(string referencia, int ancho, int profundidad, int altura, int alisado, int no,
                int angulo, int anguloV, int apertura, int izquierda, int cerrado, int nBloques, TablaEntidades2D parent)
            : base(CatalogEnum.TableId.TableIdEntity2d, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Referencia = referencia;
            _Ancho = ancho;
            _Profundidad = profundidad;

            _NBloques = nBloques;


            _Parent = parent;

            _Primitivas2D = new TablaPrimitivas2D(CurrentCatalog, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo);

        }

        public void ReadByReferencia()
        {
            int line = LineRank(_Referencia, -1, 0, true);
            Read(-1, line);
        }

        /// <summary>
        /// Every column is read from the same rank and line pair, so the four fields describe one
        /// row.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Referencia = ReadReferencia(rank, line);
            _Ancho = ReadAncho(rank, line);
            _Profundidad = ReadProfundidad(rank, line);

            _NBloques = ReadNBloques(rank, line);
        }

        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

        public int ReadAncho(int rank, int line)
        {
            return ReadColumnInt(rank, line, 1);
        }

        public int ReadProfundidad(int rank, int line)
        {
            return ReadColumnInt(rank, line, 2);
        }



        public int ReadNBloques(int rank, int line)
        {
            return ReadColumnInt(rank, line, 3);
        }


        /// <summary>
        /// Stores the lookup result in the parent's Rank. When that is 0 or less and column 0 at
        /// the given position holds another reference, a new line is inserted and used as the write
        /// target, so a different row is not overwritten; a reference found further on is written
        /// at its own line.
        /// </summary>
        public bool WriteByReferencia(int rank, int line)
        {
            _Parent.Rank = LineRank(_Referencia, rank, line);
            if(_Parent.Rank <= 0)
            {
                if(ReadColumnString(rank, line, 0) != _Referencia)
                {
                    line = InsertLine(rank, line); 
                    // The item's own Rank and Line follow the inserted position, while
                    // _Parent.Rank keeps the lookup result.
                    this.Rank = rank;
                    this.Line = line;
                }
            }
            return Write(rank, _Parent.Rank > 0 ? _Parent.Rank : line);
        }

        /// <summary>
        /// The &amp;&amp; chain stops at the first failed column. If WriteAncho returns false,
        /// Profundidad and NBloques are not written and false is returned.
        /// </summary>
        public bool Write(int rank, int linea)
        {
            return WriteReferencia(rank, linea) && WriteAncho(rank, linea) && WriteProfundidad(rank, linea) &&
            WriteNBloques(rank, linea);
        }

        public bool WriteReferencia(int rank, int line)
        {
            return WriteReferencia(_Referencia, rank, line);
        }


        public bool WriteAncho(int rank, int line)
        {
            return WriteAncho(_Ancho.ToString(), rank, line);
        }

        public bool WriteProfundidad(int rank, int line)
        {
            return WriteProfundidad(_Profundidad.ToString(), rank, line);
        }



        public bool WriteNBloques(int rank, int line)
        {
            return WriteNBloques(_NBloques.ToString(), rank, line);
        }


        public bool WriteReferencia(string referencia, int rank, int line)
        {
            return WriteColumn(referencia, rank, line, 0);
        }


        public bool WriteAncho(string referencia, int rank, int line)
        {
            return WriteColumn(referencia, rank, line, 1);
        }

        public bool WriteProfundidad(string referencia, int rank, int line)
        {
            return WriteColumn(referencia, rank, line, 2);
        }

        public bool WriteNBloques(string referencia, int rank, int line)
        {
            return WriteColumn(referencia, rank, line, 3);
        }
    }
}
