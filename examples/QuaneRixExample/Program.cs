// Example of the QuaneRix library: reads the sample scene (examples/data, or the folder given as
// the first argument), the setup and suppliers files it names and an ini file, and prints what it
// found. Run from the repository's root, where the scene's file names lead.
using System;
using System.IO;
using QuaneRix;
using QuaneRix.Utilities;

class Program
{
    static void Main(string[] args)
    {
        // With no argument the data folder is taken relative to the working directory.
        string datos = args.Length > 0 ? args[0] : Path.Combine("examples", "data");
        var escena = new Scene(0, Path.Combine(datos, "scene.xml"));
        Console.WriteLine("Escena: {0} (IVA {1}, vendedor {2})", escena.Nombre, escena.Iva, escena.CodigoVendedor);
        Console.WriteLine("Cliente: {0} {1}, {2} {3}; entrega {4} {5}", escena.Cliente.Nombre, escena.Cliente.Apellidos,
            escena.Cliente.CodigoPostal, escena.Cliente.Ciudad, escena.Cliente.DireccionEntrega.CodigoPostal, escena.Cliente.DireccionEntrega.Ciudad);
        foreach (Heading heading in escena.Headings)
        {
            Console.WriteLine("Heading {0} (topic {1}, catálogo {2})", heading.NombreModelo, heading.TopicCode, heading.FicheroCatalogo);
            foreach (Item item in heading.Articulos)
                Imprime(item, "  ");
        }
        Console.WriteLine("Volumen muebles {0}, electro {1}", escena.MueblesVolumen, escena.ElectroVolumen);

        // The seller must be looked up first, because the warehouse is then found by the warehouse
        // code that the seller carries.
        var sitios = new SiteXmlHelper(escena.SetupFullFileName);
        Seller vendedor = sitios.RecuperarVendedor(escena.CodigoVendedor);
        Site almacen = sitios.RecuperarAlmacen(vendedor.CodigoAlmacen);
        Console.WriteLine("Vendedor: {0} {1}; almacén {2}, {3}", vendedor.Nombre, vendedor.Apellidos, almacen.Empresa, almacen.Direccion.Ciudad);

        // The full list read from the suppliers file the scene names is handed to the scene, and
        // what it returns is printed.
        var proveedores = new SupplierXmlHelper(escena.RutaSuppliersFullFileName);
        foreach (Supplier proveedor in escena.RecuperarProveedoresEnEscena(proveedores.Proveedores))
            Console.WriteLine("Proveedor en escena: {0} {1} ({2})", proveedor.Identificador, proveedor.Nombre, string.Join(", ", proveedor.Catalogos));

        // The ini file comes from the data folder itself, not from a path the scene gives.
        var ini = new QuaneRix.Application.IniConfig(Path.Combine(datos, "PluginConfig.ini"));
        Console.WriteLine("Ini: Idioma={0}, Ruta Imagenes={1}", ini.GetConfigValue("Idioma"), ini.GetConfigValue("Ruta Imagenes"));
        Console.WriteLine("Catálogos: {0}", new QuaneRix.Application.Environment().CatalogsDir);
        // With decimal "," and group ".", the text becomes "-123456,5" and then "-.123.456,5". The
        // mark after the sign is then removed, giving "-123.456,5". With decimal "." and group
        // ",", it gives "-123,456.5".
        Console.WriteLine("Número: {0}", "-123456.5".cultureNumberFormat());
    }

    /// <summary>
    /// Prints the item, then its sub-items recursively. Each level is indented two spaces more than
    /// its parent.
    /// </summary>
    static void Imprime(Item item, string sangria)
    {
        Console.WriteLine("{0}{1} {2} {3}x{4}x{5} x{6} proveedor {7}", sangria, item.ItemId, item.Referencia,
            item.Ancho, item.Fondo, item.Alto, item.Cantidad, item.SupplierId);
        foreach (Item sub in item.SubItems)
            Imprime(sub, sangria + "  ");
    }
}
