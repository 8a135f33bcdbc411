// Example of the MelbeRo library over the host SDK stand-in: runs each of its jobs on a copy of
// the sample catalogue (examples/data/cocina.cat, or the file given) and prints what came back.
using System;
using System.IO;
using System.Linq;
using KD.SDK;
using MelbeRo.MobiScriptHelper;
using MelbeRo.Utils;

class Program
{
    static void Main(string[] args)
    {
        string origen = args.Length > 0 ? args[0] : Path.Combine("examples", "data", "cocina.cat");
        string fichero = Path.Combine(Path.GetTempPath(), "cocina-ejemplo.cat");
        File.Copy(origen, fichero, true);
        var appli = new Appli();

        // Secciones, bloques y artículos; un artículo por su referencia y su bloque
        var secciones = new TablaSecciones(appli, fichero, "");
        secciones.LoadSecciones(true);
        foreach (Seccion seccion in secciones)
        {
            Console.WriteLine("Sección {0} {1}", seccion.Codigo, seccion.Referencia);
            foreach (Bloque bloque in seccion.Bloques)
                Console.WriteLine("  Bloque {0} ({1}): {2}", bloque.Codigo, bloque.DescripcionCorta,
                    string.Join(", ", bloque.Articulos.Select(a => a.Referencia + " " + a.Ancho + "x" + a.Profundidad + "x" + a.Altura)));
        }
        var articulo = new Articulo(new TablaArticulos(appli, fichero, ""));
        articulo.ReadByName("B90");
        Console.WriteLine("Artículo B90: código {0}, bloque {1}", articulo.Codigo, articulo.BloquePadre.Codigo);

        // Precios y grupos de precio
        Articulo b60 = secciones[0].Bloques[0].Articulos[0];
        Console.WriteLine("Precios de {0}: {1}", b60.Referencia,
            string.Join(", ", b60.ArticuloPrecio.ListaArticuloPrecioGrupo.Select(g => g.ColumnTitle + "=" + g.Price)));

        // Escribir filas, borrar y guardar
        secciones.AddWrite("COL", "Columnas", 0, 0, -1);
        secciones[0].Bloques[0].Articulos[0].WriteAncho(610, -1, 0);
        new Articulo(new TablaArticulos(appli, fichero, "")).DeleteLineByReference("B45");
        Console.WriteLine("Guardado: {0}", articulo.Save());
        appli.Catalog.FileLoad(fichero, "");
        Console.WriteLine("Secciones tras guardar: {0}; artículos: {1}", appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.T_GROUPS),
            appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.Article));

        // Modelos, acabados de modelo, tipos de acabado y perfiles 2D
        var modelos = new TablaModelos(appli, fichero, "");
        modelos.Carga(true);
        foreach (Modelo modelo in modelos)
        {
            Console.WriteLine("Modelo {0} {1}: acabados {2}; perfiles 2D {3}", modelo.Codigo, modelo.Referencia,
                string.Join(", ", modelos.AcabadosModelo(modelo.Rank).Select(a => a.Codigo + " " + a.Referencia)), modelo.Entidades2D.Count);
        }

        // Familias, sus tipos de acabado y sus acabados
        var familias = new TablaFamilias(appli, fichero, "");
        familias.Carga();
        foreach (Familia familia in familias)
            Console.WriteLine("Familia {0}: {1}", familia.Codigo,
                string.Join(", ", familia.TiposAcabado.Select(t => t.Referencia + " (" + string.Join(" ", t.FamiliaAcabados.Select(a => a.Codigo)) + ")")));

        // Entidades 3D y primitivas; materiales y texturas
        var entidades = new TablaEntidades3D(appli, fichero, "");
        entidades.Carga(true);
        foreach (Entidad3D entidad in entidades)
            Console.WriteLine("Entidad 3D {0}: {1} primitivas", entidad.Referencia, entidad.Primitivas3D.Count);
        var texturas = new TablaTexturas(appli, fichero, "", true);
        Console.WriteLine("Texturas: {0}", string.Join(", ", texturas.Select(t => t.Referencia)));

        // Traducción de las descripciones de los bloques
        appli.Catalog.FileLoad(fichero, "");
        var dico = new MelbeRo.MobiScriptHelper.Dico(appli, new TablaArticulos(appli, fichero, ""), "EN", fichero, Path.Combine(Path.GetTempPath(), "dico.log"),
            Path.Combine(Path.GetDirectoryName(origen), "traducciones.txt"), new System.Collections.Generic.List<string>());
        dico.Traducir(1);
        Console.WriteLine("En EN: {0} / {1}", appli.Catalog.DicoGetStringFromKey("Mueble bajo de una puerta", "EN"),
            appli.Catalog.DicoGetStringFromKey("Bajo puerta", "EN"));

        // Scripts
        var script = new ScriptParser("BAJ(W=600,P=580) &ZOC");
        Console.WriteLine("Script: principal {0}, elementos {1}", script.Principal, string.Join(" ", script.ScriptElems.Select(e => e.Script)));
        Console.WriteLine("Con H=720: {0}", script.AddParam("H", "720"));
    }
}
