/*
 * A user control for entering a diagonal measurement over a background picture: two side lengths
 * (LI, LD), a diagonal (D) and a value AG that is derived from them or typed in directly. The
 * properties read and write the text boxes themselves, so the text boxes are the only store of
 * these values. Setting a side recomputes AG through MathHelper.CalcularAG. The Load handler
 * translates the width label, moves controls onto the picture, fills defaults and loads the image,
 * in that order. On leaving a box, AG is recomputed from the sides, or the sides are cleared when
 * AG itself was edited.
 */
using BriroNia.Classes;
using BriroNia.Utils;
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace BriroNia.Forms.UserControls
{
    public partial class ucMedidasDiagonal : UserControl
    {
        /// <summary>
        /// Width text as given to the constructor; it is shown, unparsed, through the width label's
        /// format template.
        /// </summary>
        private string _AnchoMueble;
        private int _AnchoMuebleInt;
        /// <summary>
        /// Format template with a {0} slot, taken once from the label so that a second
        /// CargarValores call does not format an already formatted text.
        /// </summary>
        private string _TextoAnchuraMueble;
        /// <summary>
        /// When set, CargarTraducciones replaces the label text with the version for this
        /// application's language.
        /// </summary>
        private KD.SDK.Appli _Appli;
        /// <summary>
        /// AG as it was when tbDiagAG gained focus; it is compared on Leave to tell whether the
        /// user changed AG.
        /// </summary>
        private double _AG_Current;

        /// <summary>
        /// Medida de la diagonal del lado izquierdo hasta la sima.
        /// </summary>
        public int LI
        {
            get
            {
                // TryParse leaves res at 0 for empty or non-numeric text, so "12a" reads as 0.
                int res;
                Int32.TryParse(tbDiagLI.Text, out res);
                return res;
            }
            set
            {
                tbDiagLI.Text = value.ToString();
                // AG is saved first so that a zero or negative result, while the other sides are
                // still unset, does not overwrite a positive AG already shown.
                double actualAG = AG;
                AG = MathHelper.CalcularAG(value, this.LD, this.D);
                if (AG <= 0 && actualAG > 0)
                {
                    AG = actualAG;
                }
            }
        }

        /// <summary>
        /// Medida de la diagonal del lado derecho hasta la sima.
        /// </summary>
        public int LD
        {
            get
            {
                int res;
                Int32.TryParse(tbDiagLD.Text, out res);
                return res;
            }
            set
            {
                tbDiagLD.Text = value.ToString();
                double actualAG = AG;
                AG = MathHelper.CalcularAG(this.LI, value, this.D);
                if (AG <= 0 && actualAG > 0)
                {
                    AG = actualAG;
                }
            }
        }

        /// <summary>
        /// Medida de la diagonal entre los dos puntos.
        /// </summary>
        public int D
        {
            get
            {
                int res;
                Int32.TryParse(tbDiagD.Text, out res);
                return res;
            }
            set
            {
                tbDiagD.Text = value.ToString();
                double actualAG = AG;
                AG = MathHelper.CalcularAG(this.LI, this.LD, value);
                if (AG <= 0 && actualAG > 0)
                {
                    AG = actualAG;
                }
            }
        }

        /// <summary>
        /// Medida del vertice de la diagonal.
        /// </summary>
        public double AG
        {
            get
            {
                double res;
                Double.TryParse(tbDiagAG.Text, out res);
                return res;
            }
            set
            {
                tbDiagAG.Text = value.ToString();
            }
        }

        /// <summary>
        /// Without a width, _AnchoMueble stays null, and String.Format shows the {0} slot as empty.
        /// </summary>
        public ucMedidasDiagonal()
        {
            InitializeComponent();
        }

        public ucMedidasDiagonal(string anchoMueble, KD.SDK.Appli appli = null)
        {
            InitializeComponent();

            _AnchoMueble = anchoMueble;
            // A non-numeric width leaves _AnchoMuebleInt at 0.
            Int32.TryParse(_AnchoMueble, out _AnchoMuebleInt);
            _Appli = appli;
        }

        private void ucMedidasDiagonal_Load(object sender, EventArgs e)
        {
            // Translation runs before CargarValores, so the template captured there is the
            // translated text.
            CargarTraducciones();
            AnidarComponentesEnPbImagen();
            CargarValores();
            CargarImagenes();
        }

        private void CargarValores()
        {
            tbDiagLI.Text = "0";
            tbDiagLD.Text = "0";
            tbDiagD.Text = "0";
            tbDiagAG.Text = "0";
            tbDiagLI.TextAlign = HorizontalAlignment.Right;
            tbDiagLD.TextAlign = HorizontalAlignment.Right;
            tbDiagD.TextAlign = HorizontalAlignment.Right;
            tbDiagAG.TextAlign = HorizontalAlignment.Right;

            if (String.IsNullOrEmpty(_TextoAnchuraMueble))
            {
                _TextoAnchuraMueble = lAnchuraMm.Text;
            }
            // If the translated text has no {0}, the width is simply not shown.
            lAnchuraMm.Text = String.Format(_TextoAnchuraMueble, _AnchoMueble);
        }

        /// <summary>
        /// Cargamos el fondo para mostrar en el control.
        /// </summary>
        private void CargarImagenes()
        {
            // If the file is missing, only the white picture box background shows.
            if (File.Exists(Config.PathImagesResources + "diagonal.png"))
            {
                pbImagen.Image = Image.FromFile(Config.PathImagesResources + "diagonal.png");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        private void AnidarComponentesEnPbImagen()
        {
            // The picture box fills the control from 0,0, so the moved controls keep their
            // on-screen positions; tbDiagAG stays a direct child of the control.
            lAnchuraMm.Parent = pbImagen;
            tbDiagD.Parent = pbImagen;
            tbDiagLD.Parent = pbImagen;
            tbDiagLI.Parent = pbImagen;
        }

        /// <summary>
        /// Realiza la validación de los datos para que tengan el formato correcto.
        /// </summary>
        /// <returns>TRUE si los datos son correctos, FALSE en caso contrario.</returns>
        public bool DatosValidos(out int msjError)
        {
            bool validos = false;

            // Either all three sides must be positive, or AG alone must be positive.
            validos = (this.LI > 0 && this.LD > 0 && this.D > 0) || this.AG > 0;

            // -1 means no error message.
            msjError = -1;
            if (!validos)
            {
                msjError = Constantes.MSJ_DATOSDIAGONAL_INT;
            }

            if(validos)
            { 
                // Example: LI=300, LD=400, D=500 gives 700>500 and 300<500, so it passes. With
                // LI=600, LI>=D selects the "too big" message, and a failing sum overrides it
                // because it is assigned later.
                if (this.LI > 0)
                {
                    validos = (this.LI + this.LD > this.D && this.LI < this.D);
                    if (this.LI >= this.D)
                    {
                        msjError = Constantes.MSJ_CALCULODIAGONAL_LILDBIG_INT;
                    }
                    if (this.LI + this.LD <= this.D)
                    {
                        msjError = Constantes.MSJ_CALCULODIAGONAL_INT;
                    }
                }
            
                // With AG>0, LI=300, LD=0 and D=500, the left check fails because 300+0 is not
                // greater than 500. When only AG is positive and all sides are 0, both checks are
                // skipped and the data stays valid.
                if (this.LD > 0)
                {
                    // When LD is positive, this check must also pass, after the left-side one.
                    validos &= (this.LI + this.LD > this.D && this.LD < this.D);
                    if (this.LD >= this.D)
                    {
                        msjError = Constantes.MSJ_CALCULODIAGONAL_LILDBIG_INT;
                    }
                    if (this.LI + this.LD <= this.D)
                    {
                        msjError = Constantes.MSJ_CALCULODIAGONAL_INT;
                    }
                }
            }
            
            return validos;
        }

        /// <summary>
        /// Permite el rellenar los datos del control.
        /// </summary>
        /// <param name="ri">Lado izquierdo.</param>
        /// <param name="rd">Lado derecho.</param>
        /// <param name="d">Diagonal.</param>
        public void EstablecerDimensiones(int ri, int rd, int d, double ag)
        {
            // Each side setter recomputes AG from partly set values. The passed ag then replaces
            // that result and only survives when some side is 0 or less.
            this.LI = ri;
            this.LD = rd;
            this.D = d;
            this.AG = ag;
            if (ri > 0 && rd > 0 && d > 0)
            {
                AG = MathHelper.CalcularAG(ri, rd, d);
            }
        }

        /// <summary>
        /// Evento que se lanza cuando cualquier control salda del foco.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tbMedidas_Leave(object sender, EventArgs e)
        {
            TextBox tb = (TextBox)sender;
            // Maps a box name to a label name, e.g. "tbDiagLI" to "lDiagLI". Find searches nested
            // children, so controls moved into pbImagen are found too.
            string controlLabel = tb.Name.Replace("tb", "l");
            Control[] oLabelArray = this.Controls.Find(controlLabel, true);
            Label oLabel = null;
            if (oLabelArray != null && oLabelArray.Count() > 0)
            {
                try
                {
                    // A control with that name that is not a Label leaves oLabel null.
                    oLabel = (Label)oLabelArray[0];
                }
                catch
                {
                    // Controlamos casos inesperados.
                }
            }

            switch (tb.Name)
            {
                case "tbDiagLI":
                case "tbDiagLD":
                case "tbDiagD":
                    // AG is recomputed only when all three sides are positive; otherwise it is
                    // kept.
                    if (this.LI > 0 && this.LD > 0 && this.D > 0)
                    {
                        AG = MathHelper.CalcularAG(this.LI, this.LD, this.D);
                    }
                    break;
                case "tbDiagAG":
                    if (_AG_Current != AG)
                    {
                        // Each side setter recomputes AG with zero sides, then restores the user's
                        // AG whenever that result is not positive.
                        this.LI = 0;
                        this.LD = 0;
                        this.D = 0;
                    }
                    break;
            }

            if (oLabel != null)
            {
                oLabel.Text = tb.Text;
            }
        }

        /// <summary>
        /// Carga las traducciones del componente.
        /// </summary>
        private void CargarTraducciones()
        {
            if (_Appli != null)
            {
                // The base texts come from the "ESP" list and are looked up in the application's
                // language.
                Translations translator = new Translations("ESP", null, Config.PathTranslation);
                lAnchuraMm.Text = translator.RecuperaTexto(translator.ValoresBase[Constantes.CTRL_LANCHURAMM_INT], _Appli.GetLanguage());
            }
        }

        private void tbDiagAG_Enter(object sender, EventArgs e)
        {
            _AG_Current = AG;
        }

    }
}
