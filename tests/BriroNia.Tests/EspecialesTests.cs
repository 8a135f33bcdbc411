using System.IO;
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
    
        // A second child block (id 6) of the cabinet: the special block the host placed for "&N__B",
        // with the article whose reference names operation 1, and a price of its own.
        private const string BloqueEspecial = "<SubItem Reference=\"ESPN30\" KeyRef=\"ESPN30#1\"><ItemId>6</ItemId><BlockCode>N__B</BlockCode>" +
            "<PurchasePrice>200</PurchasePrice><Quantity>1</Quantity></SubItem></SubItems>";

        private static EspecialesTests ConBloqueEspecial()
        {
            int n = 0;
            return new EspecialesTests(s => System.Text.RegularExpressions.Regex.Replace(s, "</SubItems>", m => n++ == 0 ? BloqueEspecial : m.Value));
        }

        [Fact]
        public void EjecutaLaOperacionEspecialDelBloqueColocadoYGuardaSuPrecio()
        {
            var t = ConBloqueEspecial();
            t._Appli.Scene.ObjectSetInfo(6, "1", SceneEnum.ObjectInfo.OI_CUSTOM_INFO4);
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            // 30 % of 200 plus the catalogue price of ESPN30#1 (40).
            Assert.Equal("100", t._Appli.Scene.ObjectGetInfo(6, SceneEnum.ObjectInfo.OI_CST_STR_7));

            t._Appli.Scene.ObjectSetInfo(6, "0", SceneEnum.ObjectInfo.OI_CST_STR_7);
            SpecialOperationInvoke.AppliKD = t._Appli;
            Assert.True(SpecialOperationInvoke.CheckAndRestoreInfoPrice(6));
            Assert.Equal("100", t._Appli.Scene.ObjectGetInfo(6, SceneEnum.ObjectInfo.OI_CST_STR_7));
        }

        [Fact]
        public void UneLaCombinacionDeDosBloquesActivos()
        {
            var t = ConBloqueEspecial();
            t._Appli.Scene.ObjectSetInfo(1, "600", SceneEnum.ObjectInfo.Width);
            t._Appli.Scene.ObjectSetScript(1, "BAJ(W=600) &N__B &CAJ");
            t._Appli.Scene.ObjectSetInfo(6, "BAJ", SceneEnum.ObjectInfo.OI_BLOCKCODE);
            t._Appli.Scene.ObjectSetInfo(2, "1", SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);
            t._Appli.Scene.ObjectSetInfo(6, "1", SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);
            Assert.True(new Plugin(t._Appli).ColocarEspeciales(0));
            string script = t._Appli.Scene.ObjectGetScript(1);
            Assert.Contains("&CMB1", script);
            Assert.DoesNotContain("&CAJ", script);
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
