/*
 * Tests that load a scene XML file copied into a fresh temporary directory and check what `Scene`
 * reads from it. The tests cover its client, headings, items, sub-items, volumes and suppliers,
 * and how it wraps descriptions in CDATA. Some tests patch or replace the copied file before
 * loading it. Further tests cover `SupplierXmlHelper` and `SiteXmlHelper` lookups.
 */
using System.IO;
using System.Linq;
using QuaneRix;
using QuaneRix.Utilities;
using Xunit;

namespace QuaneRix.Tests
{
    public class SceneTests
    {
        /// <summary>
        /// Copies every file in the relative "data" directory into a new random temp directory and
        /// returns the path of the requested name there. The file need not exist, since some tests
        /// write it themselves. Each call gets its own directory, so rewriting a copy never touches
        /// the source data or another test.
        /// </summary>
        internal static string CopiaDatos(string fichero)
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            foreach (string f in Directory.GetFiles("data"))
                File.Copy(f, Path.Combine(dir, Path.GetFileName(f)));
            return Path.Combine(dir, fichero);
        }

        [Fact]
        public void LeeCabeceraClienteHeadingsYArbol()
        {
            var escena = new Scene(0, CopiaDatos("scene.xml"));

            Assert.Equal("García- cocina", escena.Nombre);
            Assert.Equal("examples/data/setup.xml", escena.SetupFullFileName);
            Assert.Equal(21, escena.Iva);
            Assert.Equal("Ana", escena.Cliente.Nombre);
            Assert.Equal("García López", escena.Cliente.Apellidos);
            Assert.Equal("V01", escena.Cliente.CodigoComercial);
            Assert.Equal("45001", escena.Cliente.DireccionEntrega.CodigoPostal);
            Assert.Equal("Toledo", escena.Cliente.DireccionEntrega.Ciudad);
            Assert.Equal(new[] { "0", "3", "6" }, escena.Headings.Select(h => h.TopicCode));
            Assert.Equal(new System.DateTime(2026, 4, 17), escena.Heading.DeliveryDate);
            Assert.Equal(new[] { "cocina.cat", "electro.cat" }, escena.ProveedoresEnEscena);

            // The first item is the one that carries the recess sub-item checked below.
            Item bajo = escena.Articulos.First();
            Assert.Equal(new[] { "1", "3", "4", "5" }, escena.Articulos.Select(a => a.ItemId));
            Assert.Equal(200, bajo.PrecioVentaSinIva);
            // 217.8 equals 180 plus the scene's 21% VAT, so the discount takes the 200 sale price
            // down to 180 before VAT.
            Assert.Equal(217.8, bajo.PrecioVentaConIvaConDescuento);
            Assert.Equal("cocina.cat", bajo.CatalogFileName);
            Item cajeo = Assert.Single(bajo.SubItems);
            Assert.Equal("CAJ", cajeo.BlockCode);
            Assert.Equal(100, cajeo.Ancho);
            // A finish that differs from the parent's finish of the same type marks the model.
            Assert.True(cajeo.ModeloDistintoDelPadre);
            // A price of -123 keeps its value through cultureNumberFormat.
            Assert.Equal(-123, escena.Articulos[1].PurchasePrice);
            // Sum of each cabinet's three measures multiplied together: two cabinets of 600, 560
            // and 720, plus one of 400, 330 and 700.
            Assert.Equal(600 * 560 * 720 * 2 + 400 * 330 * 700, escena.MueblesVolumen);
            // Only appliances count here, and a single one of 595, 550 and 595 is expected.
            Assert.Equal(595 * 550 * 595, escena.ElectroVolumen);
        }

        [Fact]
        public void SubItemDeOtroModeloYMedidasConDecimalesEnOtraCultura()
        {
            // The recess has the parent's finish but another model; the cabinet is 600.5 wide.
            string ruta = CopiaDatos("scene.xml");
            // Replace does nothing when the text is absent, so these patches depend on the exact
            // text of scene.xml, including the indentation of the Model line.
            File.WriteAllText(ruta, File.ReadAllText(ruta).Replace("<Dx>600</Dx>", "<Dx>600.5</Dx>")
                .Replace("<Code>F02</Code><Name>Roble</Name>", "<Code>F01</Code><Name>Blanco</Name>")
                .Replace("              <Model Code=\"ALB\" PriceColumn=\"2\" Name=\"Alba\"/>", "              <Model Code=\"NOR\" PriceColumn=\"2\" Name=\"Nórdico\"/>"));
            var cultura = System.Threading.Thread.CurrentThread.CurrentCulture;
            // Spanish formatting uses a comma as the decimal separator, so reading 600.5 checks
            // that parsing does not follow the thread culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("es-ES");
            try
            {
                var escena = new Scene(0, ruta);
                Assert.Equal(600.5, escena.Articulos.First().Ancho);
                Assert.True(escena.Articulos.First().SubItems.Single().ModeloDistintoDelPadre);
            }
            finally
            {
                // Restores the culture even when an assertion fails, so later tests on this thread
                // keep their settings.
                System.Threading.Thread.CurrentThread.CurrentCulture = cultura;
            }
        }

