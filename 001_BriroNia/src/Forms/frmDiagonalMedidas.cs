/*
 * A dialog for setting the measurements of a furniture carcass at a non-square angle: it shows one
 * of three measurement controls, chosen by carcass type and chamfer side, and saves or prints a
 * picture of it. On load it fills the combos, preselects them from the object's script and the
 * diagonal's extra info, builds the matching control and then fills it from the diagonal's
 * description. The LI, LD, D and AG properties forward to whichever control is current, so every
 * read or write of measures goes through the single control that CargaControlTipoDeCasco leaves in
 * place. Saving renders the measurement panel to a file and closes the form. FormClosing then asks
 * for confirmation on Cancel or validates the values on OK, and can keep the form open.
 */
using System;
using System.IO;
using System.Linq;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using KD.SDK;
using BriroNia.Classes;
using BriroNia.Forms.UserControls;
using BriroNia.Utils;

namespace BriroNia.Forms
{
    public partial class frmDiagonalMedidas : Form
    {
        #region Constantes privadas
        // Tipos de casco
        private const int CASCO_NORMAL = 0;
        private const int CASCO_RINCON = 1;
        /// <summary>
        /// Indexes into cbTipoDeCajeo, tied the same way to the order of the side items in
        /// CargarCombos.
        /// </summary>
        private const int CHAFLAN_IZQUIERDO = 0;
        private const int CHAFLAN_DERECHO = 1;
        #endregion

        #region Variables privadas
        private Appli _Appli;
        private Scene _Scene;
        /// <summary>
        /// Parent of the diagonal object, or the active object when there is no parent; its width
        /// and reference are read once in the constructor.
        /// </summary>
        private int _IdObject;
        /// <summary>
        /// The id passed in by the caller, used for the chamfer side info, the measurement
        /// description and the saved file name.
        /// </summary>
        private int _IdDiagonal;
        /// <summary>
        /// Width as returned by the scene, passed unchanged to each measurement control's
        /// constructor.
        /// </summary>
        private string _AnchuraMueble;
        private string _Referencia;
        /// <summary>
        /// Forwarded to the translator form.
        /// </summary>
        private int _CallParams;
        private Translations _Translations;
        /// <summary>
        /// Only one of these three controls is non-null at a time after CargaControlTipoDeCasco
        /// runs; the other two are left null.
        /// </summary>
        private ucMedidasDiagonal _CntrlDiagonal;
        private ucMedidasDiagonalCI _CntrlDiagonalCI;
        private ucMedidasDiagonalCD _CntrlDiagonalCD;
        #endregion

        #region Propiedades públicas
        /// <summary>
        /// Set from the stored script on load; the combo handlers do not update it.
        /// </summary>
        public bool TipoCasco { get; set; }
        /// <summary>
        /// Overwritten by every control rebuild with the lowercase text of the selected side item.
        /// </summary>
        public string TipoChaflan { get; set; }

        public int LI
        {
            get
            {
                // At most one control exists, so one branch at most supplies the value; with no
                // control yet the getter returns 0. Chamfer controls store this measure as CI.
                int ci = 0;
                if (_CntrlDiagonal != null)
                {
                    ci = _CntrlDiagonal.LI;
                }
                if (_CntrlDiagonalCI != null)
                {
                    ci = _CntrlDiagonalCI.CI;
                }
                if (_CntrlDiagonalCD != null)
                {
                    ci = _CntrlDiagonalCD.CI;
                }
                return ci;
            }
            set
            {
                // With no control present the value is dropped, so measures can only be set after
                // a control has been built.
                if (_CntrlDiagonal != null)
                {
                    _CntrlDiagonal.LI = value;
                }
                if (_CntrlDiagonalCI != null)
                {
                    _CntrlDiagonalCI.CI = value;
                }
                if (_CntrlDiagonalCD != null)
                {
                    _CntrlDiagonalCD.CI = value;
                }
            }
        }

