/*
 * Tests that drive the plug-in's dialog commands by letting Dialogos fill in fields and press
 * buttons on each modal form, then check what the reopened dialogs show and the description stored
 * on the recess block. Each test starts from its own temporary copy of the sample scene with block
 * 2 active. GuardaYReabre and Acepta wrap the usual sequence of answering, saving and checking for
 * message boxes, while Lee and Escribe read and write text boxes by control name. Exporting and
 * re-importing the scene XML stands for the host saving and reopening it. The translation tests
 * switch the host language, and a finally block restores ESP and deletes the translation file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BriroNia.Classes;
using BriroNia.Utils;
using KD.SDK;
using Xunit;

namespace BriroNia.Tests
{
    public class PluginTests
    {
        /// <summary>
        /// xUnit creates this class anew for each test, so every test gets a fresh host.
        /// </summary>
        private readonly Appli _Appli = new Appli();

        // The host's part: the sample scene is open and the recess block (id 2, in cabinet 1) is
        // the active object.
        public PluginTests()
        {
            // Copied under a random name so the import never works on data/scene.xml itself.
            string escena = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            File.Copy(Path.Combine("data", "scene.xml"), escena);
            _Appli.Scene.FileImportXML(escena);
            _Appli.Scene.SetActiveObject(2);
        }

        private string Descripcion
        {
            // Saved measures land in custom string 10 of object 2, and the tests that write this
            // string directly show the dialogs reading it back on opening.
            get { return _Appli.Scene.ObjectGetInfo(2, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10); }
        }

        private static void Escribe(Form f, Dictionary<string, string> valores)
        {
            // Each key is a control name searched through all nested containers. A name that is
            // not found leaves Find with an empty array, and indexing it throws.
            foreach (var valor in valores)
                Dialogos.Control<TextBox>(f, valor.Key).Text = valor.Value;
        }

        private static Dictionary<string, string> Lee(Form f, IEnumerable<string> nombres)
        {
            // The keys are the caller's names, so the result compares directly against the
            // dictionary that was written.
            return nombres.ToDictionary(n => n, n => Dialogos.Control<TextBox>(f, n).Text);
        }

        /// <summary>
        /// Opens the dialog with the values given and saves, then opens it again and returns what
        /// it shows before leaving it.
        /// </summary>
        private Dictionary<string, string> GuardaYReabre(Func<Plugin, bool> orden, Dictionary<string, string> valores, Action<Form> prepara = null)
        {
            // One Plugin serves both openings, so the second opening sees what the first one
            // saved.
            var plugin = new Plugin(_Appli);
            using (var dialogos = new Dialogos())
            {
                dialogos.Responde = f =>
                {
                    // prepara runs first, so any selection it makes is already in place when the
                    // text boxes are filled and saved.
                    prepara?.Invoke(f);
                    Escribe(f, valores);
                    Dialogos.Control<Button>(f, "bGuardarCambios").PerformClick();
                };
                // Saving must return true and raise no message box.
                Assert.True(orden(plugin));
                Assert.Empty(dialogos.Mensajes);
            }
            Dictionary<string, string> leidos = null;
            // A new Dialogos is needed here because the first one has been disposed and its timer
            // stopped.
            using (var dialogos = new Dialogos())
            {
                dialogos.Responde = f =>
                {
                    leidos = Lee(f, valores.Keys);
                    Dialogos.Control<Button>(f, "bSalir").PerformClick();
                };
                // Leaving with bSalir returns false and shows exactly one message box; the box's
                // text is not checked.
                Assert.False(orden(plugin));
                Assert.Single(dialogos.Mensajes);
            }
            // Stays null if no form reached Responde, and the caller's equality check then fails.
            return leidos;
        }

        [Fact]
        public void MedidasDelEncastreSeGuardanYSeLeen()
        {
            var valores = new Dictionary<string, string>
            {
                { "tbLongLadoIzquierdo", "100" }, { "tbLongEncastre", "300" }, { "tbLongLadoDerecho", "200" }, { "tbFondoEncastre", "50" }
            };
            Assert.Equal(valores, GuardaYReabre(p => p.MedidasEncastre(0), valores));
            Assert.StartsWith("Cajeo izquierdo central", Descripcion);
            // Environment.NewLine is used because the description joins its measure lines with it.
            Assert.Contains(Environment.NewLine + " - Ancho: 300", Descripcion);
            Assert.Contains(Environment.NewLine + " - Fondo: 50", Descripcion);
        }

        [Fact]
        public void UnEncastreDerechoSeReabreDerecho()
        {
            var valores = new Dictionary<string, string> { { "tbLongLado", "450" }, { "tbLongEncastre", "150" }, { "tbFondoEncastre", "40" } };
            // Index 2 of cbTipoDeCajeo is expected to read back as "Derecho" on reopening.
            Action<Form> derecho = f => Dialogos.Control<ComboBox>(f, "cbTipoDeCajeo").SelectedIndex = 2;
            string tipo = null;
            var plugin = new Plugin(_Appli);
            using (var dialogos = new Dialogos())
            {
                dialogos.Responde = f =>
                {
                    derecho(f);
                    Escribe(f, valores);
                    Dialogos.Control<Button>(f, "bGuardarCambios").PerformClick();
                };
                Assert.True(plugin.MedidasEncastre(0));
            }
            using (var dialogos = new Dialogos())
            {
                dialogos.Responde = f =>
                {
                    tipo = (string)Dialogos.Control<ComboBox>(f, "cbTipoDeCajeo").SelectedItem;
                    Dialogos.Control<Button>(f, "bSalir").PerformClick();
                };
                // The return value is not asserted; only the combo text and the description matter
                // here.
                plugin.MedidasEncastre(0);
            }
            Assert.Equal("Derecho", tipo);
            // Even for a right recess, the 450 from tbLongLado is stored under the left-side
            // label.
            Assert.Contains(Environment.NewLine + " - Lado izquierdo: 450", Descripcion);
        }

        [Fact]
        public void MedidasDeLaDiagonalSeGuardanYSeLeen()
        {
            var valores = new Dictionary<string, string> { { "tbDiagLI", "400" }, { "tbDiagLD", "500" }, { "tbDiagD", "600" } };
            Assert.Equal(valores, GuardaYReabre(p => p.MedidasDiagonal(0), valores));
            // The dialog opens on a left chamfer, whose sides are the cabinet's side panels.
            Assert.Equal("Cajeo izquierdo chaflán izquierdo" + Environment.NewLine + " - Costado izquierdo: 400" + Environment.NewLine + " - Costado derecho: 500", Descripcion);
        }

        [Fact]
        public void MedidasDeLaVigaSeGuardanYSeLeen()
        {
            var valores = new Dictionary<string, string> { { "tbVigaAncho", "120" }, { "tbVigaFondo", "80" } };
            Assert.Equal(valores, GuardaYReabre(p => p.MedidasViga(0), valores));
            int l, p2, dt;
            // Parses the saved description back into numbers: 120 and 80, with 0 for the third
            // value because tbVigaDistanciaSuperior was left unfilled.
            CalculoEspecial.ObtenerMedidasDesdeDescripcionViga(_Appli, 2, out l, out p2, out dt, 0);
            Assert.Equal(new[] { 120, 80, 0 }, new[] { l, p2, dt });
        }

        [Fact]
        public void LaDiagonalSeReabreEnSuLadoYLasMedidasPasanAlOtroLado()
        {
            // Written with a capital "Derecho" to check that the dialog still opens on the right
            // chamfer despite the different case.
            _Appli.Scene.ObjectSetInfo(2, "Cajeo izquierdo Chaflán Derecho" + Environment.NewLine + " - Costado izquierdo: 400"
                + Environment.NewLine + " - Costado derecho: 300", SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
            string lado = null;
            Dictionary<string, string> leidos = null;
            using (var dialogos = new Dialogos())
            {
                dialogos.Responde = f =>
                {
                    var cajeo = Dialogos.Control<ComboBox>(f, "cbTipoDeCajeo");
                    lado = (string)cajeo.SelectedItem;
                    // After switching to index 0, the side boxes must still read 400 and 300.
                    cajeo.SelectedIndex = 0;
                    leidos = Lee(f, new[] { "tbDiagLI", "tbDiagLD" });
                    Dialogos.Control<Button>(f, "bSalir").PerformClick();
                };
                // Nothing is saved, and leaving with bSalir makes the command return false.
                Assert.False(new Plugin(_Appli).MedidasDiagonal(0));
            }
            Assert.Equal("Chaflán derecho", lado);
            Assert.Equal(new Dictionary<string, string> { { "tbDiagLI", "400" }, { "tbDiagLD", "300" } }, leidos);
        }

        /// <summary>
        /// Opens the dialog, lets the action read or write it, and saves.
        /// </summary>
        private void Acepta(Func<Plugin, bool> orden, Action<Form> accion)
        {
            using (var dialogos = new Dialogos())
            {
                dialogos.Responde = f =>
                {
                    accion(f);
                    Dialogos.Control<Button>(f, "bGuardarCambios").PerformClick();
                };
                // A new Plugin is built on each call, so anything the reopened dialog shows has to
                // come from the scene.
                Assert.True(orden(new Plugin(_Appli)));
                Assert.Empty(dialogos.Mensajes);
            }
        }

        [Fact]
        public void LaVigaCentralSeReabreEnLaEscenaGuardadaYAceptarNoRepiteLasMedidas()
        {
            var valores = new Dictionary<string, string> { { "tbVigaAncho", "120" }, { "tbVigaFondo", "80" }, { "tbVigaDistanciaSuperior", "300" } };
            Acepta(p => p.MedidasViga(0), f =>
            {
                // Index 1 is the beam position that must survive the save and reopen below.
                Dialogos.Control<ComboBox>(f, "cbPosicionViga").SelectedIndex = 1;
                Escribe(f, valores);
            });
            string guardada = Descripcion;
            // The host saves the scene and opens it again.
            string fichero = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            // The second argument of FileExportXML is passed as the other scene round trips pass
            // it.
            _Appli.Scene.FileExportXML(fichero, true);
            _Appli.Scene.FileImportXML(fichero);
            _Appli.Scene.SetActiveObject(2);
            int posicion = -1;
            Dictionary<string, string> leidos = null;
            Acepta(p => p.MedidasViga(0), f =>
            {
                posicion = Dialogos.Control<ComboBox>(f, "cbPosicionViga").SelectedIndex;
                leidos = Lee(f, valores.Keys);
            });
            Assert.Equal(1, posicion);
            Assert.Equal(valores, leidos);
            // Accepting the reopened dialog without changes must leave the description exactly as
            // saved, so measures are not appended a second time.
            Assert.Equal(guardada, Descripcion);
        }

        [Fact]
        public void AnadeUnaClaveDeCatalogo()
        {
            // The random suffix keeps the key new among any that Config.Claves already holds.
            string clave = "clave" + Path.GetRandomFileName();
            using (var dialogos = new Dialogos())
            {
                dialogos.Responde = f =>
                {
                    // The first save has a mismatched repeat and must fail with the message
                    // checked below. The second save, after the repeat is corrected, is the one
                    // that stores the key.
                    Escribe(f, new Dictionary<string, string> { { "tbPassword", clave }, { "tbPasswordRepite", "otra" } });
                    Dialogos.Control<Button>(f, "bGuardar").PerformClick();
                    Dialogos.Control<TextBox>(f, "tbPasswordRepite").Text = clave;
                    Dialogos.Control<Button>(f, "bGuardar").PerformClick();
                    Dialogos.Control<Button>(f, "bSalir").PerformClick();
                };
                new Plugin(_Appli).Claves(0);
                // Mensajes[0] is the error box answered during the first bGuardar click.
                Assert.StartsWith("Error guardando datos: ", dialogos.Mensajes[0]);
                Assert.Contains("no coinciden", dialogos.Mensajes[0]);
            }
            Assert.Contains(clave, Config.Claves);
        }

        [Fact]
        public void TraduceYLosDialogosMuestranElIdiomaDelAnfitrion()
        {
            // The language switch lasts until the finally block restores ESP.
            _Appli.SetLanguage("ENG");
            try
            {
                using (var dialogos = new Dialogos())
                {
                    dialogos.Responde = f =>
                    {
                        // The grid's table has one row per text, located by the Constantes index,
                        // and one column per language code.
                        var tabla = (System.Data.DataTable)Dialogos.Control<DataGridView>(f, "dgvTraducir").DataSource;
                        tabla.Rows[Constantes.CTRL_LTRADUCIR_INT]["ENG"] = "Translate";
                        // Setting an empty ENG title checks that a blank translation is stored as
                        // blank.
                        tabla.Rows[Constantes.CTRL_LTITULO_INT]["ENG"] = "";
                        Dialogos.Control<Button>(f, "bOk").PerformClick();
                    };
                    new Plugin(_Appli).Traducir(0);
                }
                // Read from disk to confirm that bOk wrote the file.
                var traducciones = new Translations("ESP", null, Config.PathTranslation);
                Assert.Equal("Translate", traducciones.RecuperaTexto(Constantes.CTRL_LTRADUCIR, "ENG"));
                // An empty translation keeps the next language in its own column.
                Assert.Equal("", traducciones.RecuperaTexto(Constantes.CTRL_LTITULO, "ENG"));
                Assert.Equal(Constantes.CTRL_LTITULO, traducciones.RecuperaTexto(Constantes.CTRL_LTITULO, "FRA"));

                string enlace = null;
                using (var dialogos = new Dialogos())
                {
                    dialogos.Responde = f =>
                    {
                        // The recess dialog's link shows the ENG text entered above, so the
                        // dialogs load saved translations in the host's language.
                        enlace = Dialogos.Control<Control>(f, "lLinkTraducir").Text;
                        Dialogos.Control<Button>(f, "bSalir").PerformClick();
                    };
                    new Plugin(_Appli).MedidasEncastre(0);
                }
                Assert.Equal("Translate", enlace);

                // The beam dialog's texts reach the file the translator edits.
                using (var dialogos = new Dialogos())
                {
                    dialogos.Responde = f => Dialogos.Control<Button>(f, "bSalir").PerformClick();
                    // Opening and leaving the beam dialog is enough for its texts to reach the
                    // base values checked below.
                    new Plugin(_Appli).MedidasViga(0);
                }
                Assert.Contains("Colocación de medidas de corte de viga", new Translations("ESP", null, Config.PathTranslation).ValoresBase);
            }
            finally
            {
                _Appli.SetLanguage("ESP");
                // Deleting the file keeps these translations out of other tests that read the same
                // Config.PathTranslation.
                File.Delete(Config.PathTranslation);
            }
        }

        [Fact]
        public void EnOtroIdiomaUnEncastreIzquierdoSeReabreIzquierdoYLaDiagonalSeReabre()
        {
            // The translations are saved before the switch to ENG so the dialogs find them when
            // they open.
            var traducciones = new Translations("ESP", null, Config.PathTranslation);
            traducciones.EstableceTextoTraducido(Constantes.CE_CAJEO_IZQUIERDO, "ENG", "left");
            traducciones.EstableceTextoTraducido(Constantes.CE_CAJEO_DERECHO, "ENG", "right");
            traducciones.EstableceTextoTraducido(Constantes.CE_CHAFLAN_IZQUIERDO, "ENG", "left chamfer");
            traducciones.EstableceTextoTraducido(Constantes.CE_CHAFLAN_DERECHO, "ENG", "right chamfer");
            traducciones.GuardaTextos();
            _Appli.SetLanguage("ENG");
            try
            {
                string tipo = null;
                var valores = new Dictionary<string, string> { { "tbLongLado", "450" }, { "tbLongEncastre", "150" }, { "tbFondoEncastre", "40" } };
                Acepta(p => p.MedidasEncastre(0), f =>
                {
                    // Index 1 is read back as "Left", capitalised even though "left" was stored.
                    Dialogos.Control<ComboBox>(f, "cbTipoDeCajeo").SelectedIndex = 1;
                    Escribe(f, valores);
                });
                Acepta(p => p.MedidasEncastre(0), f => tipo = (string)Dialogos.Control<ComboBox>(f, "cbTipoDeCajeo").SelectedItem);
                Assert.Equal("Left", tipo);

                var diagonal = new Dictionary<string, string> { { "tbDiagLI", "400" }, { "tbDiagLD", "500" }, { "tbDiagD", "600" } };
                Assert.Equal(diagonal, GuardaYReabre(p => p.MedidasDiagonal(0), diagonal));
                // The description keeps "Cajeo izquierdo" untranslated and follows it with the
                // translated chamfer name.
                Assert.StartsWith("Cajeo izquierdo left chamfer" + Environment.NewLine, Descripcion);
            }
            finally
            {
                _Appli.SetLanguage("ESP");
                File.Delete(Config.PathTranslation);
            }
        }
    }
}
