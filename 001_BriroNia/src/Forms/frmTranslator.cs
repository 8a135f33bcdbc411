/*
 * Shows every base text of the Translations store in a grid, with one editable column per
 * configured language and one row per entry of ValoresBase, in the same order. On OK, the grid's
 * DataTable is written back: row x updates ValoresBase[x], then each language's text is stored
 * against that row's Spanish value, and GuardaTextos persists the result. Saving relies on the
 * rows staying in the order they were loaded, which the designer supports by disallowing added or
 * deleted rows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using BriroNia.Utils;

namespace BriroNia.Forms
{
    public partial class frmTranslator : Form
    {
        #region <Variables privadas>

        List<string> _Languages;
        private Utils.Translations _Trans;
        private int _CallParams;
        private KD.SDK.Appli _Appli;

        #endregion

        #region <Constructores>

        public frmTranslator(KD.SDK.Appli appli, int callParams = -1)
        {
            InitializeComponent();
            _CallParams = callParams;
            // The store is built with "ESP" as its base language, and the code assumes that name
            // is also one of Config.Languages.
            _Trans = new BriroNia.Utils.Translations("ESP", null, BriroNia.Utils.Config.PathTranslation);
            // Each entry becomes both a DataTable column name and a key for RecuperaTexto, so the
            // grid headers are these exact strings.
            _Languages = BriroNia.Utils.Config.Languages;
            _Appli = appli;
        }

        #endregion

        private void frmTranslator_Load(object sender, EventArgs e)
        {
            CargarTextos();
            CargarTraducciones();

        }

        private void bOk_Click(object sender, EventArgs e)
        {
            // The grid is bound to the DataTable built in CargarTextos, so the cast gets the same
            // table, now holding the user's edits.
            DataTable dt = (DataTable)this.dgvTraducir.DataSource;
            GuardaTraduccion(dt);
            this.Close();
        }

        /// <summary>
        /// Incluye los valores de textos almacenados en la clase en la tabla para traducir
        /// </summary>
        private void CargarTextos()
        {
            this.dgvTraducir.Columns.Clear();
            this.dgvTraducir.AutoGenerateColumns = true;
            this.dgvTraducir.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            DataTable dt = new DataTable();
            foreach (string lng in _Languages)
            {
                dt.Columns.Add(lng, Type.GetType("System.String"));
            }
            this.RellenaTabla(dt);
            // Setting the source to null first forces the grid to rebind and regenerate its
            // columns from the new table.
            dgvTraducir.DataSource = null;
            dgvTraducir.DataSource = dt;            
        }

        /// <summary>
        /// Carga la traducción del formulario con los textos propios que se habían añaddo en la aplicación
        /// </summary>
        private void CargarTraducciones()
        {
            // _Appli is dereferenced without a check, so this form needs a non-null Appli.
            this.Text = this._Trans.RecuperaTexto(this._Trans.ValoresBase[Classes.Constantes.CTRL_FRMTRANSLATOR_INT], _Appli.GetLanguage());
            this.lInstrucciones.Text = this._Trans.RecuperaTexto(this._Trans.ValoresBase[Classes.Constantes.CTRL_LINSTRUCCTRAD_INT], _Appli.GetLanguage());
        }

        /// <summary>
        /// Incluye todos los textos en la tabla
        /// </summary>
        /// <param name="dt"></param>
        private void RellenaTabla(DataTable dt)
        {
            // Row order follows ValoresBase, which is what lets GuardaTraduccion match rows back
            // to entries by index.
            for (int x = 0; x < _Trans.ValoresBase.Count; x++)
            {
                string texto = _Trans.ValoresBase[x];
                RellenaLineaTabla(dt, texto);
            }
        }

        private void RellenaLineaTabla(DataTable dt, string texto)
        {
            DataRow row = dt.NewRow();
            RellenaLinea(texto, row);
            dt.Rows.Add(row);
        }

        private void RellenaLinea(string texto, DataRow row)
        {
            foreach (string lng in _Languages)
            {
                row[lng] = _Trans.RecuperaTexto(texto, lng);
            }
        }

        private void GuardaTraduccion(DataTable dt)
        {
            for (int x = 0; x < _Trans.ValoresBase.Count; x++)
            {
                // The edited Spanish cell replaces the base text first, so the other languages are
                // stored under the new key.
                _Trans.ValoresBase[x] = dt.Rows[x]["ESP"].ToString();
                string texto = _Trans.ValoresBase[x];
                GuardaLinea(texto, dt.Rows[x]);
            }
            _Trans.GuardaTextos();
        }

        private void GuardaLinea(string texto, DataRow row)
        {
            // Reads the "ESP" column; if no such column exists, indexing the row throws.
            string lngBase = row["ESP"].ToString();
            foreach (string lng in _Languages)
            {
                // The Spanish column is in the loop too, so the base text is also stored as its
                // own translation.
                _Trans.EstableceTextoTraducido(lngBase, lng, row[lng].ToString());
            }
        }
    }
}
