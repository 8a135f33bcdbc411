/*
 * Translates block descriptions in the open catalog's dictionary from the catalog's default
 * language into a target language. Traducir chooses one of two methods. Method 0 looks up each
 * block's first article in a given article list and writes that article's texts. Method 1 takes
 * texts from a tab-separated translation table, once that table is found to contain the target
 * language. Both walk the block table in order, keeping a running article total to find each
 * block's article rows. They raise Traducido after each block to report progress, then update the
 * dictionary and save the catalog file. Texts that could not be set are written to the log.
 */
using KD.SDK;
using MelbeRo.Utils;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace MelbeRo.MobiScriptHelper
{
    public class Dico
    {
        #region Constants

        private const int CODE_COLUMN = 0;
        private const int DESC_COLUMN = 8;
        private const int NBLK_COLUMN = 3;
        private const int DESS_COLUMN = 2;
        private const int APER_COLUMN = 1;
        private const int REFR_COLUMN = 0;
        /// <summary>
        /// These values match the cases in Traducir: 0 translates from the article list, 1 from the
        /// translation table.
        /// </summary>
        public const int METODO_TABLA_BLOQUES = 0;
        public const int METODO_TABLA_ARTICULOS = 1;
        #endregion


        #region Instance variables
        private string _LanguageOrigen;
        private string _LanguageDestino;
        private KD.SDK.Appli _Appli;
        private KD.SDK.Catalog _Catalog;
        private KD.SDK.Dico _Dico;
        private TablaArticulos _Lista;
        private MelbeRo.Utils.Log _Log;
        /// <summary>
        /// Progress counter. It goes up by one per block row and is read through LineaTraducida by
        /// Traducido handlers.
        /// </summary>
        private int _LineaTraducida;
        MelbeRo.MobiScriptHelper.CatalogoOpcionesTraduccion _Opciones;
        MelbeRo.MobiScriptHelper.TablaTraduccion _TablaTraduccion;
        string _LogErrores;
        string _TablaTraduccionTexto;
        string _FicheroCatalogo;
        /// <summary>
        /// Substrings removed from each translation-table text after it is lowercased.
        /// </summary>
        List<string> _PalabrasSustituir;
        /// <summary>
        /// Sent as the event argument to Traducido; it stays null unless a caller sets it.
        /// </summary>
        public System.EventArgs e;
        #endregion

        #region Evento delegados.
        public delegate void ElementoTraducido(Dico diccionario, System.EventArgs e);
        public event ElementoTraducido Traducido;
        #endregion

        #region Constructores / destructores
        /// <summary>
        /// The source language is the catalog's default language. The translation table is loaded
        /// from the tablaTraduccion file with the reference in column 0 and no header row, so each
        /// row is read as reference, language, text.
        /// </summary>
        public Dico(KD.SDK.Appli appli, MelbeRo.MobiScriptHelper.TablaArticulos lista, string language, string ficheroCatalogo, string logErrores, string tablaTraduccion, List<string> palabrasSustituir)
        {
            this._Appli = appli;
            this._Dico = this._Appli.Dico;
            this._Catalog = this._Appli.Catalog;
            this._Lista = lista;
            this._LanguageOrigen = this._Catalog.GetInfo(CatalogEnum.InfoId.eCId_DfLanguage);
            this._LanguageDestino = language;
            this._Log = new Utils.Log(logErrores);
            this._TablaTraduccion = new TablaTraduccion(tablaTraduccion, this._Catalog, 0);
            this._LogErrores = logErrores;
            this._TablaTraduccionTexto = tablaTraduccion;
            this._FicheroCatalogo = ficheroCatalogo;
            this._PalabrasSustituir = palabrasSustituir;
        }
        #endregion

        #region Accessors

        /// <summary>
        /// Shares its backing field with LanguageDestino.
        /// </summary>
        public string Language
        {
            get { return this._LanguageDestino; }
            set { this._LanguageDestino = value; }
        }
        public int LineaTraducida 
        {
            get { return this._LineaTraducida; }
            set { this._LineaTraducida = value; }
        }
        public string LanguageDestino
        {
            get
            {
                return this._LanguageDestino;
            }
            set
            {
                this._LanguageDestino = value;
            }

        }
        /// <summary>
        /// Asks the catalog for the block table's line count on every read.
        /// </summary>
        public int NBloques
        {
            get
            {
                return this._Catalog.TableGetLinesNb(CatalogEnum.TableId.eTId_Blocs, -1);
            }
        }

        /// <summary>
        /// Created on first read with (0, 0), so the default short-text mode is
        /// TIPO_CARGA_DESC_REFERENCIA.
        /// </summary>
        public CatalogoOpcionesTraduccion Opciones
        {
            get { 
                if(this._Opciones == null) {
                    this._Opciones = new CatalogoOpcionesTraduccion(0, 0);
                }
                return this._Opciones; 
            }
            set { this._Opciones = value; }
        }

        public TablaTraduccion TablaTraduccion
        {
            get { return this._TablaTraduccion; }
            set { this._TablaTraduccion = value; }
        }

        #endregion

        #region Otros
        /// <summary>
        /// Method values other than 0 and 1 match no case, so they do nothing.
        /// </summary>
        public void Traducir(int metodo = 0)
        {
            int nBlocks = this.NBloques;
            if (this._LanguageDestino != this._LanguageOrigen)
            {
                switch (metodo)
                {
                    case 0: /// Traducción basada en tabla de bloques
                        TraducirTablaBloques();
                        break;

                    case 1: /// Traducción basada en tabla de traducción
                        // Selects the table's language only if present; without it nothing is translated.
                        if (!this._TablaTraduccion.ComprobarIdiomaTraduccion(this._LanguageDestino))
                        {
                            this._Log.EscribirEnLog(String.Format("Idioma no encontrado en la tabla de traducción: {0}", this._LanguageDestino));
                            break;
                        }
                        this.TraducirTablaArticulos();

                        break;
                }
            } else
            {
                MessageBox.Show("Se ha especificado el mismo lenguaje de origen y de destino. No se realizó ninguna acción.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                // Reports completion once: it sets the counter to the block count, raises
                // Traducido, then resets the counter to 0. Example: with 40 blocks, handlers see
                // LineaTraducida = 40.
                this._LineaTraducida = nBlocks;

                if (this.Traducido != null)
                {
                    this.Traducido(this, e);
                }

                this._LineaTraducida = 0;
            }
        } 

        /// <summary>
        /// Runs the same block loop as method 0 but passes 1, so each block uses the translation
        /// table.
        /// </summary>
        private void TraducirTablaArticulos()
        {
            this.TraducirTablaBloques(1);
        }
        private void TraducirTablaBloques(int metodo = 0)
        {
            int nBlocks = this.NBloques;
            int numArticulosTraducidos = 0;
            if (this._LanguageDestino != this._LanguageOrigen)
            {
                for (int i = 0; i < nBlocks; i++)
                {
                    int numBlockTable;
                    // Column 3 holds the block's article count. Blocks with 0, or with text that
                    // does not parse, are skipped but still counted in the progress.
                    int.TryParse(this._Catalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Blocs, -1, i, 3), out numBlockTable);

                    if (numBlockTable > 0)
                    {
                        // The total is increased before the call, so the callee subtracts the
                        // block's count to find the block's first article row. Example: counts 2
                        // and 3 give totals 2 and 5, and the second block starts at row 5 - 3 = 2.
                        numArticulosTraducidos += numBlockTable;
                        // The raw long text (column 8) and short text (column 2) are used later as
                        // dictionary keys or matched against origin-language dictionary lines.
                        string descripcion = this._Catalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Blocs, -1, i, 8);
                        string descripcionCorta = this._Catalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Blocs, -1, i, 2);
                        if (metodo == 0) {
                            this.TraducirDescripcion(descripcion, descripcionCorta, numArticulosTraducidos, numBlockTable);
                        } else
                        {
                            this.TraducirDescripcionDesdeTablaExcel(descripcion, descripcionCorta, numArticulosTraducidos, numBlockTable);
                        }                        
                    }
                    this._LineaTraducida++;

                    if (this.Traducido != null)
                    {
                        this.Traducido(this, e);
                    }
                }
                // The dictionary must update successfully before the file is saved; if the update
                // fails, the method returns without saving.
                if (!this._Catalog.DicoUpdate())
                {
                    MessageBox.Show("Error actualizando dico.");
                    return;
                }
                this._Catalog.FileSave(this._FicheroCatalogo);
            }
        }
        /// <summary>
        /// Uses only the block's first article row. It finds that article in the list, builds a
        /// short text according to the options and a long text from the article's description, and
        /// writes both into the dictionary under the target language.
        /// </summary>
        public void TraducirDescripcion(string descripcion, string descripcionCorta, int lineRankCount, int numNbBlockTable)
        {
            string referencia = "";
            int dicoLines = this._Catalog.DicoGetLinesNb();
            Articulo articulo = null;

            string descripcionInicio = "";
            string descripcionFin = "";
            string descripcionCortaEstablecer = "";
            bool textoEncontradoTraducido = false;

            descripcionFin = "";
            bool textoEncontradoOriginal = descripcionCorta == descripcionInicio;

            // Row of the block's first article; see the running total in TraducirTablaBloques.
            int rank = lineRankCount - numNbBlockTable;
            referencia = this._Catalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Arts, -1, rank, 0);
            string infoReferencia = this._Catalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Arts, -1, rank, 1);

            // Buscamos el artículo
            articulo = this._Lista.Where(x => x.Referencia == referencia).FirstOrDefault();
            // Fallback lookups run in order. Example: reference "AB.12_X" tries "AB.12" as a
            // reference, then "AB12", then "AB.12" as a code. A reference without "_" tries the
            // dot-less reference, then the reference as a code.
            if (articulo == null)
            {
                if (referencia.Contains("_")) {
                    // Empty pieces are dropped, so "_X" gives "X": the first non-empty piece is
                    // used.
                    string articuloSinGuionesBajos = referencia.Split(new String[] { "_" }, StringSplitOptions.RemoveEmptyEntries)[0];
                    articulo = this._Lista.Where(x => x.Referencia == articuloSinGuionesBajos).FirstOrDefault();
                    if (articulo == null)
                    {
                        articulo = this._Lista.Where(x => x.Referencia == articuloSinGuionesBajos.Replace(".", "")).FirstOrDefault();
                    }
                    if (articulo == null)
                    {
                        articulo = this._Lista.Where(x => x.Codigo == articuloSinGuionesBajos).FirstOrDefault();
                    }
                } else
                {
                    articulo = this._Lista.Where(x => x.Referencia == referencia.Replace(".", "")).FirstOrDefault();
                    if (articulo == null)
                    {
                        articulo = this._Lista.Where(x => x.Codigo == referencia).FirstOrDefault();
                    }
                }                
            }

            // The DESC_CORTA and DESC_LARGA cases are reached only when an article was found,
            // because without one only SOLO_REF_CATALOGO passes this test.
            if (articulo != null ||  this.Opciones.TipoCargaDescripcion == CatalogoOpcionesTraduccion.TIPO_CARGA_SOLO_REF_CATALOGO)
            {
                switch (this.Opciones.TipoCargaDescripcion)
                {
                    case CatalogoOpcionesTraduccion.TIPO_CARGA_DESC_REFERENCIA:
                    case CatalogoOpcionesTraduccion.TIPO_CARGA_SOLO_REF_CATALOGO:
                        // Example: "AB_12_" becomes "AB-12-". Because it ends with "-", every dash
                        // is then removed, giving "AB12".
                        descripcionCortaEstablecer = articulo == null ? referencia :  articulo.Referencia.Replace("_", "-");
                        if (descripcionCortaEstablecer.EndsWith("-"))
                        {
                            descripcionCortaEstablecer = descripcionCortaEstablecer.Replace("-", "");
                        }
                        if (numNbBlockTable > 1)
                        {
                            // The == 1 test is always true inside this branch. "(...)" is added
                            // for three or more articles, and for exactly two when the second
                            // column of the first article row is empty. Example: two articles with
                            // info "I" get no suffix.
                            if(!(numNbBlockTable == 2 && infoReferencia != "") && !(numNbBlockTable == 1))
                            {
                                descripcionCortaEstablecer += "(...)";
                            }
                        }
                        break;

                    case CatalogoOpcionesTraduccion.TIPO_CARGA_DESC_DESC_CORTA:

                        descripcionCortaEstablecer = articulo.TablaArticulosPadre.BloquePadre.DescripcionCorta;

                        break;

                    case CatalogoOpcionesTraduccion.TIPO_CARGA_DESC_DESC_LARGA:

                        descripcionCortaEstablecer = articulo.Descripcion;

                        break;
                    case CatalogoOpcionesTraduccion.TIPO_CARGA_NO_ESTABLECER: 
                        descripcionCortaEstablecer = ""; 
                        break;
                }
                if (articulo != null)
                {
                    // The long text is built only from a found article, so in SOLO_REF_CATALOGO
                    // mode without a match only the short text is written.
                    descripcionFin = this.ProcesaDescripcionLarga(articulo.Descripcion);
                }
            }
            

            if (!String.IsNullOrEmpty(descripcionFin))
            {
                // First tries the original long text as the key. If that fails, it sets the target
                // text on every dictionary line whose origin-language text equals it; the flag
                // keeps the result of the last match.
                textoEncontradoTraducido = this._Catalog.DicoSetStringFromKey(descripcion, this._LanguageDestino, descripcionFin);

                if (!textoEncontradoTraducido)
                {
                    int dicoLinesCount = this._Catalog.DicoGetLinesNb();
                    for (int j = 0; j < dicoLinesCount; j++)
                    {
                        if (this._Catalog.DicoGetStringFromLineRank(j, this._LanguageOrigen) == descripcion)
                        {
                            textoEncontradoTraducido = this._Catalog.DicoSetStringFromLineRank(j, this._LanguageDestino, descripcionFin);
                        }
                    }
                }
            }
            

            if (!String.IsNullOrEmpty(descripcionCortaEstablecer))
            {
                // The short text key is the short description joined to the reference with "#".
                // Every dictionary line whose origin text equals the short description is then
                // also set; the flag ends up holding the last result.
                textoEncontradoTraducido = this._Catalog.DicoSetStringFromKey(descripcionCorta + "#" + referencia, this._LanguageDestino, descripcionCortaEstablecer);

                textoEncontradoOriginal = this._Catalog.DicoGetStringFromKey(descripcionCorta + "#" + referencia, this._LanguageOrigen) != "";
                int dicoLinesCount = this._Catalog.DicoGetLinesNb();
                for (int j = 0; j < dicoLinesCount; j++)
                {
                    if (this._Catalog.DicoGetStringFromLineRank(j, this._LanguageOrigen) == descripcionCorta)
                    {
                        textoEncontradoTraducido = this._Catalog.DicoSetStringFromLineRank(j, this._LanguageDestino, descripcionCortaEstablecer);
                    }
                }
            }


            // Logs an untranslated article when one was found, and a missing article otherwise.
            if (!textoEncontradoTraducido)
            {
                if (articulo != null)
                {
                    this._Log.EscribirEnLog(String.Format("No traducido: Artículo: {0} - Texto origen: {1} - Texto a establecer: {2}", articulo.Referencia, descripcionInicio, descripcionFin));
                }
                else
                {
                    this._Log.EscribirEnLog(String.Format("Artículo no encontado: {0} - Texto origen: {1}", referencia, descripcionInicio));
                }                
            }
        }
        /// <summary>
        /// For each article row of the block, uses the first translation-table entry whose
        /// reference is a prefix of the article reference and that has the target language.
        /// Example: entry "AB" matches article "AB123".
        /// </summary>
        public void TraducirDescripcionDesdeTablaExcel(string descripcion, string descripcionCorta, int lineRankCount, int numNbBlockTable, string referenciaArticulo = "")
        {
            int rank = lineRankCount - numNbBlockTable;
            string textoTraducido = "";
            for (int contBlockTable = rank; contBlockTable < rank + numNbBlockTable; contBlockTable++)
            {
                string referencia = this._Catalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Arts, -1, contBlockTable, 0);
                string infoReferencia = this._Catalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Arts, -1, contBlockTable, 1);
                for (int j = 0; j < this._TablaTraduccion.Count; j++)
                {
                    // Matching is by prefix, so when several entries match, the table's order
                    // decides which one is used.
                    if (referencia.StartsWith(this._TablaTraduccion[j].Referencia) && this._TablaTraduccion[j].Textos.ContainsKey(this._TablaTraduccion.IdiomaTraduccion)) {
                        // The text is lowercased before the substitutions, so the words to remove
                        // must be given in lower case to match.
                        textoTraducido = this._TablaTraduccion[j].Textos[this._TablaTraduccion.IdiomaTraduccion].ToLower();

                        // Procesar texto traducido.
                        foreach (string palabraSustituir in this._PalabrasSustituir)
                        {
                            textoTraducido = textoTraducido.Replace(palabraSustituir, "");
                        }
                        textoTraducido = Utils.Extensions.QuitarPrimerEspacioYCapitalizaPrimeraLetra(textoTraducido);

                        // establecer texto traducido.
                        if (!String.IsNullOrEmpty(descripcion))
                        {
                            // Each matching row sets the same key, so in a block with several rows
                            // the last row that matches sets the final long text.
                            this._Catalog.DicoSetStringFromKey(descripcion, this._LanguageDestino, textoTraducido);
                        }
                        // When the block has a long description, only reference mode goes on to
                        // write a short text. Example: in DESC_LARGA mode a non-empty description
                        // stops here for each row, and the short key is left unchanged.
                        if (!String.IsNullOrEmpty(descripcion) && this.Opciones.TipoCargaDescripcion != CatalogoOpcionesTraduccion.TIPO_CARGA_DESC_REFERENCIA)
                        {
                            break;
                        }
                        switch (this.Opciones.TipoCargaDescripcion)
                        {
                            case CatalogoOpcionesTraduccion.TIPO_CARGA_NO_ESTABLECER:
                                break;
                            case CatalogoOpcionesTraduccion.TIPO_CARGA_DESC_DESC_CORTA:
                                this._Catalog.DicoSetStringFromKey(descripcionCorta, this._LanguageDestino, textoTraducido);
                                break;
                            case CatalogoOpcionesTraduccion.TIPO_CARGA_DESC_REFERENCIA:
                                string referenciaSel = this._TablaTraduccion[j].Referencia;
                                if (numNbBlockTable > 1)
                                {
                                    // "(...)" is added for three or more rows, and for two rows
                                    // unless the row's info is "I" or "D".
                                    if (!(numNbBlockTable == 2 && (infoReferencia == "I" || infoReferencia == "D")))
                                    {
                                        referenciaSel += "(...)";
                                    }
                                }
                                // Only the block's first article row writes the short key.
                                if (contBlockTable == rank) {
                                    this._Catalog.DicoSetStringFromKey(descripcionCorta, this._LanguageDestino, referenciaSel);
                                }
                                break;
                            case CatalogoOpcionesTraduccion.TIPO_CARGA_DESC_DESC_LARGA:
                                this._Catalog.DicoSetStringFromKey(descripcionCorta, this._LanguageDestino, textoTraducido);
                                break;
                        }
                        // Stops at the first matching entry for this row.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Joins the lines of a multi-line description into one line. A line that starts with a
        /// number is joined with ", " unless the line before it ends with a comma; other lines are
        /// joined with a space. Example: "Mueble", "60 cm", "blanco" gives "Mueble, 60 cm blanco".
        /// </summary>
        private string ProcesaDescripcionLarga(string descripcionLarga)
        {
            string descripcionTraducir = "";
            int cont = 0;
            // The text is split on Environment.NewLine with empty entries dropped, so blank lines
            // do not count.
            string[] descripciones = descripcionLarga.MySplitAll(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries);
            if (descripciones.Count() > 1)
            {
                foreach (string tempDescripcion in descripciones)
                {
                    string[] tmpDescrip = tempDescripcion.MySplitAll(" ", StringSplitOptions.RemoveEmptyEntries);
                    
                    if (cont > 0 && cont < descripciones.Count())
                    {
                        double tmpEnteros;
                        if (double.TryParse(tmpDescrip[0], out tmpEnteros))
                        {
                            if (!descripciones[cont - 1].EndsWith(","))
                            {
                                descripcionTraducir += ", " + tempDescripcion;
                            }
                            else
                            {
                                descripcionTraducir += " " + tempDescripcion;
                            }
                        }
                        else
                        {
                            descripcionTraducir += " " + tempDescripcion;
                        }
                    }
                    else
                    {
                        descripcionTraducir += tempDescripcion;
                    }

                    cont++;
                }
            }
            else
            {
                // A description with one line or none is returned unchanged.
                descripcionTraducir = descripcionLarga;
            }

            
            return descripcionTraducir;
        }
        #endregion
    }
}
