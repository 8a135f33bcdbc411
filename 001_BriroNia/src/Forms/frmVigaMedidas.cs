/*
 * Lets the user pick a beam position (upper, central or lower), enter its cut measurements for a
 * piece in the scene, and save a picture of the measurement panel. The constructor finds the
 * parent object of the given beam and reads its depth, height and reference. Load fills the
 * position combo from the index stored on that parent, which builds the matching measurement
 * control, then loads into it the measurements CalculoEspecial returns for the beam and position.
 * DT, P and L forward to whichever control is live, and the close handler validates them when the
 * dialog ends with OK.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BriroNia.Classes;
using BriroNia.Utils;
using BriroNia.Forms.UserControls;
using QuaneRix.Utilities;

namespace BriroNia.Forms
{
    public partial class frmVigaMedidas : Form
    {
        /// <summary>
        /// Key under which the chosen position index is kept in the parent object's custom info, so
        /// the dialog reopens on the same position.
        /// </summary>
        private const string ESP_CURR_INFO_VIGA = "ESP_CURR_INFO_VIGA";

        private KD.SDK.Appli _Appli = null;
        private KD.SDK.Scene _Scene = null;
        /// <summary>
        /// Parent object of the beam: its depth, height and reference feed the controls and label,
        /// and it stores the position index.
        /// </summary>
        private int _IdObject = 0;
        /// <summary>
        /// The beam object passed in; its extra info, its measurements and the saved image file
        /// name all come from this id.
        /// </summary>
        private int _IdViga = 0;
        private string _AlturaMueble = null;
        private string _ProfundidadMueble = null;
        private string _Referencia = null;
        /// <summary>
        /// Defaults to -1 and is only handed on to the translator dialog.
        /// </summary>
        private int _CallParams = 0;
        private Translations _Translations = null;

        /// <summary>
        /// At most one of these three is non-null at a time, the one for the selected position;
        /// only CargaControlTipoDeCasco assigns them.
        /// </summary>
        private ucMedidasVigaCentral _CntrlVigaCentral = null;
        private ucMedidasVigaSuperior _CntrlVigaSuperior = null;
        private ucMedidasVigaInferior _CntrlVigaInferior = null;

        public bool TipoCasco { get; set; }
        public string TipoChaflan { get; set; }

        /// <summary>
        /// Position index kept as text on the parent object. The getter returns 0 when there is no
        /// application, the id is not positive, or the stored text does not parse, so a new object
        /// opens on the first position.
        /// </summary>
        public int CustInfoViga
        {
            get
            {
                int res = 0;
                if (_Appli != null && _IdObject > 0)
                {
                    int.TryParse( _Appli.Scene.ObjectGetCustomInfo(_IdObject, ESP_CURR_INFO_VIGA),out res);
                }
                return res;
            }
            set
            {
                if (_Appli != null && _IdObject > 0)
                {
                    _Appli.Scene.ObjectSetCustomInfo(_IdObject, value.ToString(), ESP_CURR_INFO_VIGA);
                }
            }
        }

            /// <summary>
            /// Each getter checks all three controls and the last non-null one wins; since only one
            /// is live, this reads the current control, or 0 when none is built. The setters write
            /// to every live control and do nothing before a position is chosen. P and L below work
            /// the same way.
            /// </summary>
            public int DT{
                get {
                    int dt=0;
                    if (_CntrlVigaSuperior != null) { dt=_CntrlVigaSuperior.DT; }
                    if (_CntrlVigaCentral != null) { dt=_CntrlVigaCentral.DT;  }
                    if (_CntrlVigaInferior != null) { dt=_CntrlVigaInferior.DT;  }

                    return dt;
                } 
                set {
                    if (_CntrlVigaSuperior != null) { _CntrlVigaSuperior.DT=value; }
                    if (_CntrlVigaCentral != null) { _CntrlVigaCentral.DT=value; }
                    if (_CntrlVigaInferior != null) { _CntrlVigaInferior.DT=value; }
                }
            }

            public int P
            {
                get
                {
                    int p = 0;
                    if (_CntrlVigaSuperior != null) { p = _CntrlVigaSuperior.P; }
                    if (_CntrlVigaCentral != null) { p = _CntrlVigaCentral.P; }
                    if (_CntrlVigaInferior != null) { p = _CntrlVigaInferior.P; }

                    return p;
                }
                set
                {
                    if (_CntrlVigaSuperior != null) { _CntrlVigaSuperior.P = value; }
                    if (_CntrlVigaCentral != null) { _CntrlVigaCentral.P = value; }
                    if (_CntrlVigaInferior != null) { _CntrlVigaInferior.P = value; }
                }
            }
            public int L
            {
                get
                {
                    int l = 0;
                    if (_CntrlVigaSuperior != null) { l = _CntrlVigaSuperior.L; }
                    if (_CntrlVigaCentral != null) { l = _CntrlVigaCentral.L; }
                    if (_CntrlVigaInferior != null) { l = _CntrlVigaInferior.L; }

                    return l;
                }
                set
                {
                    if (_CntrlVigaSuperior != null) { _CntrlVigaSuperior.L = value; }
                    if (_CntrlVigaCentral != null) { _CntrlVigaCentral.L = value; }
                    if (_CntrlVigaInferior != null) { _CntrlVigaInferior.L = value; }
                }
            }



            public frmVigaMedidas()
        {
            InitializeComponent();

            this.DialogResult = DialogResult.Cancel;
        }
        /// <summary>
        /// idCajeo is the beam itself; its parent is the piece whose sizes are passed to the
        /// measurement controls.
        /// </summary>
        public frmVigaMedidas(KD.SDK.Appli appli, int idCajeo, int callParams = -1)
        {
            InitializeComponent();

            _CallParams = callParams;

            _Appli = appli;
            _Scene = _Appli.Scene;
            _IdObject = _Scene.ObjectGetParentId(idCajeo);
            // A negative parent id falls back to the object active in the scene.
            if (_IdObject < 0) { _IdObject = _Scene.GetActiveObject(); }

            _ProfundidadMueble = _Scene.ObjectGetInfo(_IdObject, KD.SDK.SceneEnum.ObjectInfo.Depth);
            _AlturaMueble = _Scene.ObjectGetInfo(_IdObject, KD.SDK.SceneEnum.ObjectInfo.Height);
            _Referencia = _Scene.ObjectGetInfo(_IdObject, KD.SDK.SceneEnum.ObjectInfo.Reference);
            _IdViga = idCajeo;

            // Cancel is the default result, so a close that does not go through the save button
            // asks for confirmation in FormClosing.
            this.DialogResult = DialogResult.Cancel;

            _Translations = new Translations("ESP", null, Config.PathTranslation);
            // If this form's translation file is missing it is generated from the form before the
            // texts are translated.
            string file = Extensions.TraduceFile(_Appli, "");
            if (!File.Exists(file))
            {
                ExtensionsTraduce.GenerateFile(this, file);
            }            
            Extensions.TraduceGeneric(this, _Appli, "");
        }

        private void bSalir_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void frmVigaMedidas_Load(object sender, EventArgs e)
        {
            // Translation runs first because it replaces lReferencia's text with the translated
            // pattern, which must still hold {0} when it is formatted below.
            CargarTraducciones();
            // When the stored index is 0 to 2, setting SelectedIndex inside CargarCombos raises
            // SelectedIndexChanged, so the measurement control is already built once before the
            // explicit call below.
            CargarCombos();
            string traductor = lReferencia.Text;
            lReferencia.Text = String.Format(traductor, _Referencia);

            string vigaScript = "";
            vigaScript = _Scene.ObjectGetScript(_IdObject);
            string vigaSeleccionado = _Scene.ObjectGetInfo(_IdViga, KD.SDK.SceneEnum.ObjectInfo.SIObjExtra7);

            // The piece's script and the beam's SIObjExtra7 info are inspected to set the public
            // TipoCasco and TipoChaflan properties.
            bool tipoCasco = CapituloEspecial.DetectaTipoDeCascoRincon(vigaScript);
            string tipoChaflan = CapituloEspecial.DetectaTipoDeChaflan(vigaSeleccionado);
            this.TipoCasco = tipoCasco;
            this.TipoChaflan = tipoChaflan;
            if (tipoChaflan != "")
            {
                tipoChaflan = Extensions.CapitalizaPrimeraLetra(tipoChaflan.Trim());
            }

            CargaControlTipoDeCasco();
            CargarImagenes();
            // Runs last so the values from CalculoEspecial overwrite whatever the freshly built
            // control started with.
            CargarMedidasVigaDesdeDescripcion();

        }

        private void CargarImagenes()
        {
            // Only print.png is checked; OK.png, Close.png and logoin.ico are then loaded without
            // a check and must exist in the same folder, or FromFile and the Icon constructor
            // throw.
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
            // The three fields are reset here, so the getters read the control of the position
            // chosen.
            // The controls dropped here are disposed, and the images they loaded with them.
            foreach (Control anterior in pCargadorControlMedidasImagen.Controls.Cast<Control>().ToList())
                anterior.Dispose();
            pCargadorControlMedidasImagen.Controls.Clear();
            _CntrlVigaSuperior = null;
            _CntrlVigaCentral = null;
            _CntrlVigaInferior = null;

            // Index -1 (nothing selected) or any other value leaves the panel empty and all three
            // fields null.
            switch (cbPosicionViga.SelectedIndex)
            {
                case 0: //ucMedidasVigaSuperior
                    _CntrlVigaSuperior = new ucMedidasVigaSuperior(_ProfundidadMueble, _AlturaMueble, _Appli);
                    pCargadorControlMedidasImagen.Controls.Add(_CntrlVigaSuperior);
                    _CntrlVigaSuperior.Location = Extensions.CenterControlInPanel(pCargadorControlMedidasImagen, _CntrlVigaSuperior);                    
                    // By now the new control is the only non-null field, so P and L read its own
                    // starting values back into it; the upper and lower positions always get DT 0.
                    _CntrlVigaSuperior.EstablecerDimensiones(dt: 0, p: P, l: L);
                    break;
                case 1: //ucMedidasVigaCentral
                    _CntrlVigaCentral = new ucMedidasVigaCentral(_ProfundidadMueble, _AlturaMueble, _Appli);
                    pCargadorControlMedidasImagen.Controls.Add(_CntrlVigaCentral);
                    _CntrlVigaCentral.Location = Extensions.CenterControlInPanel(pCargadorControlMedidasImagen, _CntrlVigaCentral);                                        
                    _CntrlVigaCentral.EstablecerDimensiones(DT, P, L);                    
                    break;
                case 2: //ucMedidasVigaInferior
                    _CntrlVigaInferior = new ucMedidasVigaInferior(_ProfundidadMueble, _AlturaMueble, _Appli);
                    pCargadorControlMedidasImagen.Controls.Add(_CntrlVigaInferior);                    
                    _CntrlVigaInferior.Location = Extensions.CenterControlInPanel(pCargadorControlMedidasImagen, _CntrlVigaInferior);                    
                    _CntrlVigaInferior.EstablecerDimensiones(0, P, L);
                    break;
                default:
                    break;
            }
            // Each rebuild writes the index to the scene object, so changing the combo alters the
            // object even if the dialog is then cancelled.
            this.CustInfoViga = cbPosicionViga.SelectedIndex;
        }

        private void cbTipoDeCasco_SelectedIndexChanged(object sender, EventArgs e)
        {
            CargaControlTipoDeCasco();
        }

        private void bGuardarCambios_Click(object sender, EventArgs e)
        {
            // OK is set before Close so FormClosing validates the values instead of asking for
            // confirmation.
            this.DialogResult = DialogResult.OK;

            // The saved image includes the reference strip, since GenerateBitmap defaults to
            // showRef true.
            Bitmap _Imagen = GenerateBitmap();

            string ficheroImagen = Interface.ConstruyeNombreFichero(_Appli, _IdViga);

            try
            {
                _Imagen.Save(ficheroImagen);
            }
            catch (Exception ex)
            {
                string msjErrorGuardando = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERRORGUARDANDO_INT], _Appli.GetLanguage());
                string msjError2 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERROR2_INT], _Appli.GetLanguage());
                string msjPilaDeLlamadas = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_PILADELLAMADAS_INT], _Appli.GetLanguage());
                string msjAtencion = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ATENCION_INT], _Appli.GetLanguage());
                MessageBox.Show(msjErrorGuardando + ficheroImagen + Environment.NewLine + msjError2 + ex.Message + Environment.NewLine + msjPilaDeLlamadas + Environment.NewLine + ex.StackTrace, msjAtencion, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            // Close runs even when saving failed; validation in FormClosing can still keep the
            // form open.
            this.Close();
        }

        private void frmVigaMedidas_FormClosing(object sender, FormClosingEventArgs e)
        {
            // With Cancel the user is asked to confirm, and choosing Cancel in that box aborts the
            // close. With any other result the live control's values are checked, and a non-empty
            // warning is shown and keeps the form open.
            DialogResult dret = this.DialogResult;
            string msjAtencion = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ATENCION_INT], _Appli.GetLanguage());
            if (dret == System.Windows.Forms.DialogResult.Cancel)
            {

                if (MessageBox.Show(_Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_CERRARVENTANA_INT], _Appli.GetLanguage()), msjAtencion, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Cancel)
                {
                    e.Cancel = true;
                    return;
                }
            }
            else
            {
                string avisoError = this.RecuperarValoresViga();
                string err1 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERROR1_INT], _Appli.GetLanguage());
                if (!String.IsNullOrEmpty(avisoError))
                {
                    MessageBox.Show(avisoError, err1, MessageBoxButtons.OKCancel, MessageBoxIcon.Hand);
                    e.Cancel = true;
                }
            }

        }

        //OBTENER LOS VALORES TAL CUAL
        private string RecuperarValoresViga()
        {
            // Only the live control is consulted. When it reports valid data its DT, P and L are
            // written back through the form properties, which forward them to that same control.
            // The returned text is whatever DatosValidos put in aviso, whether the data was valid
            // or not, and is empty when no control is built.
            string aviso = "";
            string erroresMasAvisos = "";
            if (_CntrlVigaSuperior != null)
            {
                if (_CntrlVigaSuperior.DatosValidos(out aviso))
                {
                    this.DT = _CntrlVigaSuperior.DT;
                    this.P = _CntrlVigaSuperior.P;
                    this.L = _CntrlVigaSuperior.L;
                }
            }
            else if (_CntrlVigaCentral != null)
            {
                if (_CntrlVigaCentral.DatosValidos(out aviso))
                {
                    this.DT = _CntrlVigaCentral.DT;
                    this.P = _CntrlVigaCentral.P;
                    this.L = _CntrlVigaCentral.L;
                }
            }
            else if (_CntrlVigaInferior != null)
            {
                if (_CntrlVigaInferior.DatosValidos(out aviso))
                {
                    this.DT = _CntrlVigaInferior.DT;
                    this.P = _CntrlVigaInferior.P;
                    this.L = _CntrlVigaInferior.L;
                }
            }

            if (!String.IsNullOrEmpty(aviso))
            {
                erroresMasAvisos = aviso;
            }
                return erroresMasAvisos;
        }

        private void CargarMedidasVigaDesdeDescripcion()
        {
            int posSeleccionada = this.cbPosicionViga.SelectedIndex;
            int p;
            int l;
            int dt;
            // CalculoEspecial fills l, p and dt for the chosen position; DT is applied only for
            // the central position (index 1), matching CargaControlTipoDeCasco where the upper and
            // lower controls start with DT 0.
            CalculoEspecial.ObtenerMedidasDesdeDescripcionViga(_Appli, _IdViga, out l, out p, out dt,posSeleccionada);
            if (posSeleccionada == 1)
            {
                this.DT = dt;
            }
            this.P = p;
            this.L = l;

        }


        private void bImprimir_Click(object sender, EventArgs e)
        {
            // Prints a single page on the default printer, drawing the panel image at offset
            // 100,100.
            PrintDocument printDoc = new PrintDocument();
            printDoc.PrintPage += new PrintPageEventHandler(PrintImage);
            printDoc.Print();
        }

        private void PrintImage(object o, PrintPageEventArgs e)
        {
            Bitmap _Imagen = GenerateBitmap();

            Point p = new Point(100, 100);
            e.Graphics.DrawImage(_Imagen, p);
        }
        /// <summary>
        /// With showRef the whole measurement area is captured, reference strip included; otherwise
        /// only the image panel below it. At the designer sizes that is 661 by 360 pixels versus
        /// 661 by 338.
        /// </summary>
        private Bitmap GenerateBitmap(bool showRef = true)
        {
            Bitmap ret = null;
            if (showRef == true)
            {
                ret = new Bitmap(pCargadorControlMedidas.Width, pCargadorControlMedidas.Height);
                pCargadorControlMedidas.DrawToBitmap(ret, new Rectangle(0, 0, pCargadorControlMedidas.Width, pCargadorControlMedidas.Height));
            }
            else
            {
                ret = new Bitmap(pCargadorControlMedidasImagen.Width, pCargadorControlMedidasImagen.Height);
                pCargadorControlMedidasImagen.DrawToBitmap(ret, new Rectangle(0, 0, pCargadorControlMedidasImagen.Width, pCargadorControlMedidasImagen.Height));
            }
            return ret;

        }
        private void PrintWindowImage(object o, PrintPageEventArgs e)
        {
            int x = SystemInformation.WorkingArea.X;
            int y = SystemInformation.WorkingArea.Y;
            int width = this.Width;
            int height = this.Height;
            Rectangle bounds = new Rectangle(x, y, width, height);
            Bitmap _Imagen = new Bitmap(width, height);
            this.DrawToBitmap(_Imagen, bounds);

            Point p = new Point(100, 100);
            e.Graphics.DrawImage(_Imagen, p);
        }

        private void lTraducir_Click(object sender, EventArgs e)
        {
            frmTranslator frmT = new frmTranslator(_Appli, _CallParams);
            frmT.ShowDialog();
        }

        private void lLinkTraducir_Click(object sender, EventArgs e)
        {
            // Opens the translator modally with the call parameters received at construction.
            frmTranslator frmT = new frmTranslator(_Appli, _CallParams);
            frmT.ShowDialog();
        }

        private void CargarTraducciones()
        {
            // The table is created here only when no constructor built it, as with the
            // parameterless one; the designer texts are then replaced by translated ones.
            if (_Translations == null)
            {
                _Translations = new Translations("ESP", null, Config.PathTranslation);
            }
            this.Text = Plugin.Traduce.TraduceText("Viga");
            lLinkTraducir.Text = Plugin.Traduce.TraduceText("Traducir");
            lReferencia.Text = Plugin.Traduce.TraduceText("Referencia: {0}.");
            lTitulo.Text = Plugin.Traduce.TraduceText("Colocación de medidas de corte de viga");
            tToolTipAyuda.SetToolTip(bGuardarCambios, Plugin.Traduce.TraduceText("Guardar"));
            tToolTipAyuda.SetToolTip(bSalir, Plugin.Traduce.TraduceText("Salir"));
            tToolTipAyuda.SetToolTip(bImprimir, Plugin.Traduce.TraduceText("Imprimir"));
        }

        private void CargarCombos()
        {
            // Items must stay in the order 0 upper, 1 central, 2 lower, since
            // CargaControlTipoDeCasco and CargarMedidasVigaDesdeDescripcion switch on these
            // indices.
            cbPosicionViga.Items.Add(Plugin.Traduce.TraduceText("Superior"));
            cbPosicionViga.Items.Add(Plugin.Traduce.TraduceText("Central"));
            cbPosicionViga.Items.Add(Plugin.Traduce.TraduceText("Inferior"));
            // A stored index above 2 makes SelectedIndex throw ArgumentOutOfRangeException; -1 is
            // accepted and leaves nothing selected.
            cbPosicionViga.SelectedIndex = this.CustInfoViga;
        }

    }
}
