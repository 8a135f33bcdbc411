using KD.SDK;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// Las tablas del catálogo que recorren bloques y artículos, con el TableId de cada una.
    /// </summary>
    public enum Tabla
    {
        Secciones = CatalogEnum.TableId.T_GROUPS,
        Bloques = CatalogEnum.TableId.eTId_Blocs,
        Articulos = CatalogEnum.TableId.Article,
        Referencias = CatalogEnum.TableId.T_DOORS,
        // Las líneas de precios van a la par de las de artículos.
        Precios = CatalogEnum.TableId.TUNOPRECIO
    }

    /// <summary>
    /// Columnas de la tabla de bloques.
    /// </summary>
    public enum TablaBloquesCol
    {
        Articulos = 3
    }

    /// <summary>
    /// Columnas de la tabla de artículos.
    /// </summary>
    public enum TableArticulosCol
    {
        Referencia = 0,
        Sentido = 1,
        Ancho,
        Profundidad,
        Altura,
        Codigo,
        CodigoEcomob,
        Peso
    }
}
