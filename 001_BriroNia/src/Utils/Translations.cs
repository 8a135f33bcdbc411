/*
 * Keeps a quoted, semicolon-separated text file with one column per language and one row per text,
 * and loads it into a DataTable so texts can be looked up and translated. The constructor creates
 * the file if it is missing and then loads it. A file with no data rows is first filled with a
 * fixed set of texts copied into every language, saved, and read back so the normal parsing runs.
 * _ValoresBase mirrors the table's first column row by row, and EstableceTextoTraducido depends on
 * that order. TraduceText adds unknown texts and saves at once, while EstableceTextoTraducido
 * changes only memory until GuardaTextos is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Data;
using BriroNia.Classes;

namespace BriroNia.Utils
{
    public class Translations
    {
        /// <summary>
        /// Name of the column that RecuperaTexto searches for the key text.
        /// </summary>
        private string _BaseLanguage;
        private string _Path;
        /// <summary>
        /// Column names in file order. Loading a file replaces them with its header, and CreaTabla
        /// takes them from Config.Languages when they are null.
        /// </summary>
        private List<string> _Languages;
        /// <summary>
        /// Holds one entry per table row, in the same order, taken from the first column. Adding a
        /// row without adding it here would misalign EstableceTextoTraducido.
        /// </summary>
        private List<string>                            _ValoresBase;       // Textos base


        /// <summary>
        /// Null means the header has not been parsed yet, and ToDataTable builds the columns only
        /// in that case.
        /// </summary>
        private DataTable _TablaDatos;

        public Translations(string baseLanguage, List<string> languages, string path)
        {
            _ValoresBase = new List<string>();
            _BaseLanguage = baseLanguage;
            _Path = path;
            FileInfo f = new FileInfo(_Path);
            _Languages = languages;
            if (!f.Exists)
            {
                if (!f.Directory.Exists)
                {
                    f.Directory.Create();
                }
                // File.Create returns an open stream, so it is closed at once to let CargaTextos
                // read the file.
                File.Create(f.FullName).Close();
            }

            CargaTextos(f);
        }

        private string Cabecera
        {
            get
            {
                // For ["es","en"] this gives es";"en, and the wrapping below makes it "es";"en".
                // With null or no languages the header line is empty.
                string result = _Languages != null ? string.Join("\";\"", _Languages) : "";
                if (!string.IsNullOrEmpty(result))
                {
                    result = "\"" + result + "\"";
                }

                return result;
            }
        }

        public List<string> ValoresBase
        {
            get { return _ValoresBase; }
            set { _ValoresBase = value; }
        }

        private void CargaTextos(FileInfo f)
        {
            List<string> lineas = File.ReadAllLines(f.FullName).ToList();
            // Zero or one line means there are no data rows, at most a header.
            if (lineas.Count <= 1)
            {
                // No hay informacion en el fichero
                AltaDeTextos();
                GuardaTextos(f);
                // Vuelvo a cargar lo grabado para que haga el tratamiento habitual
                _TablaDatos = null;
                lineas = File.ReadAllLines(f.FullName).ToList();
            }
            ToDataTable(lineas);
        }

        /// <summary>
        /// Starts a fresh table and adds each constant as one row holding the constant itself under
        /// every language, so untranslated texts show as they are.
        /// </summary>
        private void AltaDeTextos()
        {
            //  Meto los textos base en todos los idiomas
            CreaTabla();
            AltaDeTexto(Constantes.CTRL_LTRADUCIR);
            AltaDeTexto(Constantes.CTRL_FRMTRANSLATOR);
            AltaDeTexto(Constantes.CTRL_LINSTRUCCTRAD);

            AltaDeTexto(Constantes.CTRL_FRMMEDENC);
            AltaDeTexto(Constantes.CTRL_LTITULO);
            AltaDeTexto(Constantes.CTRL_LTIPOCASCO);
            AltaDeTexto(Constantes.CTRL_LTIPOCAJEO);
            AltaDeTexto(Constantes.CTRL_LREFERENCIA);

            AltaDeTexto(Constantes.CTRL_TTGUARDAR);
            AltaDeTexto(Constantes.CTRL_TTIMPRIMIR);
            AltaDeTexto(Constantes.CTRL_TTSALIR);

            AltaDeTexto(Constantes.CTRL_LANCHURAMM);
            AltaDeTexto(Constantes.CTRL_LENMM);

            AltaDeTexto(Constantes.CE_CAJEO_DERECHO);
            AltaDeTexto(Constantes.CE_CAJEO_IZQUIERDO);
            AltaDeTexto(Constantes.CE_CAJEO_CENTRAL);

            AltaDeTexto(Constantes.CE_LADODERECHO);
            AltaDeTexto(Constantes.CE_ANCHO);
            AltaDeTexto(Constantes.CE_LADOIZQUIERDO);
            AltaDeTexto(Constantes.CE_FONDO);
            AltaDeTexto(Constantes.TC_CASCO_NORMAL);
            AltaDeTexto(Constantes.TC_CASCO_RANGULAR);

            AltaDeTexto(Constantes.CTRL_MNU_MODIFICAR_CAJEO);

            AltaDeTexto(Constantes.MSJ_ERROR1);
            AltaDeTexto(Constantes.MSJ_ERRORGUARDANDO);
            AltaDeTexto(Constantes.MSJ_ERROR2);
            AltaDeTexto(Constantes.MSJ_PILADELLAMADAS);
            AltaDeTexto(Constantes.MSJ_ATENCION);
            AltaDeTexto(Constantes.MSJ_CERRARVENTANA);
            AltaDeTexto(Constantes.MSJ_DATOSENCASTRE);

            AltaDeTexto(Constantes.CTRL_FRMMEDDIA);
            AltaDeTexto(Constantes.CTRL_LTITULO_DIAG);

            AltaDeTexto(Constantes.D_DIAGONAL_LI);
            AltaDeTexto(Constantes.D_DIAGONAL_LD);
            AltaDeTexto(Constantes.D_DIAGONAL_D);
            AltaDeTexto(Constantes.D_DIAGONAL_AG);

            AltaDeTexto(Constantes.CTRL_MNU_MODIFICAR_DIAGONAL);

            AltaDeTexto(Constantes.MSJ_DATOSDIAGONAL);
            AltaDeTexto(Constantes.MSJ_CALCULODIAGONAL);
            AltaDeTexto(Constantes.MSJ_CALCULODIAGONAL_LILDBIG);


            AltaDeTexto(Constantes.D_DIAGONAL_CI);
            AltaDeTexto(Constantes.D_DIAGONAL_CD);

            AltaDeTexto(Constantes.CE_CHAFLAN_DERECHO);
            AltaDeTexto(Constantes.CE_CHAFLAN_IZQUIERDO);

        }

        private void CreaTabla()
        {
            _TablaDatos = new DataTable();
            // With no language list given and none read from a file, the columns come from
            // Config.Languages.
            if (_Languages == null)
            {
                _Languages = Config.Languages;
            }
            foreach (string c in _Languages)
            {
                _TablaDatos.Columns.Add(c, System.Type.GetType("System.String"));
            }

        }

        /// <summary>
        /// Adds a row with the same text under every language column. Outside the seeding path,
        /// callers must also add the text to _ValoresBase.
        /// </summary>
        private void AltaDeTexto(string texto)
        {
            DataRow fila = _TablaDatos.NewRow();
            foreach (string c in _Languages)
            {
                fila[c] = texto;
            }
            _TablaDatos.Rows.Add(fila);
        }

        /// <summary>
        /// Writes the whole table back to the file given to the constructor, replacing its content.
        /// </summary>
        public void GuardaTextos()
        {
            FileInfo f = new FileInfo(_Path);
            GuardaTextos(f);
        }

        private void GuardaTextos(FileInfo f)
        {
            List<string> lineas = new List<string>();
            lineas.Add(Cabecera);
            foreach (DataRow fila in _TablaDatos.Rows)
            {
                string linea = "";
                foreach(DataColumn columna in _TablaDatos.Columns)
                {
                    // Each value is wrapped in quotes and followed by a semicolon, and the
                    // trailing one is cut below, so a row ("Hola","Hello") becomes "Hola";"Hello".
                    linea += string.Format("\"{0}\";", fila[columna].ToString());
                }
                linea = linea.Substring(0, linea.Length - 1);
                lineas.Add(linea);
            }
            File.WriteAllLines(f.FullName, lineas);
        }


        private void ToDataTable(List<string> lineas)
        {
            if (_TablaDatos == null)
            {
                // Splitting the header "es";"en" on the quote-semicolon-quote separator leaves "es
                // and en", and the next two lines strip the outer quotes. With one language, the
                // first and last pieces are the same element.
                string[] idiomas = lineas[0].Split(new string[] { "\";\"" }, StringSplitOptions.RemoveEmptyEntries);
                idiomas[0] = idiomas[0].Replace("\"", "");
                idiomas[idiomas.Count() - 1] = idiomas[idiomas.Count() - 1].Replace("\"", "");
                _Languages = idiomas.ToList();
                // The parsed list also becomes Config.Languages, so other code that reads it sees
                // the file's languages.
                Config.Languages = _Languages;
                CreaTabla();
            }
            for (int i = 1; i < lineas.Count; i++)
            {
                // None keeps empty fields, so an empty translation stays in its column position.
                string[] textos = lineas[i].Split(new string[] { "\";\"" }, StringSplitOptions.None);
                RellenaTabla(textos);
            }

        }

        private void RellenaTabla(string[] textos)
        {
            DataRow fila = _TablaDatos.NewRow();
            // Values go in by position, so each row's field order must follow the header. Only the
            // first and last pieces still carry the outer quotes left by the split.
            for (int i = 0; i < textos.Count(); i++)
            {
                if (i == 0 || i == textos.Count() - 1)
                {
                    fila[i] = textos[i].Replace("\"", "");
                }
                else
                {
                    fila[i] = textos[i];
                }
                // The first column feeds _ValoresBase, which keeps it aligned with the row order.
                if (i == 0) _ValoresBase.Add(textos[i].Replace("\"", ""));
            }
            _TablaDatos.Rows.Add(fila);
        }


        /// <summary>
        /// Idioma en que TraduceText devuelve los textos (el del programa anfitrión).
        /// </summary>
        public string Idioma { get; set; }

        /// <summary>
        /// El texto en el Idioma; el propio texto cuando no tiene traducción. Un texto que el
        /// fichero aún no tiene se añade a él, para que el traductor lo ofrezca.
        /// </summary>
        public string TraduceText(string texto)
        {
            // An unknown text becomes a new row and is saved at once, so the file lists every text
            // the program has asked for.
            if (!_ValoresBase.Contains(texto))
            {
                AltaDeTexto(texto);
                _ValoresBase.Add(texto);
                GuardaTextos();
            }
            // Checking Idioma against the language list avoids looking up a column the table does
            // not have.
            string traducido = _Languages != null && _Languages.Contains(Idioma) ? RecuperaTexto(texto, Idioma) : "";
            return string.IsNullOrEmpty(traducido) ? texto : traducido;
        }

        /// <summary>
        /// Scans every row, compares its base-language column with key and returns the value under
        /// keyLanguage. If several rows match, the last one wins, and no match gives an empty
        /// string.
        /// </summary>
        public string RecuperaTexto(string key, string keyLanguage)
        {
            string result = "";
            foreach (DataRow fila in _TablaDatos.Rows)
            {
                if (fila[_BaseLanguage].ToString() == key) result = fila[keyLanguage].ToString();
            }
            return result;

        }

        /// <summary>
        /// Pairs the i-th entry of _ValoresBase with the i-th table row and sets keyLanguage on
        /// every row whose base text equals texto. It returns true if at least one row matched.
        /// Only the in-memory table changes, and GuardaTextos writes it to the file.
        /// </summary>
        public bool EstableceTextoTraducido(string texto, string keyLanguage, string textoTraducido)
        {
            bool result = false;

            int i = 0;
            foreach (string s in this._ValoresBase)
            {
                DataRow fila = _TablaDatos.Rows[i];
                if (s == texto)
                {
                    fila[keyLanguage] = textoTraducido;
                    result = true;
                }
                i++;
            }

            return result;
        }
        
    }
}
