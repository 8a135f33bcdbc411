/*
 * Mirrors the T_3DCODES table of a KD catalog in memory. TablaPrimitivas3D is a list of
 * Primitiva3D rows that share its catalog, file name and key, and each row maps fifteen fields to
 * columns 0 to 14. Carga reads every line of one rank into new rows through Primitiva3D.Read.
 * AddWrite appends a row and then writes it to a given rank and line through Primitiva3D.Write,
 * which writes column by column and may replace the code column with a value found through the
 * "_3DPRIMCODES" entity line. Save stores the whole catalog under the file name given at
 * construction.
 */
using System.Collections.Generic;
using System.Linq;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaPrimitivas3D : List<Primitiva3D>
    {
        /// <summary>
        /// Catalog shared with every row created here; each row's base constructor takes it back
        /// through CurrentCatalog.
        /// </summary>
        private KD.SDK.Catalog _Catalog;

        private string _FicheroCatalogo;

        private string _ClaveCatalogo;

        /// <summary>
        /// Filled only by InicializaValoresBase from the catalog's FILE_3D info, so it stays null
        /// until that method has run.
        /// </summary>
        private string _FicheroCatalogoBase;
        /// <summary>
        /// Line count of T_3DENTITIES at rank 0, set only when the FILE_3D info is non-empty;
        /// otherwise it keeps 0 or whatever was assigned through the property.
        /// </summary>
        private int _NEntidades3DBase;
        /// <summary>
        /// Line count of T_TEXTURES at rank 0, taken by InicializaValoresBase in every case; the
        /// property also lets callers set it.
        /// </summary>
        private int _NTexturasBase;

        public KD.SDK.Catalog CurrentCatalog
        {
            get { return _Catalog; }
        }
        public string FicheroCatalogo
        {
            get { return _FicheroCatalogo; }
        }
        

        public string ClaveCatalogo
        {
            get { return _ClaveCatalogo; }
        }

        public int NEntidades3DBase
        {
            get { return _NEntidades3DBase; }
            set { _NEntidades3DBase = value; }
        }
        public int NTexturasBase
        {
            get { return _NTexturasBase; }
            set { _NTexturasBase = value; }
        }

        public string FicheroCatalogoBase
        {
            get { return _FicheroCatalogoBase; }
        }

        /// <summary>
        /// Leaves the file name and key null, so rows built from this table pass nulls to their
        /// base, and Save passes a null file name to FileSave.
        /// </summary>
        public TablaPrimitivas3D(KD.SDK.Catalog catalog)
        {
            _Catalog = catalog;
        }

        public TablaPrimitivas3D(KD.SDK.Catalog catalog, string ficheroCatalogo, string claveCatalogo)
        {
            _Catalog = catalog;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
        }
        /// <summary>
        /// Appends one new row per line of T_3DCODES at the given rank, with line i read into the
        /// i-th new row. The list is not cleared first, so a second call appends the same lines
        /// again; a rank with no lines adds nothing.
        /// </summary>
        public void Carga(int rank)
        {
            int nBloques = _Catalog.TableGetLinesNb(KD.SDK.CatalogEnum.TableId.T_3DCODES, rank);

            for (int i = 0; i < nBloques; i++)
            {
                Primitiva3D primitiva = new Primitiva3D(this);

                primitiva.Read(rank, i);

                Add(primitiva);
            }
        }
        /// <summary>
        /// Records base counts from the catalog. It loads the file first only if nothing is loaded,
        /// reads the FILE_3D info, counts 3D entities only when that info is non-empty, and counts
        /// textures. It then loads the file again in every case, so the catalog ends on
        /// ficheroCatalogo whatever was loaded before.
        /// </summary>
        private void InicializaValoresBase(string ficheroCatalogo)
        {
            if (!_Catalog.IsLoaded())
            {
                _Catalog.FileLoad(ficheroCatalogo, "");
            }
            _FicheroCatalogoBase = _Catalog.GetInfo(KD.SDK.CatalogEnum.InfoId.FILE_3D);

            if (!string.IsNullOrEmpty(_FicheroCatalogoBase))
            {
                _NEntidades3DBase = _Catalog.TableGetLinesNb(KD.SDK.CatalogEnum.TableId.T_3DENTITIES, 0);
            }

            _NTexturasBase = _Catalog.TableGetLinesNb(KD.SDK.CatalogEnum.TableId.T_TEXTURES, 0);

            _Catalog.FileLoad(ficheroCatalogo, "");
        }

        /// <summary>
        /// Saves the whole catalog, not only this table, to the file name given at construction,
        /// and returns the result of FileSave.
        /// </summary>
        public bool Save()
        {
            return _Catalog.FileSave(_FicheroCatalogo);
        }

        /// <summary>
        /// Builds a new row from the fields of the given row instead of storing the argument
        /// itself. Later changes to primitiva therefore do not reach the list.
        /// </summary>
        public void AddPrimitiva(Primitiva3D primitiva)
        {
            Add(primitiva.Codigo, primitiva.Entidad3D, primitiva.TipoColor, primitiva.Textura, primitiva.Intensidad, primitiva.Sin, primitiva.Texturizado,
                primitiva.Sentido,  primitiva.SentidoTransmitido, primitiva.AbiertoCerrado, primitiva.Detalle, primitiva.No, primitiva.ListaEntidades, primitiva.Entidad2D, primitiva.TablaPuntosMedidas);
        }

        /// <summary>
        /// Appends a row through the int overload of Add, then writes that same row (the last item)
        /// to the catalog at rank and line. The result of Write is discarded.
        /// </summary>
        public void AddWrite(string codigo, string entidad3D, string tipoColor, string textura, int intensidad, int sin, int texturizado,
                string sentido, string sentidoTransmitido, string abiertoCerrado, int detalle, int no, string listaEntidades, string entidad2D, string tablaMedidas, int rank, int line)
        {
            Add(codigo, entidad3D, tipoColor, textura, intensidad, sin, texturizado,
                sentido, sentidoTransmitido, abiertoCerrado, detalle, no, listaEntidades, entidad2D, tablaMedidas);

            Primitiva3D primitiva = this.Last();

            if (primitiva != null)
            {
                primitiva.Write(rank, line);
            }
        }

        /// <summary>
        /// Converts the five numeric texts with int.TryParse, which yields 0 on failure. For
        /// example, intensidad "abc", "" or null all become 0, while "7" becomes 7; no error is
        /// reported.
        /// </summary>
        public void Add(string codigo, string entidad3D, string tipoColor, string textura, string intensidad, string sin, string texturizado,
                string sentido, string sentidoTransmitido, string abiertoCerrado, string detalle, string no, string listaEntidades, string entidad2D, string tablaMedidas)
        {
            int intInt;
            int.TryParse(intensidad, out intInt);
            int intSin;
            int.TryParse(sin, out intSin);
            int intTex;
            int.TryParse(texturizado, out intTex);
            int intDetalle;
            int.TryParse(detalle, out intDetalle);
            int intNo;
            int.TryParse(no, out intNo);
            Add(codigo, entidad3D, tipoColor, textura, intInt, intSin, intTex,
                sentido, sentidoTransmitido, abiertoCerrado, intDetalle, intNo, listaEntidades, entidad2D, tablaMedidas);
        }

        /// <summary>
        /// Creates the row with this table as its parent, so it shares the table's catalog, file
        /// and key. Nothing is written to the catalog here.
        /// </summary>
        public void Add(string codigo, string entidad3D, string tipoColor, string textura, int intensidad, int sin, int texturizado, 
                string sentido, string sentidoTransmitido, string abiertoCerrado, int detalle, int no, string listaEntidades, string entidad2D, string tablaMedidas)
        {
            Primitiva3D primitiva = new Primitiva3D(codigo, entidad3D, tipoColor, textura, intensidad, sin, texturizado, sentido, sentidoTransmitido, abiertoCerrado, detalle, no, listaEntidades, entidad2D, tablaMedidas, this);
            Add(primitiva);
        }
    }

    /// <summary>
    /// One line of T_3DCODES. The fields hold columns 0 to 14 in the order used by the Read and
    /// Write methods.
    /// </summary>
    public class Primitiva3D : MobiScriptTableItem
    {
        /// <summary>
        /// Name of the T_3DENTITIES line whose rank WriteCodigo uses when it looks up a substitute
        /// code.
        /// </summary>
        private const string ENTIDAD_LLAMADAS_3D = "_3DPRIMCODES";
        

        /// <summary>
        /// Owning table. The base constructor reads catalog, file and key from it, so a null parent
        /// throws before this field is set.
        /// </summary>
        private TablaPrimitivas3D _Parent;

        private string _Codigo;
        private string _Entidad3D;
        private string _TipoColor;
        private string _Textura;
        private int _Intensidad;
        private int _Sin;
        private int _Texturizado;
        private string _Sentido;

        private string _SentidoTransmitido;
        private string _AbiertoCerrado;
        private int _Detalle;
        private int _No;

        private string _ListaEntidades;
        private string _Entidad2D;
        private string _TablaPuntosMedidas;

        /// <summary>
        /// Built on first use by the property below; maps labels to the line numbers that
        /// WriteCodigo reads.
        /// </summary>
        private Dictionary<string, int> _ValoresIndiceEntidades3D;
        /// <summary>
        /// Fills 22 labels mapped to 0 through 21 on first access. Lookups must match exactly,
        /// including case and the two leading spaces on some labels: "Frente giratorio" yields 2,
        /// but "Decorado" without its leading spaces is not found.
        /// </summary>
        private Dictionary<string, int> _ValoresIndiceEntidades3DProp
        {
            get
            {
                if (_ValoresIndiceEntidades3D == null)
                {
                    _ValoresIndiceEntidades3D = new Dictionary<string, int>();
                    _ValoresIndiceEntidades3D.Add("Frente", 0);
                    _ValoresIndiceEntidades3D.Add("Frente doble cara", 1);
                    _ValoresIndiceEntidades3D.Add("Frente giratorio", 2);
                    _ValoresIndiceEntidades3D.Add("Frente de elevación", 3);
                    _ValoresIndiceEntidades3D.Add("  Posición de decoración", 4);
                    _ValoresIndiceEntidades3D.Add("  Decorado", 5);
                    _ValoresIndiceEntidades3D.Add("  Textura uv", 6);
                    _ValoresIndiceEntidades3D.Add("  Polígono", 7);
                    _ValoresIndiceEntidades3D.Add("  Polilínea", 8);
                    _ValoresIndiceEntidades3D.Add("  Agujero", 9);
                    _ValoresIndiceEntidades3D.Add("  Segmento de cota", 10);
                    _ValoresIndiceEntidades3D.Add("  Puntos de cota h.", 11);
                    _ValoresIndiceEntidades3D.Add("  Puntos de cota v.", 12);
                    _ValoresIndiceEntidades3D.Add("Llamada 3D", 13);
                    _ValoresIndiceEntidades3D.Add("Llamada 3D (Inicio-final)", 14);
                    _ValoresIndiceEntidades3D.Add("Llamada 3D matrice", 15);
                    _ValoresIndiceEntidades3D.Add("Lineal", 16);
                    _ValoresIndiceEntidades3D.Add("Plano", 17);
                    _ValoresIndiceEntidades3D.Add("Puntos magneticos internos", 18);
                    _ValoresIndiceEntidades3D.Add("Puntos magneticos externos", 19);
                    _ValoresIndiceEntidades3D.Add("Luz puntual", 20);
                    _ValoresIndiceEntidades3D.Add("Luz \"suave\"", 21);
                }
                return _ValoresIndiceEntidades3D;
            }
        }

        /// <summary>
        /// Leaves every field at its default until Read fills it from the catalog.
        /// </summary>
        public Primitiva3D(TablaPrimitivas3D parent)
            : base(KD.SDK.CatalogEnum.TableId.T_3DCODES, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;

        }

        /// <summary>
        /// Copies the given values only; nothing is read from or written to the catalog until Write
        /// is called.
        /// </summary>
        public Primitiva3D(string codigo, string entidad3D, string tipoColor, string textura, 
                        int intensidad, int sin, int texturizado, 
                string sentido,  string sentidoTransmitido, string abiertoCerrado, int detalle, int no, string listaEntidades, string entidad2D, string tablaMedidas, TablaPrimitivas3D parent)
            : base(KD.SDK.CatalogEnum.TableId.T_3DCODES, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Codigo = codigo;
            _Entidad3D = entidad3D;
            _TipoColor = tipoColor;
            _Textura = textura;
            _Intensidad = intensidad;
            _Sin = sin;
            _Texturizado = texturizado;
            _Sentido = sentido;
            _SentidoTransmitido = sentidoTransmitido;
            _AbiertoCerrado = abiertoCerrado;
            _Detalle = detalle;
            _No = no;
            _ListaEntidades = listaEntidades;
            _Entidad2D = entidad2D;
            _TablaPuntosMedidas = tablaMedidas;
            _Parent = parent;
        }
        public string Codigo
        {
            get { return _Codigo; }
            set { _Codigo = value; }
        }
        public string Entidad3D
        {
            get { return _Entidad3D; }
            set { _Entidad3D = value; }
        }
        public string TipoColor
        {
            get { return _TipoColor; }
            set { _TipoColor = value; }
        }
        public string Textura
        {
            get { return _Textura; }
            set { _Textura = value; }
        }
        public int Intensidad
        {
            get { return _Intensidad; }
            set { _Intensidad = value; }
        }
        public int Sin
        {
            get { return _Sin; }
            set { _Sin = value; }
        }
        public int Texturizado
        {
            get { return _Texturizado; }
            set { _Texturizado = value; }
        }
        public string Sentido
        {
            get { return _Sentido; }
            set { _Sentido = value; }
        }
           
        

        public string SentidoTransmitido
        {
            get { return _SentidoTransmitido; }
            set { _SentidoTransmitido = value; }
        }
        public string AbiertoCerrado
        {
            get { return _AbiertoCerrado; }
            set { _AbiertoCerrado = value; }
        }
        public int Detalle
        {
            get { return _Detalle; }
            set { _Detalle = value; }
        }
        public int No
        {
            get { return _No; }
            set { _No = value; }
        }
        
        public string ListaEntidades
        {
            get { return _ListaEntidades; }
            set { _ListaEntidades = value; }
        }
        public string Entidad2D
        {
            get { return _Entidad2D; }
            set { _Entidad2D = value; }
        }
        public string TablaPuntosMedidas
        {
            get { return _TablaPuntosMedidas; }
            set { _TablaPuntosMedidas = value; }
        }

        ///Métodos de lectura. Pasando fila y cabecera opcionales. Si nulo, última posición(default, o la última posición de la tabla-cabecera).
        public void Read(int rank = -1, int line = -2)
        {
            // Each column is read by its own call at the same rank and line. Columns 4, 5, 6, 10
            // and 11 are read as ints, and the rest as strings.
            _Codigo = ReadCodigo(rank, line);
            _Entidad3D = ReadEntidad3D(rank, line);
            _TipoColor = ReadTipoColor(rank, line);
            _Textura = ReadTextura(rank, line);
            _Intensidad = ReadIntensidad(rank, line);
            _Sin = ReadSin(rank, line);
            _Texturizado = ReadTexturizado(rank, line);
            _Sentido = ReadSentido(rank, line);
            _SentidoTransmitido = ReadSentidoTransmitido(rank, line);
            _AbiertoCerrado = ReadAbiertoCerrado(rank, line);
            _Detalle = ReadDetalle(rank, line);
            _No = ReadNo(rank, line);
            _ListaEntidades = ReadListaEntidades(rank, line);
            _Entidad2D = ReadEntidad2D(rank, line);
            _TablaPuntosMedidas = ReadTablaMedidas(rank, line);
        }

        /// <summary>
        /// Column layout: 0 Codigo, 1 Entidad3D, 2 TipoColor, 3 Textura, 4 Intensidad, 5 Sin, 6
        /// Texturizado, 7 Sentido, 8 SentidoTransmitido, 9 AbiertoCerrado, 10 Detalle, 11 No, 12
        /// ListaEntidades, 13 Entidad2D, 14 TablaPuntosMedidas. The Write methods use the same
        /// indices.
        /// </summary>
        public string ReadCodigo(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }
        public string ReadEntidad3D(int rank, int line)
        {
            return ReadColumnString(rank, line, 1);
        }
        public string ReadTipoColor(int rank, int line)
        {
            return ReadColumnString(rank, line, 2);
        }
        public string ReadTextura(int rank, int line)
        {
            return ReadColumnString(rank, line, 3);
        }
        public int ReadIntensidad(int rank, int line)
        {
            return ReadColumnInt(rank, line, 4);
        }
        public int ReadSin(int rank, int line)
        {
            return ReadColumnInt(rank, line, 5);
        }
        public int ReadTexturizado(int rank, int line)
        {
            return ReadColumnInt(rank, line, 6);
        }
        public string ReadSentido(int rank, int line)
        {
            return ReadColumnString(rank, line, 7);
        }
        public string ReadSentidoTransmitido(int rank, int line)
        {
            return ReadColumnString(rank, line, 8);
        }
        public string ReadAbiertoCerrado(int rank, int line)
        {
            return ReadColumnString(rank, line, 9);
        }

        public int ReadDetalle(int rank, int line)
        {
            return ReadColumnInt(rank, line, 10);
        }
        public int ReadNo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 11);
        }
        
        public string ReadListaEntidades(int rank, int line)
        {
            return ReadColumnString(rank, line, 12);
        }
        public string ReadEntidad2D(int rank, int line)
        {
            return ReadColumnString(rank, line, 13);
        }
        public string ReadTablaMedidas(int rank, int line)
        {
            return ReadColumnString(rank, line, 14);
        }

        ///Métodos de escritura. Pasando fila y cabecera opcionales. Si nulo, última posición(default, o la última posición de la tabla-cabecera).
        public bool Write(int rank, int line)
        {
            
            bool isOk = false;
            bool isOkColumna = false;

            // The result starts from the code column. Every later column is still written even
            // after an earlier write has failed.
            isOk = WriteCodigo(rank, line);

            isOkColumna = WriteEntidad3D(rank, line);
            // Once isOk is false it stays false. For example, if WriteTextura fails, columns 4 to
            // 14 are still written and the method returns false.
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteTipoColor(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteTextura(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteIntensidad(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteSin(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteTexturizado(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteSentido(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteSentidoTransmitido(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteAbiertoCerrado(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteDetalle(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteNo(rank, line);
            isOk = isOk ? isOkColumna : isOk;

            isOkColumna = WriteListaEntidades(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteEntidad2D(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            isOkColumna = WriteTablaPuntosMedidas(rank, line);
            isOk = isOk ? isOkColumna : isOk;
            
            
            return isOk;
        }
        /// <summary>
        /// Overloads without a value write the field currently held in this row; the overloads
        /// below take the value as an argument.
        /// </summary>
        public bool WriteCodigo(int rank, int line)
        {
            return WriteCodigo(_Codigo, rank, line);
        }
        public bool WriteEntidad3D(int rank, int line)
        {
            return WriteEntidad3D(_Entidad3D, rank, line);
        }
        public bool WriteTipoColor(int rank, int line)
        {
            return WriteTipoColor(_TipoColor, rank, line);
        }
        public bool WriteTextura(int rank, int line)
        {
            return WriteTextura(_Textura, rank, line);
        }
        public bool WriteIntensidad(int rank, int line)
        {
            return WriteIntensidad(_Intensidad, rank, line);
        }
        public bool WriteSin(int rank, int line)
        {
            return WriteSin(_Sin, rank, line);
        }
        public bool WriteTexturizado(int rank, int line)
        {
            return WriteTexturizado(_Texturizado, rank, line);
        }
        public bool WriteSentido(int rank, int line)
        {
            return WriteSentido(_Sentido, rank, line);
        }
        public bool WriteSentidoTransmitido(int rank, int line)
        {
            return WriteSentidoTransmitido(_SentidoTransmitido, rank, line);
        }
        public bool WriteAbiertoCerrado(int rank, int line)
        {
            return WriteAbiertoCerrado(_AbiertoCerrado, rank, line);
        }
        public bool WriteDetalle(int rank, int line)
        {
            return WriteDetalle(_Detalle, rank, line);
        }
        public bool WriteNo(int rank, int line)
        {
            return WriteNo(_No, rank, line);
        }
        public bool WriteListaEntidades(int rank, int line)
        {
            return WriteListaEntidades(_ListaEntidades, rank, line);
        }
        public bool WriteEntidad2D(int rank, int line)
        {
            return WriteEntidad2D(_Entidad2D, rank, line);
        }
        public bool WriteTablaPuntosMedidas(int rank, int line)
        {
            return WriteTablaPuntosMedidas(_TablaPuntosMedidas, rank, line);
        }

        ///Métodos de escritura 2ª versión. Se pasa el valor a asignar únicamente. Fila y cabecera opcionales. Si nulos, última posición(default, o la última posición de la tabla-cabecera).
        public bool WriteCodigo(string codigo, int rank, int line)
        {
            // Stays empty unless a substitute is found; a non-empty substitute replaces codigo in
            // column 0.
            string ent3D = "";

            // A negative result means the entity line is absent, and then the code is written
            // unchanged, as is a code that is not a key of the index table.
            int row3 = CurrentCatalog.TableGetLineRankFromName(KD.SDK.CatalogEnum.TableId.T_3DENTITIES, -1, 0, ENTIDAD_LLAMADAS_3D, false);
            int ent;
            if (row3 >= 0 && _ValoresIndiceEntidades3DProp.TryGetValue(codigo, out ent))
            {
                ent3D = CurrentCatalog.TableGetLineInfo(KD.SDK.CatalogEnum.TableId.T_3DCODES, row3, ent, 0);
            }


            return WriteColumn(ent3D != "" ? ent3D : codigo, rank, line, 0);
        }
        public bool WriteEntidad3D(string ent3D, int rank, int line)
        {
            return WriteColumn(ent3D, rank, line, 1);
        }
        public bool WriteTipoColor(string tipoColor, int rank, int line)
        {
            return WriteColumn(tipoColor, rank, line, 2);
        }
        public bool WriteTextura(string textura, int rank, int line)
        {
            return WriteColumn(textura, rank, line, 3);
        }
        public bool WriteIntensidad(int intensidad, int rank, int line)
        {
            // Intensidad is written as an int. Sin, Texturizado, Detalle and No are held as ints
            // but are written through WriteColumnBool.
            return WriteColumnInt(intensidad, rank, line, 4);
        }
        public bool WriteSin(int sin, int rank, int line)
        {
            return WriteColumnBool(sin, rank, line, 5);
        }
        public bool WriteTexturizado(int texturizado, int rank, int line)
        {
            return WriteColumnBool(texturizado, rank, line, 6);
        }
        public bool WriteSentido(string sentido, int rank, int line)
        {
            return WriteColumn(sentido, rank, line, 7);
        }

        public bool WriteSentidoTransmitido(string sentidoTransmitido, int rank, int line)
        {
            return WriteColumn(sentidoTransmitido, rank, line, 8);
        }
        public bool WriteAbiertoCerrado(string abiertoCerrado, int rank, int line)
        {
            return WriteColumn(abiertoCerrado, rank, line, 9);
        }
        public bool WriteDetalle(int detalle, int rank, int line)
        {
            return WriteColumnBool(detalle, rank, line, 10);
        }
        public bool WriteNo(int no, int rank, int line)
        {
            return WriteColumnBool(no, rank, line, 11);
        }

        
        public bool WriteListaEntidades(string listaEntidades, int rank, int line)
        {
            return WriteColumn(listaEntidades, rank, line, 12);
        }
        public bool WriteEntidad2D(string entidad2D, int rank, int line)
        {
            return WriteColumn(entidad2D, rank, line, 13);
        }
        public bool WriteTablaPuntosMedidas(string puntos, int rank, int line)
        {
            return WriteColumn(puntos, rank, line, 14);
        }
    }
}
