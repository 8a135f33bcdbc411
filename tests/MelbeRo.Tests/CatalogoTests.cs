/*
 * Integration tests for the catalogue helper tables. They run against a temporary copy of
 * data/cocina.cat that is opened in a host Appli. Each test loads sections, blocks, articles,
 * prices, models, families, 3D entities or translations and checks what comes back. Tests that
 * write through the helpers read the result back with the Catalog table calls, sometimes after
 * saving and reopening the file. CambiaCatalogo edits the file's plain-text tab-separated lines
 * (table, cluster, row) and reopens it, to set up cases the base data lacks. The assembly
 * attribute makes all tests run one at a time.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using KD.SDK;
using MelbeRo.MobiScriptHelper;
using MelbeRo.Utils;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MelbeRo.Tests
{
    public class CatalogoTests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own host and its own
        /// copy of the file.
        /// </summary>
        private readonly Appli _Appli = new Appli();
        /// <summary>
        /// The path is random, so a write in one test never reaches the file another test reads.
        /// </summary>
        private readonly string _Fichero;

        // The host has the catalogue open, as it has when the library runs inside it.
        public CatalogoTests()
        {
            _Fichero = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".cat");
            File.Copy(Path.Combine("data", "cocina.cat"), _Fichero);
            Assert.True(_Appli.Catalog.FileLoad(_Fichero, ""));
        }

        /// <summary>
        /// The catalogue file changed as given and open again.
        /// </summary>
        private void CambiaCatalogo(System.Func<string, string> cambia)
        {
            // This reads the file from disk, not from the host's memory, and the rewritten text
            // replaces it before it is loaded again.
            File.WriteAllText(_Fichero, cambia(File.ReadAllText(_Fichero)));
            Assert.True(_Appli.Catalog.FileLoad(_Fichero, ""));
        }

        private TablaSecciones Secciones(bool precios = false)
        {
            var secciones = new TablaSecciones(_Appli, _Fichero, "");
            // When precios is true the loaded articles also carry their price groups, which
            // LeePreciosPorGrupo needs.
            secciones.LoadSecciones(precios);
            return secciones;
        }

        [Fact]
        public void CargaSeccionesBloquesYArticulos()
        {
            var secciones = Secciones();
            // Sections whose reference starts with "@" are left out of the check. Of the remaining
            // sections, BAS comes first and ALT second, in file order.
            Assert.Equal(new[] { "BAS", "ALT" }, secciones.Where(s => !s.Referencia.StartsWith("@")).Select(s => s.Codigo));
            Assert.Equal(new[] { "BAJ", "BAJ2" }, secciones[0].Bloques.Select(b => b.Codigo));
            Assert.Equal(new[] { "B60", "B45" }, secciones[0].Bloques[0].Articulos.Select(a => a.Referencia));
            Articulo a40 = secciones[1].Bloques[0].Articulos[0];
            // The three sizes come back in the order width, depth and height: 400, 330 and 700.
            Assert.Equal(new[] { 400, 330, 700 }, new[] { a40.Ancho, a40.Profundidad, a40.Altura });

            var articulo = new Articulo(new TablaArticulos(_Appli, _Fichero, ""));
            // B90 belongs to BAJ2, the second block of section BAS, and reads back with code "12".
            articulo.ReadByName("B90");
            Assert.Equal("12", articulo.Codigo);
            Assert.Equal("BAJ2", articulo.BloquePadre.Codigo);

            // The blocks of every section, and the articles of the section last loaded.
            var bloques = new TablaBloques(_Appli, _Fichero, "");
            bloques.Carga();
            // Carga loads the blocks of all sections in one list: BAS's two blocks, then ALT's,
            // then N__B.
            Assert.Equal(new[] { "BAJ", "BAJ2", "ALT", "N__B" }, bloques.Take(4).Select(b => b.Codigo));
            bloques.LoadByRank(0);
            // Rank 0 is BAS, so its blocks give B60 and B45 from BAJ plus B90 from BAJ2, which
            // makes 3.
            Assert.Equal(3, bloques.ListadoArticulos.Count);
            bloques.LoadByRank(1);
            Assert.Equal(new[] { "A40" }, bloques.ListadoArticulos.Select(a => a.Referencia));

            // A reference in two sections belongs to the first.
            CambiaCatalogo(c => c.Replace("row\tA40\tI\t400", "row\tB60\tI\t400"));
            // The replacement renames ALT's A40 row to B60, so B60 appears in both BAS and ALT,
            // and the lookup returns BAS.
            Assert.Equal("BAS", Secciones().RecuperaSeccionPorReferencia("B60").Codigo);
        }

        [Fact]
        public void LeePreciosPorGrupo()
        {
            Articulo b60 = Secciones(true)[0].Bloques[0].Articulos[0];
            var grupos = b60.ArticuloPrecio.ListaArticuloPrecioGrupo;
            Assert.Equal(new[] { "Grupo 1", "Grupo 2", "Grupo 3" }, grupos.Select(g => g.ColumnTitle));
            // Prices come back as text, one for each group column, in column order.
            Assert.Equal(new[] { "150.5", "160", "172" }, grupos.Select(g => g.Price));
            // Index 1 of the article's reference list holds "P60".
            Assert.Equal("P60", b60.ReferenciasList[1]);
        }

        [Fact]
        public void EscribeBorraYGuarda()
        {
            var secciones = Secciones();
            secciones.AddWrite("COL", "Columnas", 0, 0, -1);
            Assert.True(secciones[0].Bloques[0].Articulos[0].WriteAncho(610, -1, 0));
            // A line past the end of the cluster is not written.
            Assert.False(secciones[0].Bloques[0].Articulos[0].WriteAncho(610, 0, 9));
            // A section written by its reference updates its line.
            secciones.AddWrite("BAS", "Bajos", 3, 0, 0);
            var articulo = new Articulo(new TablaArticulos(_Appli, _Fichero, "")) { Rank = -1, Line = -1 };
            Assert.Equal(0, articulo.DeleteLine(-1, -1));
            // B90 is in the second cluster of the articles.
            Assert.Equal(1, articulo.DeleteLineByReference("B90"));
            // Save writes every change above to the file. Reopening the file below shows which
            // ones were kept.
            Assert.True(articulo.Save());

            Assert.True(_Appli.Catalog.FileLoad(_Fichero, ""));
            Assert.Equal("BAS\tBajos\t3", _Appli.Catalog.TableGetLine(CatalogEnum.TableId.T_GROUPS, -1, 0));
            Assert.Equal("COL\tColumnas\t0", _Appli.Catalog.TableGetLine(CatalogEnum.TableId.T_GROUPS, -1, 7));
            Assert.Equal(8, _Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.T_GROUPS));
            // Column 2 of the first article line holds the width written earlier: 610.
            Assert.Equal("610", _Appli.Catalog.TableGetLineInfo(CatalogEnum.TableId.Article, -1, 0, 2));
            // After reopening, B90 is no longer found, because its deletion was saved.
            Assert.Equal(-1, _Appli.Catalog.TableGetLineRankFromName(CatalogEnum.TableId.Article, -1, 0, "B90"));
        }

        [Fact]
        public void ModelosConSusAcabadosTiposYPerfiles()
        {
            var modelos = new TablaModelos(_Appli, _Fichero, "");
            modelos.Carga(true);
            Modelo alba = modelos.First(m => m.Codigo == "ALB");
            // Each finish is shown as code and reference. ALB has two finishes, one finish type
            // and one 2D profile.
            Assert.Equal(new[] { "F01 Blanco", "F02 Roble" }, modelos.AcabadosModelo(alba.Rank).Select(a => a.Codigo + " " + a.Referencia));
            Assert.Single(modelos.TiposAcabadosModelo(alba.Rank));
            Assert.Single(alba.Entidades2D);
            Assert.Equal(2, alba.AcabadosModelo.Count);

            var tipos = new TablaModelosTipoAcabado(_Appli, _Fichero, "");
            tipos.Carga(-1, 0);
            // Carga(-1, 0) loads both finish-type lines, ranks 0 and 1.
            Assert.Equal(new[] { 0, 1 }, tipos.Select(t => t.Rank));

            // A model written by its reference updates its line.
            modelos.AddWriteByReferencia("ALB", 1, "Alba", "", "Lacado mate", 1, "0");
            Assert.Equal(new[] { "ALB", "NOR" }, Enumerable.Range(0, 2).Select(l => _Appli.Catalog.TableGetLineInfo(CatalogEnum.TableId.MODELO, -1, l, 0)));
            Assert.Equal(2, _Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.MODELO));
            modelos.AddWriteByReferencia("NOR", 1, "Nórdico", "", "Roble", 1, "0");
            Assert.Equal("Roble", _Appli.Catalog.TableGetLineInfo(CatalogEnum.TableId.MODELO, -1, 1, 4));
            Assert.Equal(2, _Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.MODELO));
            // A 2D profile found past the line the search starts at is written at its own line.
            Assert.True(new Entidad2D("ZOC2", 175, 20, 0, 0, 0, 0, 0, 0, 0, 0, 0, new TablaEntidades2D(_Appli, _Fichero, "")).WriteByReferencia(0, 0));
            Assert.Equal("ZOC1", _Appli.Catalog.TableGetLineInfo(CatalogEnum.TableId.TableIdEntity2d, 0, 0, 0));
            // A finish found at the first line is written there, not inserted again.
            Assert.True(modelos.AcabadosModelo(alba.Rank)[0].WriteByReferencia(0, 0));
            Assert.Equal(2, _Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.MODELO_ACABADO, 0));

            // A model with two reference lines: the next model keeps its finishes.
            CambiaCatalogo(c => c.Replace("table\tMODELO_REFERENCIA\t0\t0\ncluster\nrow\tALB", "table\tMODELO_REFERENCIA\t0\t0\ncluster\nrow\tALB\nrow\tALB2"));
            modelos = new TablaModelos(_Appli, _Fichero, "");
            modelos.Carga(true);
            // The extra ALB2 reference row does not shift the finishes, so NOR still gets F03
            // alone.
            Assert.Equal(new[] { "F03" }, modelos.First(m => m.Codigo == "NOR").AcabadosModelo.Select(a => a.Codigo));

            // A model written at a rank goes to that rank.
            CambiaCatalogo(c => c.Replace("table\tMODELO\t2\t0\nrow\tALB", "table\tMODELO\t2\t0\ncluster\nrow\tALB").Replace("\nrow\tNOR\t1", "\ncluster\nrow\tNOR\t1"));
            new TablaModelos(_Appli, _Fichero, "").AddWrite("NOR", 1, "Nórdico", "", "Roble", 1, "0", 1, 0);
            // The replacements put each model in a cluster of its own. NOR is written at rank 1,
            // so the line in cluster 0 keeps ALB's fields unchanged.
            Assert.Equal("ALB\t1\tAlba\tLacado", _Appli.Catalog.TableGetLine(CatalogEnum.TableId.MODELO, 0, 0));
        }

        [Fact]
        public void FamiliasConSusTiposDeAcabadoYAcabados()
        {
            var familias = new TablaFamilias(_Appli, _Fichero, "");
            familias.Carga();
            Familia familia = familias.Single();
            // The family's two finish types load in file order, and the first one holds finish
            // F01.
            Assert.Equal(new[] { "Frente liso", "Tirador" }, familia.TiposAcabado.Select(t => t.Referencia));
            Assert.Equal("F01", familia.TiposAcabado[0].FamiliaAcabados[0].Codigo);

            familia.TiposAcabado[1].Referencia = "Tirador gola";
            familias.WriteAll();
            Assert.Equal("Tirador gola", _Appli.Catalog.TableGetLineInfo(CatalogEnum.TableId.FAMILIA_TIPO_ACABADO, -1, 1, 1));
            // Saves and reopens so that the writes that follow start from the saved file.
            Assert.True(_Appli.Catalog.FileSave(_Fichero) && _Appli.Catalog.FileLoad(_Fichero, ""));
            familias.AddWriteByReferencia("FAM1", "Frentes", 2);
            // The family table still holds a single line, FAM1, so writing by that reference adds
            // no line.
            Assert.Equal(new[] { "FAM1" }, Enumerable.Range(0, _Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.Familias))
                .Select(l => _Appli.Catalog.TableGetLineInfo(CatalogEnum.TableId.Familias, -1, l, 0)));

            var tiposAcabado = new TablaFamiliaTiposAcabado(_Appli, _Fichero, "");
            tiposAcabado.CargaTiposAcabados(-1, 0);
            Assert.Equal(2, tiposAcabado.Count);
            // The delete returns 1 and leaves the family table empty.
            Assert.Equal(1, familia.Delete(-1, 0));
            Assert.Equal(0, _Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.Familias));

            // Each finish type loads its own finishes when the first one has two.
            CambiaCatalogo(c => c.Replace("Frente liso\t1\t1\t0\tF\t1", "Frente liso\t1\t1\t0\tF\t2")
                .Replace("\ncluster\nrow\tFAM1\tT01", "\nrow\tFAM1\tF02\tF02\tRoble\ncluster\nrow\tFAM1\tT01"));
            familias = new TablaFamilias(_Appli, _Fichero, "");
            familias.Carga();
            tiposAcabado = new TablaFamiliaTiposAcabado(_Appli, _Fichero, "");
            tiposAcabado.CargaTiposAcabados(-1, 0);
            foreach (var tipos in new[] { familias.Single().TiposAcabado, tiposAcabado })
                Assert.Equal(new[] { "F01 F02", "T01" }, tipos.Select(t => string.Join(" ", t.FamiliaAcabados.Select(a => a.Codigo))));
        }

        [Fact]
        public void Entidades3DConPrimitivasYTexturas()
        {
            var entidades = new TablaEntidades3D(_Appli, _Fichero, "");
            entidades.Carga(true);
            // The first entity has one primitive and the second has two. The texture table built
            // with true loads TEX1 and TEX2.
            Assert.Equal(new[] { 1, 2 }, entidades.Select(e => e.Primitivas3D.Count));
            Assert.Equal(new[] { "TEX1", "TEX2" }, new TablaTexturas(_Appli, _Fichero, "", true).Select(t => t.Referencia));

            // A primitive is written whole, also when the catalogue has the 3D calls line.
            Primitiva3D caja = entidades[0].Primitivas3D[0];
            caja.SentidoTransmitido = "D";
            Assert.True(caja.Write(0, 0));
            Assert.Equal("D", _Appli.Catalog.TableGetLineInfo(CatalogEnum.TableId.T_3DCODES, 0, 0, 8));
            int linea = _Appli.Catalog.TableAddLines(CatalogEnum.TableId.TableIdEntity3d, 0, 1);
            _Appli.Catalog.TableSetLineInfo(CatalogEnum.TableId.TableIdEntity3d, 0, linea, 0, "_3DPRIMCODES");
            Assert.True(caja.Write(0, 0));
            // After a "_3DPRIMCODES" line is added to the entity table, the same write still puts
            // the code BOX in column 0.
            Assert.Equal("BOX", _Appli.Catalog.TableGetLineInfo(CatalogEnum.TableId.T_3DCODES, 0, 0, 0));

            // A new entity goes to a line of its own.
            entidades.AddWrite("ZOCALO", 100, 20, 150, 0, 0, 0, 0, 0, 0, 0, 0, 4, 0);
            // The entity's line begins with its reference and its first three sizes, in the order
            // given.
            Assert.StartsWith("ZOCALO\t100\t20\t150", _Appli.Catalog.TableGetLine(CatalogEnum.TableId.TableIdEntity3d, -1, 3));

            // With one primitive an entity, a new entity's primitive goes to its own cluster,
            // appended or inserted before another entity.
            CambiaCatalogo(c => c.Replace("row\tCYL\t20\t20\t100\n", ""));
            entidades = new TablaEntidades3D(_Appli, _Fichero, "");
            entidades.Carga(true);
            var esfera = new TablaPrimitivas3D(_Appli.Catalog);
            esfera.Add("SPH", "", "", "", 0, 0, 0, "", "", "", 0, 0, "", "", "");
            // The replacement drops the CYL row, so every entity has one primitive. Each new
            // entity gets the SPH primitive from this one-row table.
            entidades.AddWrite("ZOC", 100, 20, 150, 0, 0, 0, 0, 0, 0, 0, 0, 2, 0, esfera);
            entidades.AddWrite("TAPA", 600, 20, 20, 0, 0, 0, 0, 0, 0, 0, 0, 1, 0, esfera);
            entidades = new TablaEntidades3D(_Appli, _Fichero, "");
            entidades.Carga(true);
            // ZOC at position 2 goes after the two existing entities, and TAPA at position 1 goes
            // before PUERTA. The order is therefore CAJON, TAPA, PUERTA, ZOC, each entity with its
            // own primitive.
            Assert.Equal(new[] { "CAJON BOX", "TAPA SPH", "PUERTA BOX", "ZOC SPH" },
                entidades.Select(e => e.Referencia + " " + string.Join(" ", e.Primitivas3D.Select(p => p.Codigo))));
        }

        [Fact]
        public void TraduceLasDescripcionesConLaTabla()
        {
            var dico = new MelbeRo.MobiScriptHelper.Dico(_Appli, new TablaArticulos(_Appli, _Fichero, ""), "EN", _Fichero,
                Path.Combine(Path.GetTempPath(), "dico.log"), Path.Combine("data", "traducciones.txt"), new List<string>());
            // The languages are read from data/traducciones.txt: EN and FR.
            Assert.Equal(new[] { "EN", "FR" }, dico.TablaTraduccion.Idiomas);
            Assert.False(new TablaTraduccion("", _Appli.Catalog).ComprobarIdiomaTraduccion("EN"));
            dico.Traducir(1);
            _Appli.Catalog.FileLoad(_Fichero, "");
            // The catalogue is reopened from the file before the lookup. The Spanish description
            // then maps to its English text.
            Assert.Equal("Base unit", _Appli.Catalog.DicoGetStringFromKey("Mueble bajo de una puerta", "EN"));
            // A language the table lacks gets no texts.
            new MelbeRo.MobiScriptHelper.Dico(_Appli, new TablaArticulos(_Appli, _Fichero, ""), "DE", _Fichero,
                Path.Combine(Path.GetTempPath(), "dico.log"), Path.Combine("data", "traducciones.txt"), new List<string>()).Traducir(1);
            _Appli.Catalog.FileLoad(_Fichero, "");
            Assert.Equal("", _Appli.Catalog.DicoGetStringFromKey("Mueble bajo de una puerta", "DE"));
        }

        [Fact]
        public void BloquesDeUnTipoDeEspecial()
        {
            var bloque = new Bloque("NL_BAJ", "", "", 1, "0", 0, "0", "", "", new TablaBloques(_Appli, _Fichero, ""));
            // "N" is only a prefix of "NL_BAJ" and yet it does not match, while "NL" does.
            // "NLRBAJ" matches "NLR".
            Assert.True(bloque.BloqueCheckTipoEspecial("NL"));
            Assert.False(bloque.BloqueCheckTipoEspecial("N"));
            bloque.Codigo = "NLRBAJ";
            Assert.True(bloque.BloqueCheckTipoEspecial("NLR"));
        }
    }

    /// <summary>
    /// Tests for the script parser, the MySplit string extension and the Log constructor.
    /// </summary>
    public class UtilidadesTests
    {
        [Fact]
        public void ParseaYEditaElScript()
        {
            var script = new ScriptParser("BAJ(W=600,P=580) &ZOC");
            Assert.Equal("BAJ(W=600,P=580)", script.Principal);
            // Elements are split at spaces outside parentheses. The first element is also the
            // Principal.
            Assert.Equal(new[] { "BAJ(W=600,P=580)", "&ZOC" }, script.ScriptElems.Select(e => e.Script));
            // AddParam adds the pair inside the Principal's parentheses and returns the whole
            // script.
            Assert.Equal("BAJ(W=600,P=580,H=720) &ZOC", script.AddParam("H", "720"));

            // A block split in its last two words, and one in three.
            Assert.Equal(new[] { "ALT", "&ZOC(A=1, B=2)" }, new ScriptParser("ALT &ZOC(A=1, B=2)").ScriptElems.Select(e => e.Elem));
            var tres = new ScriptParser("BAJ(W=600, P=580, H=720) &ZOC");
            // ModifiedScript drops the spaces after the commas in the Principal. The element after
            // it stays as written.
            Assert.Equal("BAJ(W=600,P=580,H=720) &ZOC", tres.ModifiedScript);
            Assert.Equal("580", tres.RecuperaValorParametroDePrincipal("P"));
            // The stretch box is put in front with the Principal's parameters, and the original
            // spacing is kept.
            Assert.Equal("CAJ(W=600, P=580, H=720) BAJ(W=600, P=580, H=720) &ZOC", tres.ScriptConCajaEstiramiento("CAJ"));
        }

        [Fact]
        public void EstablecerUnaVariableAusenteDejaElScript()
        {
            var script = new ScriptParser("BAJ(W=600)");
            // FONDO is not in the script, so the script comes back unchanged.
            Assert.Equal("BAJ(W=600) @VAR(\"ANCHO\"=\"600\")", script.EstablecerValorVariable("BAJ(W=600) @VAR(\"ANCHO\"=\"600\")", "FONDO", "580"));
            // A value at the very end of the script.
            Assert.Equal("600", script.RecuperarValorVariable("BAJ @VAR(\"ANCHO\"=600", "ANCHO"));
            Assert.Equal("BAJ @VAR(\"ANCHO\"=650", script.EstablecerValorVariable("BAJ @VAR(\"ANCHO\"=600", "ANCHO", "650"));
        }

        [Fact]
        public void MySplitConIndiceFueraDeRango()
        {
            // The text is split at ';'. Index 1 gives "b", and index 2 or -1 gives "" instead of
            // throwing.
            Assert.Equal("b", "a;b".MySplit(1));
            Assert.Equal("", "a;b".MySplit(2));
            Assert.Equal("", "a;b".MySplit(-1));
        }

        [Fact]
        public void LogSinFichero()
        {
            // The test passes if building a Log with an empty path throws nothing.
            new Log("");
        }
    }
}