        public int LD
        {
            get
            {
                // Chamfer controls expose this measure as CD; the corner control exposes it as LD.
                int cd = 0;
                if (_CntrlDiagonal != null)
                {
                    cd = _CntrlDiagonal.LD;
                }
                if (_CntrlDiagonalCI != null)
                {
                    cd = _CntrlDiagonalCI.CD;
                }
                if (_CntrlDiagonalCD != null)
                {
                    cd = _CntrlDiagonalCD.CD;
                }
                return cd;
            }
            set
            {
                if (_CntrlDiagonal != null)
                {
                    _CntrlDiagonal.LD = value;
                }
                if (_CntrlDiagonalCI != null)
                {
                    _CntrlDiagonalCI.CD = value;
                }
                if (_CntrlDiagonalCD != null)
                {
                    _CntrlDiagonalCD.CD = value;
                }
            }
        }

        public int D
        {
            get
            {
                // Read from whichever control is current, including the chamfer controls, which
                // were given a depth of 0 when built.
                int d = 0;
                if (_CntrlDiagonal != null)
                {
                    d = _CntrlDiagonal.D;
                }
                if (_CntrlDiagonalCI != null)
                {
                    d = _CntrlDiagonalCI.D;
                }
                if (_CntrlDiagonalCD != null)
                {
                    d = _CntrlDiagonalCD.D;
                }

                return d;
            }
            set
            {
                if (_CntrlDiagonal != null)
                {
                    _CntrlDiagonal.D = value;
                }
                if (_CntrlDiagonalCI != null)
                {
                    _CntrlDiagonalCI.D = value;
                }
                if (_CntrlDiagonalCD != null)
                {
                    _CntrlDiagonalCD.D = value;
                }
            }
        }

        public double AG
        {
            get
            {
                double ag = 0;
                if (_CntrlDiagonal != null)
                {
                    ag = _CntrlDiagonal.AG;
                }
                if (_CntrlDiagonalCI != null)
                {
                    ag = _CntrlDiagonalCI.AG;
                }
                if (_CntrlDiagonalCD != null)
                {
                    ag = _CntrlDiagonalCD.AG;
                }
                return ag;
            }
            set
            {
                if (_CntrlDiagonal != null)
                {
                    _CntrlDiagonal.AG = value;
                }
                if (_CntrlDiagonalCI != null)
                {
                    _CntrlDiagonalCI.AG = value;
                }
                if (_CntrlDiagonalCD != null)
                {
                    _CntrlDiagonalCD.AG = value;
                }
            }
        }
        #endregion