        [Fact]
        public void SubItemHeredaProveedorDelPadre()
        {
            var escena = new Scene(0, CopiaDatos("scene.xml"));
            Item cajeo = escena.Articulos.First().SubItems.First();

            // The sub-item takes its supplier id and name from its parent item.
            Assert.Equal("S1", cajeo.SupplierId);
            Assert.Equal("Muebles Norte", cajeo.SupplierName);
            // Proveedor keeps the item's own (absent) node.
            Assert.Equal("", cajeo.Proveedor);
        }

        [Fact]
        public void NodosAusentesDanCadenaVaciaYAcabadoVacio()
        {
            string ruta = CopiaDatos("minima.xml");
            // A minimal scene with no client, VAT, comment, block code, finishes or sub-items, to
            // check the defaults for missing nodes.
            File.WriteAllText(ruta, "<Scene Name=\"M\"><Headings><Heading Name=\"H\" TopicCode=\"0\"><Items>" +
                "<Item Reference=\"R\"><ItemId>7</ItemId></Item></Items></Heading></Headings></Scene>");
            var escena = new Scene(0, ruta);

            Assert.Equal("", escena.Comment);
            Assert.Equal("", escena.Cliente.Nombre);
            Assert.Equal(0, escena.Iva);
            Item item = escena.Articulos.Single();
            Assert.Equal("", item.BlockCode);
            // Asking for a finish type that is absent still returns an object, whose code is null.
            Assert.Null(item.AcabadoPorTipo("8").Codigo);
            Assert.Empty(item.SubItems);
        }

        [Fact]
        public void DescripcionesSeEnvuelvenEnCdataUnaVez()
        {
            string ruta = CopiaDatos("cdata.xml");
            // The description holds a raw ampersand and angle brackets, which are not well-formed
            // XML, yet Scene must still read it.
            File.WriteAllText(ruta, "<Scene Name=\"C\"><Headings><Heading Name=\"H\" TopicCode=\"0\"><Items><Item Reference=\"R\">" +
                "<ItemId>1</ItemId><FirstObjectDesciption>Puerta & cajón <2></FirstObjectDesciption></Item></Items></Heading></Headings></Scene>");

            var escena = new Scene(0, ruta);
            Assert.Equal("Puerta & cajón <2>", escena.Articulos.Single().FirstObjectDesciption);

            string texto = File.ReadAllText(ruta);
            // Loading the scene rewrites the file with the description inside CDATA.
            Assert.Contains("<FirstObjectDesciption><![CDATA[Puerta", texto);
            // A second load must leave the file byte for byte unchanged, so an already wrapped
            // description is not wrapped again.
            new Scene(0, ruta);
            Assert.Equal(texto, File.ReadAllText(ruta));
        }

        [Fact]
        public void ProveedoresDeLaEscena()
        {
            string ruta = CopiaDatos("scene.xml");
            var escena = new Scene(0, ruta);
            // Reads the suppliers file from the same temp directory as the scene copy.
            var proveedores = new SupplierXmlHelper(Path.Combine(Path.GetDirectoryName(ruta), "suppliers.xml")).Proveedores;

            Assert.Equal(2, proveedores.Count);
            Assert.Equal("Vitoria", proveedores[0].Direccion.Ciudad);
            Supplier enEscena = Assert.Single(escena.RecuperarProveedoresEnEscena(proveedores));
            Assert.Equal("S1", enEscena.Identificador);
            // One entry for every catalogue of the supplier that the scene uses.
            Assert.Equal(2, escena.RecuperarProveedoresEnEscenaPorPvSup(proveedores).Count);
            // Checks reference identity: the general supplier for the second heading is the very
            // object from the list passed in.
            Assert.Same(proveedores[0], escena.RecuperarProveedorGeneral(proveedores, escena.Headings[1]));
        }

        /// <summary>
        /// Keeping this call out of line leaves the helper objects unreachable once it returns, so
        /// the collection below can reclaim them.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static System.Tuple<System.Collections.Generic.List<Supplier>, System.Collections.Generic.List<Site>> ListasDeAyudantesSueltos()
        {
            return System.Tuple.Create(new SupplierXmlHelper(CopiaDatos("suppliers.xml")).Proveedores, new SiteXmlHelper(CopiaDatos("setup.xml")).Almacenes);
        }

        [Fact]
        public void LasListasSiguenTrasSoltarSuAyudante()
        {
            var listas = ListasDeAyudantesSueltos();
            // Forces a collection and runs pending finalizers before the lists are read, to show
            // they stay usable once their helpers are gone.
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            Assert.Equal(2, listas.Item1.Count);
            Assert.NotEmpty(listas.Item2);
        }

        [Fact]
        public void AlmacenesYVendedores()
        {
            var sitios = new SiteXmlHelper(CopiaDatos("setup.xml"));

            // The seller's warehouse code leads to the site record, whose postal and delivery
            // addresses are checked separately.
            Seller vendedor = sitios.RecuperarVendedor("V01");
            Assert.Equal("Luis", vendedor.Nombre);
            Site almacen = sitios.RecuperarAlmacen(vendedor.CodigoAlmacen);
            Assert.Equal("Cocinas Centro", almacen.Empresa);
            Assert.Equal("España", almacen.Direccion.Pais);
            Assert.Equal("Sr.", almacen.DireccionEntrega.TitleId);
            Assert.Equal("Alcobendas", almacen.DireccionEntrega.Ciudad);
            // Unknown codes give null rather than throwing.
            Assert.Null(sitios.RecuperarAlmacen("1"));
            Assert.Null(sitios.RecuperarVendedor("X"));
        }
    }
}
