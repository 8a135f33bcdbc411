/*
 * Loads a supplier list from an XML file whose root element is Suppliers. Setting Ruta loads the
 * document through XmlHelper and then rebuilds the list, and Proveedores also rebuilds it on
 * demand if it has been set to null. Each Supplier element yields one Supplier with its Code and
 * Identifier attributes, its child element texts and its catalog names.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace QuaneRix.Utilities
{
    public class SupplierXmlHelper : XmlHelper
    {
        #region Constructor - Destructor
        public SupplierXmlHelper(string ruta)
            : base(ruta)
        {
            // The base constructor has already loaded the file once; this setter loads it again
            // and then fills the list.
            Ruta = ruta;
        }

        /// <summary>
        /// The list is only let go: a caller may still hold it.
        /// </summary>
        ~SupplierXmlHelper()
        {
            _Proveedores = null;
        }
        #endregion

        #region Propiedades
        public override string Ruta
        {
            set
            {
                base.Ruta = value;
                Inicializa();
            }
        }

        private List<Supplier> _Proveedores;
        public List<Supplier> Proveedores
        {
            get
            {
                // Setting the list to null makes the next read rebuild it from the loaded
                // document.
                if (_Proveedores == null)
                    CargarProveedores();

                return _Proveedores;
            }
            set
            {
                _Proveedores = value;
            }
        }
        #endregion

        #region Métodos
        private void Inicializa()
        {
            CargarProveedores();
        }

        private void CargarProveedores()
        {
            if (_Proveedores == null)
            {
                _Proveedores = null;
            }
            _Proveedores = new List<Supplier>();

            // Only Supplier children of the root Suppliers element are read, so a document with
            // another root gives an empty list.
            List<XElement> suppliers = ObtenerNodosPorNombreEnElement("Supplier", ObtenerNodoPorNombre("Suppliers"));

            Supplier supp = null;
            foreach (XElement supplier in suppliers)
            {
                supp = new Supplier();
                supp.Codigo = ObtenerAtributoPorNombre("Code", supplier);
                supp.Identificador = ObtenerAtributoPorNombre("Identifier", supplier);

                // A missing child element gives an empty string, and so does a missing attribute.
                supp.Nombre = ValorDeNodoPorNombreEnElement("Name", supplier);
                supp.Direccion.Direccion1 = ValorDeNodoPorNombreEnElement("Address1", supplier);
                supp.Direccion.Direccion2 = ValorDeNodoPorNombreEnElement("Address2", supplier);
                supp.Direccion.Direccion3 = ValorDeNodoPorNombreEnElement("Address3", supplier);
                supp.Direccion.CodigoPostal = ValorDeNodoPorNombreEnElement("ZipCode", supplier);
                supp.Direccion.Ciudad = ValorDeNodoPorNombreEnElement("City", supplier);

                supp.Pais = ValorDeNodoPorNombreEnElement("Country", supplier);

                supp.Telefono = ValorDeNodoPorNombreEnElement("Phone", supplier);
                supp.Email = ValorDeNodoPorNombreEnElement("Email", supplier);

                // Catalog names come from Catalogs/Catalog/Name, so
                // <Catalogs><Catalog><Name>A</Name></Catalog></Catalogs> adds "A"; a missing
                // Catalogs element adds none.
                List<XElement> catalogos = ObtenerNodosPorNombreEnElement("Catalog",
                    ObtenerNodoPorNombreEnElement("Catalogs", supplier));

                foreach (XElement catalogo in catalogos)
                {
                    supp.Catalogos.Add(ValorDeNodoPorNombreEnElement("Name", catalogo));
                }

                _Proveedores.Add(supp);
            }

        }
        #endregion
    }
}
