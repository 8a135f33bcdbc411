/*
 * A dialog for entering encastre measures for one scene object. The constructor finds the object's
 * parent in the KD.SDK scene and reads its width and code. Load translates the labels and fills
 * the two combos, then presets them from the parent's script and the object's custom string. It
 * reads the starting measures from the object's description and builds the matching measurement
 * user control. Changing either combo rebuilds that control. Saving writes a bitmap of the panel
 * to a file and sets an OK result, and FormClosing then validates the control's values into LDER,
 * LENC, LIZQ and PENC; a Cancel close asks for confirmation instead.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using BriroNia.Classes;
using BriroNia.Utils;
using KD.SDK;

using BriroNia.Forms.UserControls;

namespace BriroNia.Forms
{
    public partial class frmEncastreMedidas : Form
    {
        /// <summary>
        /// Indexes into cbTipoDeCasco.Items; they hold only because CargarCombos adds the normal
        /// text first and the corner (rincón) text second.
        /// </summary>
        const int CASCO_NORMAL = 0;
        const int CASCO_RINCON = 1;

        /// <summary>
        /// Indexes into cbTipoDeCajeo.Items, matching the order CargarCombos adds the central, left
        /// and right texts.
        /// </summary>
        const int CAJEO_TIPO_CENTRAL = 0;
        const int CAJEO_TIPO_IZQUIERDO = 1;
        const int CAJEO_TIPO_DERECHO = 2;

        private KD.SDK.Appli _Appli;
        private KD.SDK.Scene _Scene;
        /// <summary>
        /// The parent of the cajeo object, or the scene's active object when the cajeo has no
        /// parent; its script decides the initial casco type.
        /// </summary>
        private int _IdObject;
        /// <summary>
        /// The object whose description gives the starting measures and whose id builds the saved
        /// image's file name.
        /// </summary>
        private int _IdCajeo;

        private string _AnchuraMueble; // para controlar que el LENC no pueda ser superior a este

        /// <summary>
        /// The parent's OI_CODE, inserted into the reference label on Load.
        /// </summary>
        private string _Referencia;

        /// <summary>
        /// Read by the caller after the dialog closes. They are first filled from the object's
        /// description, then overwritten from the visible control on an accepted close; a side the
        /// chosen layout lacks is stored as -1.
        /// </summary>
        public int LDER { get; set; }
        public int LENC { get; set; }
        public int LIZQ { get; set; }
        public int PENC { get; set; }
        /// <summary>
        /// Set only in Load from the script detection, so it keeps that value even if the user
        /// changes cbTipoDeCasco later.
        /// </summary>
        public bool TipoCasco { get; set; }
        /// <summary>
        /// Holds the detected text after Load, then the lower-cased text of the selected cajeo item
        /// after every control rebuild.
        /// </summary>
        public string TipoCajeo { get; set; }

        /// <summary>
        /// Used only to pass on to frmTranslator.
        /// </summary>
        private int _CallParams;

        private Translations _Translations;

        /// <summary>
        /// Six fields for the six layouts; CargaControlTipoDeCasco nulls all of them before
        /// creating one, so at most one is non-null, and RecuperarValoresMedidasEncastre relies on
        /// that.
        /// </summary>
        private UserControls.ucMedidasEncastreCentral _CntrlEncastreCentral;
        private UserControls.ucMedidasEncastreIzquierdo _CntrlEncastreIzquierdo;
        private UserControls.ucMedidasEncastreDerecho _CntrlEncastreDerecho;
        private UserControls.ucMedidasEncastreCentralRincon _CntrlEncastreCentralRincon;
        private UserControls.ucMedidasEncastreIzquierdoRincon _CntrlEncastreIzquierdoRincon;
        private UserControls.ucMedidasEncastreDerechoRincon _CntrlEncastreDerechoRincon;

        /// <summary>
        /// Sets up only the designer controls and a Cancel result; the scene, translation and id
        /// fields that Load and closing read stay unset.
        /// </summary>
        public frmEncastreMedidas()
        {
            InitializeComponent();
            // Cancel is the default, so closing with the window button or bSalir takes the
            // confirmation branch in FormClosing.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        public frmEncastreMedidas(Appli appli, int idCajeo, int callParams = -1)
        {
            InitializeComponent();
            _CallParams = callParams;
            _Appli = appli;
            _Scene = _Appli.Scene;
            // A negative parent id means the cajeo has no parent, so the active object is used for
            // width, code and script.
            _IdObject = _Scene.ObjectGetParentId(idCajeo);
            if (_IdObject < 0)
            {
                _IdObject = _Scene.GetActiveObject();
            }
            _AnchuraMueble = _Scene.ObjectGetInfo(_IdObject, SceneEnum.ObjectInfo.OI_DIMWIDTH_U);
            _Referencia = _Scene.ObjectGetInfo(_IdObject, SceneEnum.ObjectInfo.OI_CODE);
            _IdCajeo = idCajeo;
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            // Text lookups start from the "ESP" base values and are resolved later per call with
            // _Appli.GetLanguage().
            _Translations = new Translations("ESP", null, BriroNia.Utils.Config.PathTranslation);
        }

        #region Controles de eventos
        private void bSalir_Click(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }
        /// <summary>
        /// The order matters: combos must be filled before any SelectedIndex is set, and the label
        /// must be translated before it is formatted.
        /// </summary>
        private void frmEncastreMedidas_Load(object sender, EventArgs e)
        {
            // OPTIMIZACIÓN. CARGAMOS TODAS LAS TRADUCOCIONES EN UN DICCIONARIO DE TRADUCCIONES
            CargarTraducciones();
            CargarCombos();

            // CargarTraducciones has already replaced the designer text, so the translated
            // reference text must contain its own {0} placeholder for the code to appear.
            string t = lReferencia.Text;
            lReferencia.Text = String.Format(t, _Referencia);

            string nombreScript = "";
            // Each SelectedIndex assignment raises SelectedIndexChanged and rebuilds the control.
            // The first one runs while cbTipoDeCasco is still -1, hits the default branch and adds
            // nothing. The second one builds a central normal control, but PENC is still 0, so no
            // dimensions are pushed.
            this.cbTipoDeCajeo.SelectedIndex = CAJEO_TIPO_CENTRAL;
            this.cbTipoDeCasco.SelectedIndex = CASCO_NORMAL;
            nombreScript = _Scene.ObjectGetScript(_IdObject);
            string codigoObjetoArmario = _Scene.ObjectGetInfo(_IdCajeo, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);

            // A corner (rincón) casco is detected from the parent's script name, and the cajeo
            // side from the cajeo's OI_CUSTOM_STRING10.
            bool esRincon = CapituloEspecial.DetectaTipoDeCascoRincon(nombreScript);
            string tipoCajeo = CapituloEspecial.DetectaTipoDeCajeo(codigoObjetoArmario);
            TipoCasco = esRincon;
            TipoCajeo = tipoCajeo;
            if (esRincon == true)
                cbTipoDeCasco.SelectedIndex = CASCO_RINCON;

            // An empty result keeps the central default. Otherwise the first letter is capitalized
            // so it can equal an item text, because CargarCombos capitalizes items the same way.
            if (tipoCajeo != "")
            {
                tipoCajeo = Extensions.CapitalizaPrimeraLetra(tipoCajeo);
                cbTipoDeCajeo.SelectedIndex = cbTipoDeCajeo.Items.IndexOf(tipoCajeo);
            }

            // Measures are loaded after the combos are set, so the explicit rebuild on the next
            // line is the one that fills the control with them.
            CargarMedidasEncastreDesdeDescripcion();
            CargaControlTipoDeCasco(); // desde index changed de los combos
            this.CargarImagenes();
        }
        /// <summary>
        /// Only print.png is checked; the other images and the icon are loaded on the assumption
        /// that they sit in the same folder.
        /// </summary>
        private void CargarImagenes()
        {
            if (System.IO.File.Exists(Config.PathImagesResources + "print.png"))
            {
                this.bImprimir.Image = Image.FromFile(Config.PathImagesResources + "print.png");
                this.bGuardarCambios.Image = Image.FromFile(Config.PathImagesResources + "OK.png");
                this.bSalir.Image = Image.FromFile(Config.PathImagesResources + "Close.png");
                this.Icon = new Icon((Config.PathImagesResources + "logoin.ico").ToString());
            }
        }
        /// <summary>
        /// Replaces the measurement control with the one for the current casco/cajeo pair. The six
        /// fields are nulled so a disposed control is never read back on closing.
        /// </summary>
        private void CargaControlTipoDeCasco()
        {
            // utilizo sólo un control para mostrar la imagen
            // The controls dropped here are disposed, and the images they loaded with them.
            foreach (Control anterior in this.pCargadorControlMedidasImagen.Controls.Cast<Control>().ToList())
                anterior.Dispose();
            this.pCargadorControlMedidasImagen.Controls.Clear();
            _CntrlEncastreCentral = null;
            _CntrlEncastreIzquierdo = null;
            _CntrlEncastreDerecho = null;
            _CntrlEncastreCentralRincon = null;
            _CntrlEncastreIzquierdoRincon = null;
            _CntrlEncastreDerechoRincon = null;

            // Example: casco index 1 with cajeo index 2 builds ucMedidasEncastreDerechoRincon. Any
            // index outside 0..1 for casco or 0..2 for cajeo leaves the panel empty.
            switch (cbTipoDeCasco.SelectedIndex)
            {
                case CASCO_NORMAL:
                    switch (cbTipoDeCajeo.SelectedIndex)
                    {
                        case CAJEO_TIPO_CENTRAL:
                            _CntrlEncastreCentral = new ucMedidasEncastreCentral(_AnchuraMueble, _Appli);
                            this.pCargadorControlMedidasImagen.Controls.Add(_CntrlEncastreCentral);
                            // Centering is done after Add, once the control belongs to the panel.
                            _CntrlEncastreCentral.Location = this.pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlEncastreCentral);

                            // Establecemos el texto correspondiente para los tuxtboxes que sólo sean numéricos y positivos
                            if (PENC > 0)
                                _CntrlEncastreCentral.EstablecerDimensiones(LENC.ToString(), LIZQ.ToString(), LDER.ToString(), PENC.ToString());
                            break;

                        // The left layout takes no LIZQ, and on closing LIZQ is stored as -1.
                        case CAJEO_TIPO_IZQUIERDO:
                            _CntrlEncastreIzquierdo = new ucMedidasEncastreIzquierdo(_AnchuraMueble, _Appli);
                            this.pCargadorControlMedidasImagen.Controls.Add(_CntrlEncastreIzquierdo);
                            _CntrlEncastreIzquierdo.Location = this.pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlEncastreIzquierdo);

                            // Establecemos el texto correspondiente para los tuxtboxes que sólo sean numéricos y positivos
                            if (PENC > 0)
                                _CntrlEncastreIzquierdo.EstablecerDimensiones(LENC.ToString(), LDER.ToString(), PENC.ToString());
                            break;

                        // The right layout takes no LDER, and on closing LDER is stored as -1.
                        case CAJEO_TIPO_DERECHO:
                            _CntrlEncastreDerecho = new ucMedidasEncastreDerecho(_AnchuraMueble, _Appli);
                            this.pCargadorControlMedidasImagen.Controls.Add(_CntrlEncastreDerecho);
                            _CntrlEncastreDerecho.Location = this.pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlEncastreDerecho);

                            // Establecemos el texto correspondiente para los tuxtboxes que sólo sean numéricos y positivos
                            if (PENC > 0)
                                _CntrlEncastreDerecho.EstablecerDimensiones(LENC.ToString(), LIZQ.ToString(), PENC.ToString());
                            break;
                    }
                    break;
                case CASCO_RINCON:
                    switch (cbTipoDeCajeo.SelectedIndex)
                    {
                        // The central corner layout takes no LIZQ, matching the -1 stored for it
                        // on closing.
                        case CAJEO_TIPO_CENTRAL:
                            _CntrlEncastreCentralRincon = new ucMedidasEncastreCentralRincon(_AnchuraMueble, _Appli);
                            this.pCargadorControlMedidasImagen.Controls.Add(_CntrlEncastreCentralRincon);
                            _CntrlEncastreCentralRincon.Location = this.pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlEncastreCentralRincon);

                            // Establecemos el texto correspondiente para los tuxtboxes que sólo sean numéricos y positivos
                            if (PENC > 0)
                                _CntrlEncastreCentralRincon.EstablecerDimensiones(LENC.ToString(), LDER.ToString(), PENC.ToString());

                            break;
                        case CAJEO_TIPO_IZQUIERDO:
                            _CntrlEncastreIzquierdoRincon = new ucMedidasEncastreIzquierdoRincon(_AnchuraMueble, _Appli);
                            this.pCargadorControlMedidasImagen.Controls.Add(_CntrlEncastreIzquierdoRincon);
                            _CntrlEncastreIzquierdoRincon.Location = this.pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlEncastreIzquierdoRincon);

                            // Establecemos el texto correspondiente para los tuxtboxes que sólo sean numéricos y positivos
                            if (PENC > 0)
                                _CntrlEncastreIzquierdoRincon.EstablecerDimensiones(LENC.ToString(), LIZQ.ToString(), LDER.ToString(), PENC.ToString());
                            break;
                        case CAJEO_TIPO_DERECHO:
                            _CntrlEncastreDerechoRincon = new ucMedidasEncastreDerechoRincon(_AnchuraMueble, _Appli);
                            this.pCargadorControlMedidasImagen.Controls.Add(_CntrlEncastreDerechoRincon);
                            _CntrlEncastreDerechoRincon.Location = this.pCargadorControlMedidasImagen.CenterControlInPanel(_CntrlEncastreDerechoRincon);

                            // Establecemos el texto correspondiente para los tuxtboxes que sólo sean numéricos y positivos
                            if (PENC > 0)
                                _CntrlEncastreDerechoRincon.EstablecerDimensiones(LENC.ToString(), LIZQ.ToString(), LDER.ToString(), PENC.ToString());
                            break;
                    }
                    break;
                default:
                    break;
            }
            // Stores the visible item text in lower case, for example "Izquierdo" becomes
            // "izquierdo"; it depends on a cajeo item being selected.
            TipoCajeo = cbTipoDeCajeo.Items[cbTipoDeCajeo.SelectedIndex].ToString().ToLower();
        }
        private void cbTipoDeCasco_SelectedIndexChanged(object sender, EventArgs e)
        {
            CargaControlTipoDeCasco();
        }
        private void cbTipoDeCajeo_SelectedIndexChanged(object sender, EventArgs e)
        {
            CargaControlTipoDeCasco();
        }
        /// <summary>
        /// OK is set before Close so that FormClosing validates the values instead of asking to
        /// confirm a cancel. The image is saved here, ahead of that validation.
        /// </summary>
        private void bGuardarCambios_Click(object sender, EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.OK;

            // Uses the default showRef, so the capture includes the reference strip above the
            // drawing.
            Bitmap b = GenerateBitmap();
            string fichero = Interface.ConstruyeNombreFichero(_Appli, _IdCajeo);
            try
            {
                b.Save(fichero);
            }
            catch (Exception ex)
            {
                string msjErrorGuardando = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERRORGUARDANDO_INT], _Appli.GetLanguage());
                string msjError2 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERROR2_INT], _Appli.GetLanguage());
                string msjPilaDeLlamadas = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_PILADELLAMADAS_INT], _Appli.GetLanguage());
                string msjAtención = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ATENCION_INT], _Appli.GetLanguage());
                MessageBox.Show(msjErrorGuardando + fichero + Environment.NewLine +
                                msjError2 + ex.Message + Environment.NewLine + msjPilaDeLlamadas + Environment.NewLine + ex.StackTrace,
                                msjAtención, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                Close();
            }
        }
        /// <summary>
        /// With Cancel, the form stays open only if the user answers Cancel to the confirmation
        /// box. With any other result, a non-empty validation message keeps the form open and
        /// leaves the values as they were.
        /// </summary>
        private void frmEncastreMedidas_FormClosing(object sender, FormClosingEventArgs e)
        {
            DialogResult result = this.DialogResult;
            string msjAtención = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ATENCION_INT], _Appli.GetLanguage());
            if (result == System.Windows.Forms.DialogResult.Cancel)
            {
                string msjCerrarVentana = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_CERRARVENTANA_INT], _Appli.GetLanguage());
                if (MessageBox.Show(msjCerrarVentana, msjAtención, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.Cancel)
                    e.Cancel = true;
            }
            else
            {
                string msj = RecuperarValoresMedidasEncastre();
                string msjError1 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERROR1_INT], _Appli.GetLanguage());

                if (!String.IsNullOrEmpty(msj))
                {
                    MessageBox.Show(msj, msjError1, MessageBoxButtons.OKCancel, MessageBoxIcon.Error);
                    e.Cancel = true;
                }
            }
        }
        /// <summary>
        /// Reads the four measures from whichever control exists; the else-if order only picks the
        /// first non-null field, and at most one is set. If validation fails, the properties are
        /// left untouched. If no control exists, an empty string comes back and the description
        /// values stand.
        /// </summary>
        private string RecuperarValoresMedidasEncastre()
        {
            string errorValidandoDatos = "";
            if (_CntrlEncastreCentral != null)
            {
                if (_CntrlEncastreCentral.DatosValidos(out errorValidandoDatos))
                {
                    LDER = _CntrlEncastreCentral.LDERInt;
                    LIZQ = _CntrlEncastreCentral.LIZQInt;
                    LENC = _CntrlEncastreCentral.LENCInt;
                    PENC = _CntrlEncastreCentral.PENCInt;
                }
            }
            else if (_CntrlEncastreDerecho != null)
            {
                if (_CntrlEncastreDerecho.DatosValidos(out errorValidandoDatos))
                {
                    LDER = -1;
                    LIZQ = _CntrlEncastreDerecho.LIZQInt;
                    LENC = _CntrlEncastreDerecho.LENCInt;
                    PENC = _CntrlEncastreDerecho.PENCInt;
                }
            }
            else if (_CntrlEncastreIzquierdo != null)
            {
                if (_CntrlEncastreIzquierdo.DatosValidos(out errorValidandoDatos))
                {
                    LDER = _CntrlEncastreIzquierdo.LDERInt;
                    LIZQ = -1;
                    LENC = _CntrlEncastreIzquierdo.LENCInt;
                    PENC = _CntrlEncastreIzquierdo.PENCInt;
                }
            }
            else if (_CntrlEncastreCentralRincon != null)
            {
                if (_CntrlEncastreCentralRincon.DatosValidos(out errorValidandoDatos))
                {
                    LDER = _CntrlEncastreCentralRincon.LDERInt;
                    LIZQ = -1;
                    LENC = _CntrlEncastreCentralRincon.LENCInt;
                    PENC = _CntrlEncastreCentralRincon.PENCInt;
                }
            }
            else if (_CntrlEncastreDerechoRincon != null)
            {
                if (_CntrlEncastreDerechoRincon.DatosValidos(out errorValidandoDatos))
                {
                    LDER = _CntrlEncastreDerechoRincon.LDERInt;
                    LIZQ = _CntrlEncastreDerechoRincon.LIZQInt;
                    LENC = _CntrlEncastreDerechoRincon.LENCInt;
                    PENC = _CntrlEncastreDerechoRincon.PENCInt;
                }
            }
            else if (_CntrlEncastreIzquierdoRincon != null)
            {
                if (_CntrlEncastreIzquierdoRincon.DatosValidos(out errorValidandoDatos))
                {
                    LDER = _CntrlEncastreIzquierdoRincon.LDERInt;
                    LIZQ = _CntrlEncastreIzquierdoRincon.LIZQInt;
                    LENC = _CntrlEncastreIzquierdoRincon.LENCInt;
                    PENC = _CntrlEncastreIzquierdoRincon.PENCInt;
                }
            }
            // The control's own message is discarded and replaced by one translated generic
            // message.
            if (!String.IsNullOrEmpty(errorValidandoDatos))
            {
                errorValidandoDatos = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_DATOSENCASTRE_INT], _Appli.GetLanguage());
            }
            return errorValidandoDatos;
        }
        /// <summary>
        /// Fills the four properties from the cajeo's description through CalculoEspecial. A PENC
        /// of 0 or less later stops CargaControlTipoDeCasco from pushing these values into the
        /// control.
        /// </summary>
        private void CargarMedidasEncastreDesdeDescripcion()
        {
            int ldc, lec, lic, pec;
            CalculoEspecial.ObtenerMedidasDesdeDescripcionCajeo(_Appli, _IdCajeo, out ldc, out lec, out lic, out pec, _Translations);
            LDER = ldc;
            LENC = lec;
            LIZQ = lic;
            PENC = pec;
        }
        /// <summary>
        /// No estamos cerrando el formulario
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void bImprimir_Click(object sender, EventArgs e)
        {
            // PrintDocument with default settings prints straight to the default printer, with no
            // dialog. PrintPage is raised once because HasMorePages is never set.
            System.Drawing.Printing.PrintDocument pDoc = new System.Drawing.Printing.PrintDocument();
            pDoc.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(PrintImage);
            pDoc.Print();
        }
        /// <summary>
        /// Dibuja la imagen en la página para imprimir
        /// </summary>
        /// <param name="o"></param>
        /// <param name="e"></param>
        private void PrintImage(object o, System.Drawing.Printing.PrintPageEventArgs e)
        {
            // Each printed page captures the panel afresh, so it shows the control's current
            // values, offset 100 units from the page's top-left corner.
            Bitmap bmp = GenerateBitmap();
            Point lpoint = new Point(100, 100);
            e.Graphics.DrawImage(bmp, lpoint);
        }
        /// <summary>
        /// Genera una imagen del formulario. 
        /// </summary>
        /// <returns></returns>
        private Bitmap GenerateBitmap(bool showRef = true)
        {
            Bitmap bmp = null;
            if (showRef)
            {
                Rectangle rect = new Rectangle(0, 0, pCargadorControlMedidas.Width, pCargadorControlMedidas.Height);
                bmp = new Bitmap(pCargadorControlMedidas.Width, pCargadorControlMedidas.Height);
                this.pCargadorControlMedidas.DrawToBitmap(bmp, new Rectangle(0, 0, pCargadorControlMedidas.Width, pCargadorControlMedidas.Height));

            }
            else
            {
                Rectangle rect = new Rectangle(0, 0, pCargadorControlMedidasImagen.Width, pCargadorControlMedidasImagen.Height);
                bmp = new Bitmap(pCargadorControlMedidasImagen.Width, pCargadorControlMedidasImagen.Height);
                this.pCargadorControlMedidasImagen.DrawToBitmap(bmp, new Rectangle(0, 0, pCargadorControlMedidasImagen.Width, pCargadorControlMedidasImagen.Height));
            }
            return bmp;
        }
        /// <summary>
        /// /// Dibuja la imagen en la página para imprimir. OBSOLETO
        /// </summary>
        /// <param name="o"></param>
        /// <param name="e"></param>
        private void PrintWindowImage(object o, System.Drawing.Printing.PrintPageEventArgs e)
        {
            // The capture rectangle takes its origin from the screen's working area and its size
            // from the form's outer Width and Height.
            int x = System.Windows.Forms.SystemInformation.WorkingArea.X;
            int y = System.Windows.Forms.SystemInformation.WorkingArea.Y;
            int width = this.Width;             // Tamaño horizontal del formulario
            int height = this.Height;             // Tamaño vertical del formulario
            Rectangle bounds = new Rectangle(x, y, width, height);

            Bitmap bmp = new Bitmap(width, height);
            this.DrawToBitmap(bmp, bounds);
            Point lpoint = new Point(100, 100);
            e.Graphics.DrawImage(bmp, lpoint);
        }
        #endregion
        #region Traducciones
        /// <summary>
        /// Both handlers open the translator modally. Label texts are not refreshed afterwards,
        /// because CargarTraducciones runs only on Load.
        /// </summary>
        private void lTraducir_Click(object sender, EventArgs e)
        {
            frmTranslator form = new frmTranslator(_Appli, _CallParams);
            form.ShowDialog();
        }
        private void lLinkTraducir_Click(object sender, EventArgs e)
        {
            frmTranslator form = new frmTranslator(_Appli, _CallParams);
            form.ShowDialog();
        }
        /// <summary>
        /// Carga los combos con las traducciones efectuadas
        /// </summary>
        private void CargarCombos()
        {
            // Item order must stay aligned with the CASCO_ constants, because
            // CargaControlTipoDeCasco switches on the selected index.
            cbTipoDeCasco.Items.Add(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.TC_CASCO_NORMAL_INT], _Appli.GetLanguage()));
            cbTipoDeCasco.Items.Add(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.TC_CASCO_RANGULAR_INT], _Appli.GetLanguage()));
            // Cajeo items are capitalized so that Load can find the detected type with
            // Items.IndexOf after capitalizing it the same way.
            cbTipoDeCajeo.Items.Add(Extensions.CapitalizaPrimeraLetra(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CAJEO_CENTRAL_INT], _Appli.GetLanguage())));
            cbTipoDeCajeo.Items.Add(Extensions.CapitalizaPrimeraLetra(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CAJEO_IZQUIERDO_INT], _Appli.GetLanguage())));
            cbTipoDeCajeo.Items.Add(Extensions.CapitalizaPrimeraLetra(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CAJEO_DERECHO_INT], _Appli.GetLanguage())));
        }
        /// <summary>
        /// Sustituyo las etiquetas por sus valores traducidos
        /// </summary>
        private void CargarTraducciones()
        {
            // This only builds the dictionary when the constructor has not already done so.
            if (_Translations == null)
                //CARGA DICCIONARIO CON TODOS LOS TEXTOS TRADUCIDOS
                _Translations = new Translations("ESP", null, BriroNia.Utils.Config.PathTranslation);

            Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_FRMMEDENC_INT], _Appli.GetLanguage());
            lLinkTraducir.Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_LTRADUCIR_INT], _Appli.GetLanguage());
            // This overwrites the designer text "Referencia: {0}." before Load formats it with the
            // object's code.
            lReferencia.Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_LREFERENCIA_INT], _Appli.GetLanguage());
            lTipoDeCajeo.Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_LTIPOCAJEO_INT], _Appli.GetLanguage());
            lTipoDeCasco.Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_LTIPOCASCO_INT], _Appli.GetLanguage());
            lTitulo.Text = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_LTITULO_INT], _Appli.GetLanguage());
            tToolTipAyuda.SetToolTip(this.bGuardarCambios, _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_TTGUARDAR_INT], _Appli.GetLanguage()));
            tToolTipAyuda.SetToolTip(this.bSalir, _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_TTSALIR_INT], _Appli.GetLanguage()));
            tToolTipAyuda.SetToolTip(this.bImprimir, _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CTRL_TTIMPRIMIR_INT], _Appli.GetLanguage()));

        }
        #endregion

    }
}
