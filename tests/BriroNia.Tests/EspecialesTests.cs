/*
 * Tests that build a host scene and catalogue from the files in the data folder, run the plug-in's
 * special-placement commands on them, and check the resulting cabinet scripts, child blocks,
 * prices and saved state strings. Each instance copies the catalogue into the host's Catalogs
 * folder and imports its own temporary copy of the scene. A test that needs another variant builds
 * a second instance with text replacements for the scene, the catalogue or both. Assertions read
 * results back through Appli.Scene. The last tests call the state and rule helpers directly, with
 * no scene pass.
 */
using System.IO;
using System.Linq;
using BriroNia.Classes;
using KD.SDK;
using Xunit;

namespace BriroNia.Tests
{
    public class EspecialesTests
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so scene changes one test makes through this
        /// host do not reach the next.
        /// </summary>
        private readonly Appli _Appli = new Appli();

        // The host's part: the sample catalogue is in the host's Catalogs folder and the sample
        // scene is open; the base cabinet (id 1) is active and has been stretched to 650 mm.
        public EspecialesTests() : this(s => s)
        {
        }

        /// <summary>
        /// cambia edits the scene text before the fixed stretch replacement runs. A test that
        /// rewrites "&lt;Dx&gt;600&lt;/Dx&gt;&lt;Dy&gt;560&lt;/Dy&gt;" itself therefore leaves
        /// nothing for the default to match and keeps its own sizes. When cambiaCatalogo is null,
        /// the catalogue is written exactly as read.
        /// </summary>
        private EspecialesTests(System.Func<string, string> cambia, System.Func<string, string> cambiaCatalogo = null)
        {
            string catalogos = QuaneRix.Application.Environment.Location + "Catalogs";
            Directory.CreateDirectory(catalogos);
            // The catalogue file is rewritten on every construction, so a second instance built
            // inside a test overwrites the file the first one used.
            File.WriteAllText(Path.Combine(catalogos, "cocina.cat"), (cambiaCatalogo ?? (c => c))(File.ReadAllText(Path.Combine("data", "cocina.cat"))));
            // The random name gives each instance its own scene copy, so variants never share an
            // imported file.
            string escena = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            File.WriteAllText(escena, cambia(File.ReadAllText(Path.Combine("data", "scene.xml")))
                .Replace("<Dx>600</Dx><Dy>560</Dy>", "<Dx>650</Dx><Dy>580</Dy>").Replace("<Layer Code=\"1\"/>", "<Layer Code=\"3\"/>"));
            _Appli.Scene.FileImportXML(escena);
            // Makes cabinet 1 the active object for the ColocarEspeciales calls the tests make on
            // this instance.
            _Appli.Scene.SetActiveObject(1);
        }

        [Fact]
        public void ColocaElEspecialDeAnchoYLoQuitaAlVolverAlAnchoDeCatalogo()
        {
            var plugin = new Plugin(_Appli);
            // At 650 mm against the article's 600, the width special is expected at the end of the
            // cabinet's script.
            Assert.True(plugin.ColocarEspeciales(0));
            Assert.EndsWith(" &N__B", _Appli.Scene.ObjectGetScript(1));

            // Once the cabinet is back at the catalogue width, a second run must remove the
            // special again.
            _Appli.Scene.ObjectSetInfo(1, "600", SceneEnum.ObjectInfo.Width);
            Assert.True(plugin.ColocarEspeciales(0));
            Assert.DoesNotContain("&N__B", _Appli.Scene.ObjectGetScript(1));
        }
    
