/*
 * Tests the input rules of the measurement controls. Each test builds a control from furniture
 * dimensions given as text and fills its fields, either through named text boxes or through
 * properties. It then asserts that DatosValidos rejects values past a limit and accepts the
 * nearest value inside it.
 */
using System.Windows.Forms;
using BriroNia.Classes;
using BriroNia.Forms.UserControls;
using KD.SDK;
using Xunit;

namespace BriroNia.Tests
{
    public class ReglasTests
    {
        /// <summary>
        /// Finds the control's child TextBox by its name and sets its text, so fields are filled
        /// the same way the form fills them.
        /// </summary>
        private static void Texto(Control control, string nombre, string valor)
        {
            Dialogos.Control<TextBox>(control, nombre).Text = valor;
        }

        [Fact]
        public void ElEncastreCentralDebeSumarElAnchoDelMueble()
        {
            var central = new ucMedidasEncastreCentral("600");
            Texto(central, "tbLongLadoIzquierdo", "100");
            Texto(central, "tbLongEncastre", "300");
            Texto(central, "tbLongLadoDerecho", "150");
            Texto(central, "tbFondoEncastre", "50");
            string msj;
            // 100 + 300 + 150 = 550 falls short of the 600 given to the constructor, so validation
            // fails. With 200 on the right the three lengths total exactly 600 and pass.
            Assert.False(central.DatosValidos(out msj));
            Texto(central, "tbLongLadoDerecho", "200");
            Assert.True(central.DatosValidos(out msj));
        }

        [Fact]
        public void UnLadoIgualALaDiagonalSeRechazaConSuMensaje()
        {
            var diagonal = new ucMedidasDiagonal("600") { LI = 500, LD = 600, D = 600 };
            int msj;
            // With LD equal to the diagonal D (600 = 600) the check fails with the sides-too-big
            // code. With LD at 400 it passes, and the code comes back as -1.
            Assert.False(diagonal.DatosValidos(out msj));
            Assert.Equal(Constantes.MSJ_CALCULODIAGONAL_LILDBIG_INT, msj);
            diagonal.LD = 400;
            Assert.True(diagonal.DatosValidos(out msj));
            Assert.Equal(-1, msj);
            // A left side too long is not passed by a right side that fits, nor sides that only
            // reach the diagonal.
            diagonal.LI = 700;
            Assert.False(diagonal.DatosValidos(out msj));
            Assert.Equal(Constantes.MSJ_CALCULODIAGONAL_LILDBIG_INT, msj);
            diagonal.LI = 200;
            // 200 + 400 = 600 only equals D, so this case gets the general diagonal code rather
            // than the sides-too-big one.
            Assert.False(diagonal.DatosValidos(out msj));
            Assert.Equal(Constantes.MSJ_CALCULODIAGONAL_INT, msj);
            var derecho = new ucMedidasDiagonalCD("600") { CI = 600, CD = 300, D = 600 };
            // The variant with CI and CD keeps the same rule: CI equal to D (600) is rejected with
            // the sides-too-big code.
            Assert.False(derecho.DatosValidos(out msj));
            Assert.Equal(Constantes.MSJ_CALCULODIAGONAL_LILDBIG_INT, msj);
        }

        [Fact]
        public void LaVigaNoSuperaElFondoNiLaAlturaDelMueble()
        {
            new Plugin(new Appli());
            var viga = new ucMedidasVigaSuperior("560", "720");
            viga.EstablecerDimensiones(0, 560, 100);
            string msj;
            // A second dimension of 560 equals the depth passed to the constructor, so it is
            // rejected. At 559, one less, it passes, which makes the limit strictly less than the
            // depth.
            Assert.False(viga.DatosValidos(out msj));
            Assert.Equal("Los valores introducidos superan la altura o la profundidad del mueble.", msj);
            viga.EstablecerDimensiones(0, 559, 100);
            Assert.True(viga.DatosValidos(out msj));
        }
    }
}
