using System.IO;
using System.Linq;
using BriroNia.Classes;
using KD.SDK;
using Xunit;

namespace BriroNia.Tests
{
    public class EspecialesTests
    {
        private readonly Appli _Appli = new Appli();

        // The host's part: the sample catalogue is in the host's Catalogs folder and the sample
        // scene is open; the base cabinet (id 1) is active and has been stretched to 650 mm.
        public EspecialesTests() : this(s => s)
        {
        }

        private EspecialesTests(System.Func<string, string> cambia)
        {
            string catalogos = QuaneRix.Application.Environment.Location + "Catalogs";
            Directory.CreateDirectory(catalogos);
            File.Copy(Path.Combine("data", "cocina.cat"), Path.Combine(catalogos, "cocina.cat"), true);
            string escena = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            File.WriteAllText(escena, cambia(File.ReadAllText(Path.Combine("data", "scene.xml")))
                .Replace("<Dx>600</Dx><Dy>560</Dy>", "<Dx>650</Dx><Dy>580</Dy>").Replace("<Layer Code=\"1\"/>", "<Layer Code=\"3\"/>"));
            _Appli.Scene.FileImportXML(escena);
            _Appli.Scene.SetActiveObject(1);
        }

        [Fact]
        public void ColocaElEspecialDeAnchoYLoQuitaAlVolverAlAnchoDeCatalogo()
        {
            var plugin = new Plugin(_Appli);
            Assert.True(plugin.ColocarEspeciales(0));
            Assert.EndsWith(" &N__B", _Appli.Scene.ObjectGetScript(1));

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
            Assert.Equal("52", _Appli.Scene.ObjectGetInfo(6, SceneEnum.ObjectInfo.OI_CST_STR_7));

            _Appli.Scene.ObjectSetInfo(6, "0", SceneEnum.ObjectInfo.OI_CST_STR_7);
            SpecialOperationInvoke.AppliKD = _Appli;
            Assert.True(SpecialOperationInvoke.CheckAndRestoreInfoPrice(6));
            Assert.Equal("52", _Appli.Scene.ObjectGetInfo(6, SceneEnum.ObjectInfo.OI_CST_STR_7));
        }

        [Fact]
        public void UneEnSuCombinacionLosEspecialesDeAnchoYFondo()
        {
            var t = new EspecialesTests(s => s.Replace("<Dx>600</Dx><Dy>560</Dy>", "<Dx>650</Dx><Dy>600</Dy>"));
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            string script = t._Appli.Scene.ObjectGetScript(1);
            Assert.EndsWith("&CMB2", script);
            Assert.DoesNotContain("&N__B", script);
            Assert.Equal(new[] { "CAJ", "CMB2" }, Enumerable.Range(0, t._Appli.Scene.ObjectGetChildrenNb(1, false))
                .Select(i => t._Appli.Scene.ObjectGetInfo(t._Appli.Scene.ObjectGetChildId(1, i, false), SceneEnum.ObjectInfo.OI_BLOCKCODE)));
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
            Assert.Equal("ESPR56#2", t._Appli.Scene.RecuperarVariable(1, SpecialOperationInvoke.SOR));

            string fichero = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            t._Appli.Scene.FileExportXML(fichero, true);
            t._Appli.Scene.FileImportXML(fichero);
            t._Appli.Scene.SetActiveObject(1);
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            Assert.Equal("", t._Appli.Scene.RecuperarVariable(1, SpecialOperationInvoke.SOR));
        }

        [Fact]
        public void UnArticuloExcluidoNoRecibeEspecial()
        {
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
            Assert.True(new Plugin(t._Appli).ColocarEspecialesEscena(0));
            Assert.Equal("", t._Appli.Scene.ObjectGetScript(1));
            Assert.Equal("", t._Appli.Scene.ObjectGetScript(4));
        }

        [Fact]
        public void DosBloquesColocadosCuentanComoColocados()
        {
            var estado = new SceneCustomInfoState(_Appli);
            string anterior = "1@ESPN30#1--N__B--6-#-ESPR56#2--R__B--7";
            Assert.True(estado.ComponenteColocado(1, 6, anterior));
            Assert.True(estado.ComponenteColocado(1, 7, anterior));
            Assert.False(estado.ComponenteColocado(1, 8, anterior));
        }

        [Fact]
        public void ElEstadoVacioNoCuentaComoGuardado()
        {
            var estado = new SceneCustomInfoState(_Appli);
            Assert.False(estado.ObjectStateSaved(1));
            estado.SaveObjectState(1);
            Assert.True(estado.ObjectStateSaved(1));
        }

        [Fact]
        public void ReglasDeTiposDeEspecial()
        {
            Assert.True(CapituloEspecial.EspecialContenido("NLR_B", "NR"));
            Assert.False(CapituloEspecial.EspecialContenido("NL__B", "R"));
            Assert.Equal("12", CapituloEspecial.RecuperaOperacionDeReferencia("REF#12"));
            Assert.Equal("", CapituloEspecial.RecuperaOperacionDeReferencia("REF#TSI"));
            Assert.Equal("derecho", CapituloEspecial.DetectaTipoDeCajeo("Cajeo derecho\r\n - Ancho: 300"));
        }
    }
}