        [Fact]
        public void EjecutaUnaVezLaOperacionDelBloqueColocadoYGuardaSuPrecio()
        {
            Assert.True(new Plugin(_Appli).ColocarEspeciales(0));
            // The host placed the block of "&N__B" (id 6, article ESPN30#1 at 40): operation 1 gives
            // 30 % of 40 plus 40; a second run would give 55.6.
            Assert.Equal("N__B", _Appli.Scene.ObjectGetInfo(6, SceneEnum.ObjectInfo.OI_BLOCKCODE));
            // Worked through: 40 × 0.3 + 40 = 52, stored as text in custom string 7 of the placed
            // block.
            Assert.Equal("52", _Appli.Scene.ObjectGetInfo(6, SceneEnum.ObjectInfo.OI_CST_STR_7));

            // The stored price is cleared to 0, and CheckAndRestoreInfoPrice must bring back 52
            // rather than apply the operation again. AppliKD is static, so it is set before the
            // call. The assembly disables parallel test runs, which keeps this shared field from
            // mixing between tests.
            _Appli.Scene.ObjectSetInfo(6, "0", SceneEnum.ObjectInfo.OI_CST_STR_7);
            SpecialOperationInvoke.AppliKD = _Appli;
            Assert.True(SpecialOperationInvoke.CheckAndRestoreInfoPrice(6));
            Assert.Equal("52", _Appli.Scene.ObjectGetInfo(6, SceneEnum.ObjectInfo.OI_CST_STR_7));

            // A price with decimals: 30 % of 40.5 plus 40.5.
            var t = new EspecialesTests(s => s, c => c.Replace("row\tESPN30#1\tI\t40\t", "row\tESPN30#1\tI\t40.5\t"));
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            // Worked through: 40.5 × 0.3 = 12.15, and 12.15 + 40.5 = 52.65. The expected text uses
            // a point as the decimal mark.
            Assert.Equal("52.65", t._Appli.Scene.ObjectGetInfo(6, SceneEnum.ObjectInfo.OI_CST_STR_7));
        }

        [Fact]
        public void UneEnSuCombinacionLosEspecialesDeAnchoYFondo()
        {
            // At 650 wide and 600 deep both specials apply, and the combination block is expected
            // in place of the width special.
            var t = new EspecialesTests(s => s.Replace("<Dx>600</Dx><Dy>560</Dy>", "<Dx>650</Dx><Dy>600</Dy>"));
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            string script = t._Appli.Scene.ObjectGetScript(1);
            Assert.EndsWith("&CMB2", script);
            Assert.DoesNotContain("&N__B", script);
            // Reads the block codes of the cabinet's children in index order, so CAJ must come
            // before CMB2.
            Assert.Equal(new[] { "CAJ", "CMB2" }, Enumerable.Range(0, t._Appli.Scene.ObjectGetChildrenNb(1, false))
                .Select(i => t._Appli.Scene.ObjectGetInfo(t._Appli.Scene.ObjectGetChildId(1, i, false), SceneEnum.ObjectInfo.OI_BLOCKCODE)));
        }

        [Fact]
        public void QuitarUnEspecialDejaOtroCodigoQueEmpiezaIgualYLaCombinacionVaSeparada()
        {
            // The script starts with both " &N__B" and " &N__B2". At 600 wide the width special is
            // removed, and the result checks that removal matches the whole code, so " &N__B2"
            // survives.
            var t = new EspecialesTests(s => s.Replace("<Dx>600</Dx><Dy>560</Dy>", "<Dx>600</Dx><Dy>580</Dy>")
                .Replace("<ItemId>1</ItemId>", "<ItemId>1</ItemId><Script> &amp;N__B &amp;N__B2</Script>"));
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            Assert.Equal(" &N__B2", t._Appli.Scene.ObjectGetScript(1));

            // A wider and deeper cabinet with a door front, whose width special has no operation:
            // the depth special's door-cut mark follows the specials that the combination replaces.
            t = new EspecialesTests(s => s.Replace("<Dx>600</Dx><Dy>560</Dy>", "<Dx>650</Dx><Dy>600</Dy>")
                .Replace("<ItemId>1</ItemId>", "<ItemId>1</ItemId><Script>_1PH </Script>"), c => c.Replace("ESPN30#1", "ESPN30"));
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            Assert.EndsWith(" &_STOSAREC &CMB2", t._Appli.Scene.ObjectGetScript(1));
        }