        #region Constructor
        public frmDiagonalMedidas()
        {
            InitializeComponent();
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// The default DialogResult of Cancel makes any close other than a successful save go
        /// through the confirmation prompt in FormClosing.
        /// </summary>
        public frmDiagonalMedidas(Appli appli, int idCajeo, int callParams = -1)
        {
            InitializeComponent();
            _CallParams = callParams;
            _Appli = appli;
            _Scene = _Appli.Scene;
            // A negative parent id falls back to the active object in the scene.
            _IdObject = _Scene.ObjectGetParentId(idCajeo);
            if (_IdObject < 0)
            {
                _IdObject = _Scene.GetActiveObject();
            }
            _AnchuraMueble = _Scene.ObjectGetInfo(_IdObject, SceneEnum.ObjectInfo.Width);
            _Referencia = _Scene.ObjectGetInfo(_IdObject, SceneEnum.ObjectInfo.Reference);
            _IdDiagonal = idCajeo;
            DialogResult = DialogResult.Cancel;
            _Translations = new Translations("ESP", null, Config.PathTranslation);
        }
        #endregion

        #region Eventos del formulario
        private void bSalir_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void frmDiagonalMedidas_Load(object sender, EventArgs e)
        {
            CargarTraducciones();
            CargarCombos();
            // Cargo la referencia
            string referenciaImpresa = lReferencia.Text;
            // CargarTraducciones has already replaced the label with the translated text, so that
            // text must contain the {0} placeholder that receives the reference.
            lReferencia.Text = String.Format(referenciaImpresa, _Referencia);
            string at = "";
            // Control de elección del tipo de casco en función de lo guardado en el mueble
            cbTipoDeCajeo.SelectedIndex = 0;
            cbTipoDeCasco.SelectedIndex = CASCO_NORMAL;
            at = _Scene.ObjectGetScript(_IdObject);
            // The chamfer side is read from the diagonal object itself, while the carcass type
            // comes from the parent's script.
            string ch = _Scene.ObjectGetInfo(_IdDiagonal, SceneEnum.ObjectInfo.SIObjExtra7);
            bool tipoCasco = CapituloEspecial.DetectaTipoDeCascoRincon(at);
            string tipoChaflan = CapituloEspecial.DetectaTipoDeChaflan(ch);
            TipoCasco = tipoCasco;
            TipoChaflan = tipoChaflan;
            if (tipoCasco)
            {
                cbTipoDeCasco.SelectedIndex = CASCO_RINCON;
            }
            if (tipoChaflan != "")
            {
                // The stored side is normalised the same way as the combo items in CargarCombos
                // and matched ignoring case. A side with no matching item keeps the first side.
                tipoChaflan = tipoChaflan.Trim().CapitalizaPrimeraLetra();
                // FindStringExact returns -1 when nothing matches; Math.Max turns that into 0, the
                // left side.
                cbTipoDeCajeo.SelectedIndex = Math.Max(0, cbTipoDeCajeo.FindStringExact(tipoChaflan));
            }
            // The index changes above have already built a control through the event handlers;
            // this call rebuilds it for the final pair of selections.
            CargaControlTipoDeCasco();
            CargarImagenes();
            // Measurements are loaded last, into the control of the final pair of selections.
            CargarMedidasDiagonalDesdeDescripcion();           
        }

        private void CargarImagenes()
        {
            // The presence of print.png decides whether all three button images and the window
            // icon are loaded.
            if (File.Exists(Config.PathImagesResources + "print.png"))
            {
                bImprimir.Image = Image.FromFile(Config.PathImagesResources + "print.png");
                bGuardarCambios.Image = Image.FromFile(Config.PathImagesResources + "OK.png");
                bSalir.Image = Image.FromFile(Config.PathImagesResources + "Close.png");
                Icon = new Icon((Config.PathImagesResources + "logoin.ico").ToString());
            }
        }

        private void CargaControlTipoDeCasco()
        {
            // En función del valor seleccionado anteriormente, se pone un control u otro en 
            // el Panel adecuado. The measures of the control being replaced go to the new one.
            int li = LI, ld = LD, d = D;
            // Read before the controls are cleared, so the measures carry over; on the first call
            // no control exists and all four are 0.
            double ag = AG;
            // The controls dropped here are disposed, and the images they loaded with them.
            foreach (Control anterior in pCargadorControlMedidasImagen.Controls.Cast<Control>().ToList())
                anterior.Dispose();
            // The list copy is iterated because disposing a child removes it from the Controls
            // collection being walked.
            pCargadorControlMedidasImagen.Controls.Clear();
            _CntrlDiagonal = null;
            _CntrlDiagonalCI = null;
            _CntrlDiagonalCD = null;
            // Re-enabled on each rebuild and disabled again only in the corner case, where the
            // side does not apply.
            cbTipoDeCajeo.Enabled = true;
            switch (cbTipoDeCasco.SelectedIndex)
            {
                case CASCO_NORMAL:
                    switch (cbTipoDeCajeo.SelectedIndex)
                    {
                        case CHAFLAN_IZQUIERDO:
                            _CntrlDiagonalCI = new ucMedidasDiagonalCI(_AnchuraMueble, _Appli);
                            pCargadorControlMedidasImagen.Controls.Add(_CntrlDiagonalCI);
                            // El control se colocará en el centro del panel
                            _CntrlDiagonalCI.Location = pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlDiagonalCI);
                            // Depth is passed as 0 for chamfer carcasses.
                            _CntrlDiagonalCI.EstablecerDimensiones(li, ld, 0, ag);
                            break;
                        case CHAFLAN_DERECHO:
                            _CntrlDiagonalCD = new ucMedidasDiagonalCD(_AnchuraMueble, _Appli);
                            pCargadorControlMedidasImagen.Controls.Add(_CntrlDiagonalCD);
                            // El control se colocará en el centro del panel
                            _CntrlDiagonalCD.Location = pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlDiagonalCD);
                            // As with the left side, depth is not carried: switching from a corner
                            // control with a depth to either chamfer control loses it.
                            _CntrlDiagonalCD.EstablecerDimensiones(li, ld, 0, ag);
                            break;
                        default:
                            break;
                    }
                    break;
                case CASCO_RINCON:
                    _CntrlDiagonal = new ucMedidasDiagonal(_AnchuraMueble, _Appli);
                    pCargadorControlMedidasImagen.Controls.Add(_CntrlDiagonal);
                    // El control se colocará en el centro del panel
                    _CntrlDiagonal.Location = pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlDiagonal);
                    // Only the corner control receives the carried depth.
                    _CntrlDiagonal.EstablecerDimensiones(li, ld, d, ag);
                    // The side combo is locked while the corner type is selected; its last value
                    // still feeds TipoChaflan below.
                    cbTipoDeCajeo.Enabled = false;
                    break;
                default:
                    break;
            }
            // Runs for every branch, including the corner case, so TipoChaflan always reflects the
            // side combo's current text in lowercase.
            TipoChaflan = cbTipoDeCajeo.Items[cbTipoDeCajeo.SelectedIndex].ToString().ToLower();
        }

        private void cbTipoDeCasco_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Se carga el mando específico en función de la elección del usuario
            CargaControlTipoDeCasco();
        }

        private void cbTipoDeCajeo_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Se carga el mando específico en función de la elección del usuario
            CargaControlTipoDeCasco();
        }

        private void bGuardarCambios_Click(object sender, EventArgs e)
        {
            // Set first so that the Close in finally takes the validation branch of FormClosing
            // instead of the confirmation prompt.
            DialogResult = DialogResult.OK;


            // The image is taken and written before validation runs, so it is saved even when
            // FormClosing then keeps the form open.
            Bitmap bmp = GenerateBitmap();
            // Nombre del fichero
            var file = Interface.ConstruyeNombreFichero(_Appli, _IdDiagonal);
            try
            {
                // On failure the message shows the target path, the exception text and its stack
                // trace, and the form still tries to close.
                bmp.Save(file);
            }
            catch (Exception bex)
            {
                string sError1 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERRORGUARDANDO_INT], _Appli.GetLanguage());
                string sError2 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERROR2_INT], _Appli.GetLanguage());
                string sError3 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_PILADELLAMADAS_INT], _Appli.GetLanguage());
                string sError4 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ATENCION_INT], _Appli.GetLanguage());

                MessageBox.Show(sError1 + file + Environment.NewLine + sError2 + bex.Message + Environment.NewLine + sError3 + Environment.NewLine + bex.StackTrace, sError4, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                Close();
            }
        }

        private void frmDiagonalMedidas_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Cancel covers both the exit button and closing from the window frame, because the
            // constructor sets Cancel as the default.
            DialogResult dr = this.DialogResult;
            var titulo = (_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ATENCION_INT], _Appli.GetLanguage()));
            if (dr == DialogResult.Cancel)
            {
                var r = MessageBox.Show(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_CERRARVENTANA_INT], _Appli.GetLanguage()), titulo, MessageBoxButtons.OKCancel, MessageBoxIcon.Question);
                if (r == DialogResult.Cancel)
                {
                    // Answering Cancel in the prompt keeps the form open; OK lets it close.
                    e.Cancel = true;
                }
            }
            else
            {
                // A non-empty string means a validation message; the form stays open whichever
                // button of the error box is pressed.
                string sErr = RecuperarValoresDiagonal();
                var tit = (_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERROR1_INT], _Appli.GetLanguage()));

                if (!String.IsNullOrEmpty(sErr))
                {
                    MessageBox.Show(sErr, tit, MessageBoxButtons.OKCancel, MessageBoxIcon.Error);
                    e.Cancel = true;
                }
            }
        }
        #endregion

        #region Métodos privados

        private string RecuperarValoresDiagonal()
        {
            // A value of -1 means no message; otherwise it is used as a key into ValoresBase.
            int errores = -1;
            string sError = "";

            // Only the corner control is checked here; for either chamfer control errores stays
            // -1, an empty string comes back and closing proceeds.
            if (_CntrlDiagonal != null)
            {
                if (_CntrlDiagonal.DatosValidos(out errores))
                {
                    // The values go through the public properties, which write them back into the
                    // same corner control.
                    LI = _CntrlDiagonal.LI;
                    LD = _CntrlDiagonal.LD;
                    D = _CntrlDiagonal.D;
                    AG = _CntrlDiagonal.AG;
                }
            }

            // The message is looked up whenever errores is 0 or more, whatever DatosValidos
            // returned.
            if (errores >= 0)
            {
                sError = _Translations.RecuperaTexto(_Translations.ValoresBase[errores], _Appli.GetLanguage());
            }
            return sError;
        }

        private void CargarMedidasDiagonalDesdeDescripcion()
        {
            int li, ld, d;
            double ag;
            // Reads the four measures from the diagonal object's description; it must run after a
            // control exists, since the setters below ignore missing controls.
            CalculoEspecial.ObtenerMedidasDesdeDescripcionDiagonal(_Appli,_IdDiagonal, out li, out ld, out d, out ag,_Translations, false, "");
            LI = li;
            LD = ld;
            D = d;
            AG = ag;
        }

        private void bImprimir_Click(object sender, EventArgs e)
        {
            // A new PrintDocument with default settings prints one page on the default printer,
            // drawn by PrintImage.
            PrintDocument pd = new PrintDocument();
            pd.PrintPage += new PrintPageEventHandler(PrintImage);
            pd.Print();
        }

        private void PrintImage(object o, PrintPageEventArgs e)
        {
            // Prints the same picture that saving writes, including the reference strip, offset
            // 100 units from the page's top-left corner.
            Bitmap bmp = GenerateBitmap();
            Point loc = new Point(100, 100);
            e.Graphics.DrawImage(bmp, loc);
        }

        /// <summary>
        /// With showRef true the outer panel is captured, so the 22-pixel reference strip sits
        /// above the drawing (661 by 360 at the designer size); with false only the 661 by 338
        /// drawing panel is captured.
        /// </summary>
        private Bitmap GenerateBitmap(bool showRef = true)
        {
            Bitmap bmp = null;
            if (showRef)
            {
                Rectangle rect = new Rectangle(0, 0, pCargadorControlMedidas.Width, pCargadorControlMedidas.Height);
                bmp = new Bitmap(pCargadorControlMedidas.Width, pCargadorControlMedidas.Height);
                pCargadorControlMedidas.DrawToBitmap(bmp, new Rectangle(0, 0, pCargadorControlMedidas.Width, pCargadorControlMedidas.Height));
            }
            else
            {
                Rectangle rect = new Rectangle(0, 0, pCargadorControlMedidasImagen.Width, pCargadorControlMedidasImagen.Height);
                bmp = new Bitmap(pCargadorControlMedidasImagen.Width, pCargadorControlMedidasImagen.Height);
                pCargadorControlMedidasImagen.DrawToBitmap(bmp, new Rectangle(0, 0, pCargadorControlMedidasImagen.Width, pCargadorControlMedidasImagen.Height));
            }
            return bmp;
        }
        #endregion


        /// <summary>
        /// Draws the whole form into a bitmap the size of the form and prints it at the same offset
        /// as PrintImage.
        /// </summary>
        private void PrintWindowImage(object o, PrintPageEventArgs e)
        {
            //Take a screenshot of the window

            //Get the size of the workingarea of the desktop
            int iScreenTop = System.Windows.Forms.SystemInformation.WorkingArea.X;
            // The bounds passed to DrawToBitmap start at the working area's X and Y, so the form
            // is placed at that offset inside the bitmap.
            int iScreenLeft = System.Windows.Forms.SystemInformation.WorkingArea.Y;

            int width = this.Width;
            int height = this.Height;


            //Create a rectangle the size of your Form
            Rectangle bounds = new Rectangle(iScreenTop, iScreenLeft, width, height);

            //Create your Bitmap object, the same size as your Form
            Bitmap objBitmap = new Bitmap(width, height);

            //Draw the screenshot to your Bitmap object
            this.DrawToBitmap(objBitmap, bounds);

            Point loc = new Point(100, 100);
            e.Graphics.DrawImage(objBitmap, loc);
        }

        /// <summary>
        /// Opens the translator modally with the same call parameters as the link label's handler.
        /// </summary>
        private void lTraducir_Click(object sender, EventArgs e)
        {
            frmTranslator frm = new frmTranslator(_Appli, _CallParams);
            frm.ShowDialog();
        }

        private void lLinkTraducir_Click(object sender, EventArgs e)
        {
            // Wired to the link label's Click event in the designer; the window waits until the
            // translator closes.
            frmTranslator frm = new frmTranslator(_Appli, _CallParams);
            frm.ShowDialog();
        }

        #region Métodos privados
        private void CargarTraducciones()
        {
            // Creates the table when the form was built through the parameterless constructor,
            // which leaves it unset.
            if (_Translations == null)
            {
                _Translations = new Translations("ESP", null, Config.PathTranslation);
            }

            // Each text is looked up by its key in ValoresBase and translated into the
            // application's current language.
            Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_FRMMEDDIA_INT], _Appli.GetLanguage());
            lLinkTraducir.Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_LTRADUCIR_INT], _Appli.GetLanguage());
            lReferencia.Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_LREFERENCIA_INT], _Appli.GetLanguage());
            lTitulo.Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_LTITULO_DIAG_INT], _Appli.GetLanguage());
            tToolTipAyuda.SetToolTip(bGuardarCambios, _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_TTGUARDAR_INT], _Appli.GetLanguage()));
            tToolTipAyuda.SetToolTip(bSalir, _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_TTSALIR_INT], _Appli.GetLanguage()));
            tToolTipAyuda.SetToolTip(bImprimir, _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_TTIMPRIMIR_INT], _Appli.GetLanguage()));
        }

        private void CargarCombos()
        {
            // Tipo de casco
            cbTipoDeCasco.Items.Add(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.TC_CASCO_NORMAL_INT], _Appli.GetLanguage()));
            cbTipoDeCasco.Items.Add(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.TC_CASCO_RANGULAR_INT], _Appli.GetLanguage()));

            // Orientación 
            cbTipoDeCajeo.Items.Add((_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CHAFLAN_IZQUIERDO_INT], _Appli.GetLanguage())).Trim().CapitalizaPrimeraLetra());
            cbTipoDeCajeo.Items.Add((_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CHAFLAN_DERECHO_INT], _Appli.GetLanguage())).Trim().CapitalizaPrimeraLetra());
        }
        #endregion
    }
}
