using System;
using System.Collections.Generic;

namespace QuaneRix
{
    /// <summary>
    /// One heading of the scene: a model of a catalogue with its finishes and its items.
    /// </summary>
    public class Heading
    {
        public string NombreModelo { get; set; }
        public string TopicCode { get; set; }
        public double PurchasePrice { get; set; }
        public double PrecioVentaSinIva { get; set; }
        public double PrecioVentaConIva { get; set; }
        public DateTime DeliveryDate { get; set; }
        public CatalogModel Modelo { get; set; }
        public string FicheroCatalogo { get; set; }
        public string CatalogCode { get; set; }
        public List<FinishModel> Acabados { get; set; }
        public List<Item> Articulos { get; set; }

        public Heading()
        {
            Modelo = new CatalogModel();
            Acabados = new List<FinishModel>();
            Articulos = new List<Item>();
        }
    }

    /// <summary>
    /// The catalogue model of a heading or an item.
    /// </summary>
    public class CatalogModel
    {
        public string Codigo { get; set; }
        public string ColumnaPuntos { get; set; }
        public string Nombre { get; set; }
        public string Descripcion { get; set; }
    }

    /// <summary>
    /// One finish (Detail) of a heading or an item.
    /// </summary>
    public class FinishModel
    {
        public string Tipo { get; set; }
        public string Titulo { get; set; }
        public string Modelo { get; set; }
        public string Codigo { get; set; }
        public string Nombre { get; set; }
    }
}