        [Fact]
        public void UnEspecialDeAnchoYFondoSustituyeAlDeFondo()
        {
            // The catalogue also has a width-and-depth special; the cabinet, with no recess and
            // deeper, gets the depth special, and then, also wider, the width-and-depth one in its
            // place.
            var t = new EspecialesTests(s => s.Replace("<Dx>600</Dx><Dy>560</Dy>", "<Dx>600</Dx><Dy>600</Dy>").Replace("<BlockCode>CAJ</BlockCode>", "<BlockCode>ZOC</BlockCode>"),
                c => c.Replace("row\tCMB1", "row\tNR_B\tNR_B\tEspecial ancho fondo bajo\t1\t0\t0\t0\t\tEspecial en ancho y fondo\nrow\tCMB1")
                    .Replace("row\tESPR56#2\tI\t600\t560\t720\t92\tE9\t6", "row\tESPR56#2\tI\t600\t560\t720\t92\tE9\t6\nrow\tESPNR#1\tI\t600\t560\t720\t93\tE9\t6"));
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            Assert.EndsWith(" &R__B", t._Appli.Scene.ObjectGetScript(1));
            // The second pass runs at 650 wide. Splitting with RemoveEmptyEntries ignores the
            // spaces, so the script must hold exactly one code, &NR_B, with &R__B gone.
            t._Appli.Scene.ObjectSetInfo(1, "650", SceneEnum.ObjectInfo.Width);
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            Assert.Equal(new[] { "&NR_B" }, t._Appli.Scene.ObjectGetScript(1).Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries));
        }

        [Fact]
        public void LaOperacionDiferidaSeEjecutaEnLaSiguientePasadaDeLaEscenaGuardada()
        {
            // A deeper cabinet with a door front: the depth special's operation 2 adds the door-cut
            // surcharge and leaves itself deferred on the cabinet.
            var t = new EspecialesTests(s => s.Replace("<Dx>600</Dx><Dy>560</Dy>", "<Dx>600</Dx><Dy>600</Dy>")
                .Replace("<ItemId>1</ItemId>", "<ItemId>1</ItemId><Script>_1PH </Script>"));
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            Assert.Contains("&_STOSAREC", t._Appli.Scene.ObjectGetScript(1));
            // The deferred operation is kept as the article reference ESPR56#2 in the SOR variable
            // of cabinet 1.
            Assert.Equal("ESPR56#2", t._Appli.Scene.RecuperarVariable(1, SpecialOperationInvoke.SOR));

            string fichero = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            // Exporting and re-importing stand for the host saving and reopening the scene. The
            // active object has to be set again after the import.
            t._Appli.Scene.FileExportXML(fichero, true);
            t._Appli.Scene.FileImportXML(fichero);
            t._Appli.Scene.SetActiveObject(1);
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            // After the next pass the variable must be empty, so the deferred operation runs once
            // and is not left pending.
            Assert.Equal("", t._Appli.Scene.RecuperarVariable(1, SpecialOperationInvoke.SOR));
        }

        [Fact]
        public void UnArticuloExcluidoNoRecibeEspecial()
        {
            // Object 3 is moved onto this catalogue and resized to 450 mm; its script must still
            // stay empty.
            _Appli.Scene.SetActiveObject(3);
            _Appli.Scene.ObjectSetInfo(3, "cocina.cat", SceneEnum.ObjectInfo.objectCatalogName);
            _Appli.Scene.ObjectSetInfo(3, "450", SceneEnum.ObjectInfo.Width);
            Assert.True(new Plugin(_Appli).ColocarEspeciales(0));
            Assert.Equal("", _Appli.Scene.ObjectGetScript(3));
        }

        [Fact]
        public void LaEscenaDejaLosArticulosDeOtroCatalogoYUnMuebleMasAltoSinEspecialDeAlto()
        {
            // The cabinet is taller than its article and the catalogue has no height special; the
            // oven belongs to another catalogue.
            var t = new EspecialesTests(s => s.Replace("<Dx>600</Dx><Dy>560</Dy><Dz>720</Dz>", "<Dx>600</Dx><Dy>580</Dy><Dz>800</Dz>"));
            // ColocarEspecialesEscena passes over the scene, not just the active object. It must
            // return true even when neither cabinet 1, now 800 tall, nor object 4 gets a special.
            Assert.True(new Plugin(t._Appli).ColocarEspecialesEscena(0));
            Assert.Equal("", t._Appli.Scene.ObjectGetScript(1));
            Assert.Equal("", t._Appli.Scene.ObjectGetScript(4));
        }

        [Fact]
        public void DosBloquesColocadosCuentanComoColocados()
        {
            var estado = new SceneCustomInfoState(_Appli);
            // Entries are separated by "-#-", and each ends with the placed block id after "--".
            // Blocks 6 and 7 appear in the string; block 8 does not.
            string anterior = "1@ESPN30#1--N__B--6-#-ESPR56#2--R__B--7";
            Assert.True(estado.ComponenteColocado(1, 6, anterior));
            Assert.True(estado.ComponenteColocado(1, 7, anterior));
            Assert.False(estado.ComponenteColocado(1, 8, anterior));
        }

        [Fact]
        public void ElEstadoGuardadoSeBuscaYSeBorraPorSusEntradas()
        {
            var estado = new SceneCustomInfoState(_Appli);
            // The state for object 1 is its id, "@", the entries and, after a second "@", the
            // recess description. It is stored with vESP10_1 in the scene's custom info.
            _Appli.Scene.SceneSetCustomInfo("1@ESPN30#1--N__B--6-#-ESPR56#2--R__B--7@Cajeo izquierdo", "vESP10_1");
            Assert.True(estado.ExistsComponentByRefCode(1, "ESPN30#1"));
            Assert.Equal(new[] { "ESPN30#1", "ESPR56#2" }, estado.ListaReferencias(1));
            estado.DeleteComponentFromState(1, "ESPR56#2");
            // Removing the last entry also drops the "-#-" before it and keeps the text after the
            // final "@".
            Assert.Equal("1@ESPN30#1--N__B--6@Cajeo izquierdo", estado.GetObjectStateInCustomInfo(1));
            Assert.Equal("Cajeo izquierdo", estado.ObjectStateDescriptionCajeo(1));
            _Appli.Scene.SceneSetCustomInfo("1@ESPN30#1--N__B--6-#-ESPR56#2--R__B--7", "vESP10_1");
            estado.DeleteComponentFromState(1, "ESPN30#1");
            // Removing the first entry drops the separator that follows it, which leaves a single
            // entry and no description.
            Assert.Equal("1@ESPR56#2--R__B--7", estado.GetObjectStateInCustomInfo(1));
        }

        [Fact]
        public void ElEstadoVacioNoCuentaComoGuardado()
        {
            var estado = new SceneCustomInfoState(_Appli);
            // A newly opened scene holds no state for object 1, and SaveObjectState must make
            // ObjectStateSaved true.
            Assert.False(estado.ObjectStateSaved(1));
            estado.SaveObjectState(1);
            Assert.True(estado.ObjectStateSaved(1));
        }

        [Fact]
        public void ReglasDeTiposDeEspecial()
        {
            // "NLR_B" contains both N and R, whereas "NL__B" has no R.
            Assert.True(CapituloEspecial.EspecialContenido("NLR_B", "NR"));
            Assert.False(CapituloEspecial.EspecialContenido("NL__B", "R"));
            // The text after "#" counts as an operation only when it is numeric: "12" is returned,
            // and "TSI" gives an empty string.
            Assert.Equal("12", CapituloEspecial.RecuperaOperacionDeReferencia("REF#12"));
            Assert.Equal("", CapituloEspecial.RecuperaOperacionDeReferencia("REF#TSI"));
            // The recess side comes from the first line alone; the measure lines after it are
            // ignored.
            Assert.Equal("derecho", CapituloEspecial.DetectaTipoDeCajeo("Cajeo derecho\r\n - Ancho: 300"));
        }
    }
}
