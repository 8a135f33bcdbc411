/*
 * Collects a new catalogue key, typed twice, and hands it to Config.NuevaClave. Saving checks that
 * both boxes are filled and that they match. After a save, the user either clears the boxes to
 * enter another key or closes the form. The checkbox switches both boxes between masked and plain
 * display together.
 */
using System;
using System.Windows.Forms;
using BriroNia.Utils;

namespace BriroNia.Forms
{
    /// <summary>
    /// Formulario para añadir nuevas claves al listado de claves de catálogos
    /// </summary>
    public partial class frmPasswords : Form
    {
        #region <Constructores>

        public frmPasswords()
        {
            InitializeComponent();
        }

        #endregion

        #region <Eventos>

        /// <summary>
        /// Evento que valida y guarda la clave introducida en el formulario
        /// </summary>
        /// <param name="sender">Elemento pincando</param>
        /// <param name="e">Evento ejecutado</param>
        private void bGuardarCambios_Click(object sender, EventArgs e)
        {
            // Every check runs, so several messages are joined with no separator; an empty first
            // box with "abc" in the second gives the missing-value text followed directly by the
            // mismatch text.
            string msjError = "";
            if (string.IsNullOrEmpty(tbPassword.Text))
                msjError += "Debe introducir un valor para el password";
            if (string.IsNullOrEmpty(tbPasswordRepite.Text))
                msjError += "Debe introducir un valor para la comprobación del password";
            // Two empty boxes are equal, so this check adds nothing in that case; only the two
            // empty-value messages appear.
            if (tbPassword.Text != tbPasswordRepite.Text)
                msjError += "Los valores introducidos no coinciden";
            if (!string.IsNullOrEmpty(msjError))
            {
                MessageBox.Show("Error guardando datos: " + Environment.NewLine + msjError, "Error.",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            GuardarClave(tbPassword.Text);
            if (MessageBox.Show("Clave guardada. ¿Quieres guardar otra? En caso de que no, se cerrará el formulario", "Datos guardados",
                MessageBoxButtons.YesNo, MessageBoxIcon.Information) ==System.Windows.Forms.DialogResult.Yes)
            {
                this.tbPassword.Text = "";
                this.tbPasswordRepite.Text = "";
            }
            else
                this.Close();
        }

        private void GuardarClave(string clave)
        {            
            // Storing the key is entirely up to the Config.NuevaClave setter; this form keeps no
            // copy of it.
            BriroNia.Utils.Config.NuevaClave = clave;
        }

        /// <summary>
        /// Evento que cambia el password char del textbox de password
        /// </summary>
        /// <param name="sender">Elemento pincando</param>
        /// <param name="e">Evento ejecutado</param>
        private void checkBox1_CheckedChanged(object sender, EventArgs e)
        {
            if (checkBox1.Checked)
            {
                // new char() is '\0', and a PasswordChar of '\0' shows the typed characters as
                // plain text.
                tbPassword.PasswordChar = new char();
                this.tbPasswordRepite.PasswordChar = new char();
            }
            else
            {
                tbPassword.PasswordChar = '#';
                this.tbPasswordRepite.PasswordChar = '#';
            }
        }
        private void bSalir_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        #endregion
    }
}
