/*
 * Takes two side lengths of a diagonal piece, shows the furniture width as the third side and
 * derives an angle from them. The CI, CD and AG properties read their text boxes on every access
 * instead of caching numbers. Setting CI or CD recomputes AG through MathHelper.CalcularAGChaflan,
 * using the parsed width. On Load, translation runs before the defaults, so the width label's
 * template is translated before it is formatted, and the inputs are then laid over the image.
 * CargarValores resets every box to "0", so values written to the boxes before Load do not survive
 * it. DatosValidos checks CI, CD and D as the three sides of a triangle.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using KD.SDK;
using BriroNia.Utils;
using BriroNia.Classes;

namespace BriroNia.Forms.UserControls
{
    public partial class ucMedidasDiagonalCD : UserControl
    {
        #region <Variables privadas>

        /// <summary>
        /// Width string exactly as passed to the constructor; it fills the label placeholder and is
        /// copied into tbDiagD on load.
        /// </summary>
        private string _AnchoMueble;
        /// <summary>
        /// Parsed width, left at 0 when the string is not an integer; this is the value the AG
        /// recalculations receive.
        /// </summary>
        private int _AnchoMuebleInt;
        /// <summary>
        /// Holds the label's unformatted template, taken on the first CargarValores, so a later
        /// call formats the template and not text that already has the width in it.
        /// </summary>
        private string _TextoAnchuraMueble;
        private Appli _Appli;
        /// <summary>
        /// AG as it stood when tbDiagAG got focus; on Leave it is compared with the current value
        /// to detect a change.
        /// </summary>
        private double _AG_Current;

        #endregion

        #region <Propiedades>

        public int CI
        {
            get
            {
                // Empty or non-integer text makes TryParse leave 0 here, so CI reads 0.
                int ri;
                Int32.TryParse(this.tbDiagLI.Text, out ri);
                return ri;
            }
            set
            {
                this.tbDiagLI.Text = value.ToString();
                // If the new angle comes out at zero or less while a positive angle was shown, the
                // earlier angle is restored, so a half-entered pair does not wipe a valid angle.
                double agCurrent = this.AG;
                this.AG = MathHelper.CalcularAGChaflan(value, this.CD, this._AnchoMuebleInt);
                if (this.AG <= 0 && agCurrent > 0)
                    this.AG = agCurrent;
            }
        }

        public int CD
        {
            get
            {
                int rd;
                Int32.TryParse(this.tbDiagLD.Text, out rd);
                return rd;
            }
            set
            {
                this.tbDiagLD.Text = value.ToString();
                double agCurrent = this.AG;
                this.AG = MathHelper.CalcularAGChaflan(this.CI, value, this._AnchoMuebleInt);
                if (this.AG <= 0 && agCurrent > 0)
                    this.AG = agCurrent;
            }
        }

        /// <summary>
        /// D lives only in this property; text typed into tbDiagD is never read back into it.
        /// </summary>
        public int D
        {
            get;
            set;
        }

        public double AG
        {
            get
            {
                double ag;
                // Setter and getter both use the current culture, so a value written here reads
                // back the same; unparsable text reads as 0.
                double.TryParse(this.tbDiagAG.Text, out ag);
                return ag;
            }
            set
            {
                this.tbDiagAG.Text = value.ToString();
            }
        }

        #endregion

        #region <Constructores>

        public ucMedidasDiagonalCD()
        {
            InitializeComponent();
        }

        public ucMedidasDiagonalCD(string anchoMueble, Appli appli = null)
        {
            InitializeComponent();
            this._AnchoMueble = anchoMueble;
            // A width that is not an integer leaves _AnchoMuebleInt at 0.
            Int32.TryParse(_AnchoMueble, out _AnchoMuebleInt);
            this._Appli = appli;
        }

        #endregion

        private void ucMedidasDiagonalCD_Load(object sender, EventArgs e)
        {
            // Translation must come before CargarValores, because that method captures the label
            // text as its format template.
            CargarTraducciones();
            AnidarComponentesEnPbImagen();
            CargarValores();
            CargarImagenes();
        }

        /// <summary>
        /// Carga los valores por defecto de los textbox, desactiva los tb que no se van a usar y carga los labels desde el tb correspondiente
        /// </summary>
        private void CargarValores()
        {
            this.tbDiagLI.Text = "0";
            this.tbDiagLD.Text = "0";
            this.tbDiagD.Text = "0";
            this.tbDiagAG.Text = "0";
            this.tbDiagLI.TextAlign = HorizontalAlignment.Right;
            this.tbDiagLD.TextAlign = HorizontalAlignment.Right;
            this.tbDiagD.TextAlign = HorizontalAlignment.Right;
            this.tbDiagAG.TextAlign = HorizontalAlignment.Right;
            if (string.IsNullOrEmpty(this._TextoAnchuraMueble))
                this._TextoAnchuraMueble = this.lAnchuraMm.Text;
            // For example, "Anchura: {0} mm." with a width of "600" gives "Anchura: 600 mm.".
            this.lAnchuraMm.Text = string.Format(this._TextoAnchuraMueble, this._AnchoMueble);
            this.tbDiagD.Text = this._AnchoMueble;
        }

        /// <summary>
        /// Descarga y coloca las imagenes en los pb correspondientes
        /// </summary>
        private void CargarImagenes()
        {
            // If the file is absent, the picture box is left without an image and no error is
            // raised.
            if (System.IO.File.Exists(Config.PathImagesResources + "diagonalCD.png"))
            {
                this.pbImagen.Image = Image.FromFile(Config.PathImagesResources + "diagonalCD.png");
                // The image holds its file until it is disposed, with the control, whose picture
                // box has already let it go by then.
                var imagen = pbImagen.Image;
                Disposed += (s, e) => imagen.Dispose();
            }
        }

        /// <summary>
        /// Añade al controlador padre de la imagen, todos los componetes del grid
        /// </summary>
        private void AnidarComponentesEnPbImagen()
        {
            // Making the picture box the parent draws these controls over the image; the box fills
            // the control from (0,0), so their locations keep the same meaning.
            lAnchuraMm.Parent = pbImagen;
            tbDiagD.Parent = pbImagen;
            tbDiagLD.Parent = pbImagen;
            tbDiagLI.Parent = pbImagen;
        }

        /// <summary>
        /// Controla que todos los valores del formulario se han indicado correctamente
        /// </summary>
        /// <param name="msjError">Numero que indica en caso de error deprueba el error producido</param>
        /// <returns>Resultado de la comprobación</returns>
        public bool DatosValidos(out int msjError)
        {
            bool datosOk = false;
            // First rule: both sides are positive and the left one is strictly longer.
            datosOk = (this.CI > 0 && this.CD > 0 && this.CI > this.CD);
            msjError = -1;
            if (!datosOk)
                msjError = Constantes.MSJ_DATOSDIAGONAL_INT;            
            if (datosOk)
            {
                if (this.CI > 0)
                {
                    // Triangle rule: each side is shorter than D and their sum exceeds D; for
                    // example, CI=500, CD=300, D=600 passes, while D=900 fails because 800 <= 900.
                    datosOk = (this.CI + this.CD > this.D && this.CI < this.D);
                    if (this.CI >= this.D)
                        msjError = Constantes.MSJ_CALCULODIAGONAL_LILDBIG_INT;
                    // This check runs after the size check, so when both fail the sum message is
                    // the one returned.
                    if (this.CI + this.CD <= this.D)
                        msjError = Constantes.MSJ_CALCULODIAGONAL_INT;

                }
                if (this.CD > 0)
                {
                    // The returned value needs both this check and the one on CI.
                    datosOk &= (this.CI + this.CD > this.D && this.CD < this.D);
                    if (this.CD >= this.D)
                        msjError = Constantes.MSJ_CALCULODIAGONAL_LILDBIG_INT;
                    if (this.CI + this.CD <= this.D)
                        msjError = Constantes.MSJ_CALCULODIAGONAL_INT;
                }
            }
            return datosOk;
        }

        /// <summary>
        /// CI and CD are set first, and each setter recomputes AG from the width before D is known.
        /// AG is then replaced by ag, and, when all three lengths are positive, by the
        /// law-of-cosines angle.
        /// </summary>
        public void EstablecerDimensiones(int ri, int rd, int d, double ag)
        {
            this.CI = ri;
            this.CD = rd;
            this.D = d;
            this.AG = ag;
            if (ri > 0 && rd > 0 && d > 0)
                AG = CalcularAG(ri, rd, d);
        }

        private void tbMedidas_Leave(object sender, EventArgs e)
        {
            TextBox tb = (TextBox)sender;
            // "tbDiagLI" maps to "lDiagLI". Find searches nested controls too, so the children of
            // the picture box are included.
            string nameLabel = tb.Name.Replace("tb", "l");
            Control[] cs = this.Controls.Find(nameLabel, true);
            Label lb = null;
            if (cs != null && cs.Count() > 0)
            {
                try
                {                                    
                    // If the control found is not a Label, the failed cast is swallowed and lb
                    // stays null, so no label is updated.
                    lb = (Label)cs[0];
                }
                catch
                {
                    
                }
            }
            switch (tb.Name)
            {
                case "tbDiagLI":
                case "tbDiagLD":
                    // The angle is only recomputed once both sides are positive, so leaving one
                    // box at 0 keeps the current angle.
                    if (this.CI > 0 && this.CD > 0)
                    {
                        this.AG = MathHelper.CalcularAGChaflan(
                                this.CI, this.CD, this._AnchoMuebleInt);
                    }
                    break;
                case "tbDiagAG": //Controlamos si el angulo se ha modificado, para resetearlo todo
                    if (this._AG_Current != this.AG)
                    {
                        // Each setter reruns the AG calculation, and keeps the current angle
                        // whenever that calculation returns zero or less.
                        this.CI = 0;
                        this.CD = 0;
                        this.D = 0;
                    }
                    break;
            }
            if (lb != null)
                lb.Text = tb.Text;
        }
        /// <summary>
        /// Establece la traducción de los controles del formulario
        /// </summary>
        private void CargarTraducciones()
        {            
            if(this._Appli != null)
            {
                // Texts are keyed on their Spanish base value and looked up in the language
                // reported by Appli; without an Appli, the designer text stays.
                BriroNia.Utils.Translations Trans = new BriroNia.Utils.Translations("ESP", null, BriroNia.Utils.Config.PathTranslation);
                this.lAnchuraMm.Text = Trans.RecuperaTexto(Trans.ValoresBase[Classes.Constantes.CTRL_LANCHURAMM_INT], this._Appli.GetLanguage());
            }                
        }

        private double CalcularAG(int li, int ld, int d)
        {            
            // Law of cosines gives the angle between li and ld opposite side d. For li=3, ld=4,
            // d=5: (9+16-25)/24 = 0, acos gives 90°.
            double constRad = 180 / Math.PI;
            if (li <= 0 || ld <= 0 || d <= 0)
                return 0;
            // If the three lengths cannot form a triangle, the ratio leaves [-1, 1] and Math.Acos
            // returns NaN; the result is rounded to one decimal.
            return Math.Round(constRad * Math.Acos(
                    ( Math.Pow(li, 2) + Math.Pow(ld, 2) - Math.Pow(d, 2) ) / 
                    ( 2 * (double)li * (double)ld)), 1);
        }

        private void tbDiagAG_Enter(object sender, EventArgs e)
        {
            // The value recorded here is what tbMedidas_Leave compares against to decide whether
            // to reset CI, CD and D.
            this._AG_Current = this.AG;

        }
    }
}
