/*
 * Models one exported item with its description, size, price and catalogue fields, its finishes
 * and its nested sub-items. Heading and Padre can be set only through the constructor, and the
 * parameterless constructor leaves both null. Each constructor fills Modelo, Acabados and SubItems
 * with empty objects, so reading them needs no null test.
 */
using System.Collections.Generic;
using System.Linq;

namespace QuaneRix
{
    /// <summary>
    /// One item of a heading, or a sub-item of another item, as the scene export holds it.
    /// </summary>
    public class Item
    {
        public Heading Heading { get; private set; }
        public Item Padre { get; private set; }

        public string ItemId { get; set; }
        public string ParentItemId { get; set; }
        public string Referencia { get; set; }
        public string Codigo { get; set; }
        public string ReferenciaClave { get; set; }
        public string ReferenciaArticulo { get; set; }
        public string Apertura { get; set; }
        public string BlockCode { get; set; }
        public string CatalogName { get; set; }
        public string CatalogFileName { get; set; }
        public string CatalogCode { get; set; }
        public string Descripcion { get; set; }
        public string DescripcionModificada { get; set; }
        public string FirstObjectDesciption { get; set; }
        public string SupplierId { get; set; }
        public string SupplierCode { get; set; }
        public string SupplierName { get; set; }
        public string Proveedor { get; set; }
        public string EcoMobCode { get; set; }
        public double Cantidad { get; set; }
        public double Puntos { get; set; }
        /// <summary>
        /// Scene.Volumen multiplies Ancho, Fondo, Alto and Cantidad: 600 × 560 × 720 with Cantidad
        /// 2 adds 483,840,000 to the sum. The EnCatalogo sizes below take no part in it.
        /// </summary>
        public double Ancho { get; set; }
        public double Fondo { get; set; }
        public double Alto { get; set; }
        public double AnchoEnCatalogo { get; set; }
        public double FondoEnCatalogo { get; set; }
        public double AltoEnCatalogo { get; set; }
        public double PurchasePrice { get; set; }
        public double PrecioVentaSinIva { get; set; }
        public double PrecioVentaConIva { get; set; }
        public double PrecioVentaConIvaConDescuento { get; set; }
        /// <summary>
        /// Scene compares this string with "0" for furniture and with "3" for appliances.
        /// </summary>
        public string Topic { get; set; }
        public string Layer { get; set; }
        public CatalogModel Modelo { get; set; }
        public bool ModeloDistintoDelPadre { get; set; }
        public List<FinishModel> Acabados { get; set; }
        public List<Item> SubItems { get; set; }

        public Item() : this(null, null)
        {
        }

        public Item(Heading heading, Item padre)
        {
            Heading = heading;
            Padre = padre;
            Modelo = new CatalogModel();
            Acabados = new List<FinishModel>();
            SubItems = new List<Item>();
        }

        /// <summary>
        /// The first finish of the given type; an empty finish when the item has none of it.
        /// </summary>
        public FinishModel AcabadoPorTipo(string tipo)
        {
            // The == test is ordinal and case-sensitive. The fallback is a fresh FinishModel whose
            // fields are all null, and it is not added to Acabados, so two misses return two
            // different objects.
            return Acabados.FirstOrDefault(x => x.Tipo == tipo) ?? new FinishModel();
        }
    }
}
