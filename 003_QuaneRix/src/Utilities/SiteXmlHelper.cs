/*
 * Loads the sites and users from the Setup XML into Site and Seller lists and offers lookups by
 * code or identifier. The constructor hands the path to the base class and then assigns Ruta,
 * whose setter reloads both lists through Inicializa. The getters rebuild a list only when it has
 * been set to null.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace QuaneRix.Utilities
{
    public class SiteXmlHelper : XmlHelper
    {
        private List<Seller> _Vendedores;
        private List<Site> _Almacenes;

        public SiteXmlHelper(string ruta): base(ruta)
        {
            // Assigning Ruta runs the override below, which loads both lists. Each later path
            // assignment replaces them.
            Ruta = ruta;
        }

        /// <summary>
        /// The lists are only let go: a caller may still hold them.
        /// </summary>
        ~SiteXmlHelper()
        {
            _Almacenes = null;
            _Vendedores = null;
        }

        public override string Ruta
        {
            set
            {
                base.Ruta = value;
                Inicializa();
            }
        }

        /// <summary>
        /// Never returns null: a list assigned null is rebuilt from the XML on the next read, and
        /// the same holds for Almacenes.
        /// </summary>
        public List<Seller> Vendedores
        {
            get
            {
                if (_Vendedores == null)
                    CargarVendedores();
                return _Vendedores;
            }
            set
            {
                _Vendedores = value;
            }
        }

        public List<Site> Almacenes
        {
            get
            {
                if (_Almacenes == null)
                    CargarAlmacenes();
                return _Almacenes;
            }
            set
            {
                _Almacenes = value;
            }
        }

        private void Inicializa()
        {
            CargarAlmacenes();
            CargarVendedores();
        }

        private void CargarAlmacenes()
        {
            if (_Almacenes != null)
            {
                _Almacenes = null;
            }
            _Almacenes = new List<Site>();
            // The path is Setup/Sites/Site. Each element becomes one Site, with its Address child
            // read as the main address and its DeliveryAddress child as the delivery one.
            List<XElement> sites = ObtenerNodosPorNombreEnElement("Site",ObtenerNodoPorNombreEnElement("Sites", ObtenerNodoPorNombre("Setup")));
            Site site = null;
            foreach (var element in sites)
            {
                site = new Site();
                site.Codigo = ObtenerAtributoPorNombre("Code", element);
                site.Identificador = ObtenerAtributoPorNombre("Identifier", element);
                site.Empresa = ValorDeNodoPorNombreEnElement("Company", element);
                site.Telefono = ValorDeNodoPorNombreEnElement("Phone", element);
                site.Fax = ValorDeNodoPorNombreEnElement("Fax", element);
                site.TipoSociedad = ValorDeNodoPorNombreEnElement("CorporateStatus", element);
                site.CapitalSocial = ValorDeNodoPorNombreEnElement("ShareCapital", element);
                site.CodigoActividad = ValorDeNodoPorNombreEnElement("ActivityCode", element);
                site.NumeroIdentificacion = ValorDeNodoPorNombreEnElement("CompanyRegistrationNumber", element);
                site.Cif = ValorDeNodoPorNombreEnElement("IntracommunityVATNumber", element);
                site.Url = ValorDeNodoPorNombreEnElement("InternetSite", element);
                site.Email = ValorDeNodoPorNombreEnElement("Email", element);
                site.Extra1 = ValorDeNodoPorNombreEnElement("Extra1", element);
                // carga direccion principal
                XElement nodoDir = ObtenerNodoPorNombreEnElement("Address", element);
                CargarDireccion(site.Direccion, nodoDir);
                // carga direccion alternativa (entrega)
                XElement nodoDirEntrega = ObtenerNodoPorNombreEnElement("DeliveryAddress", element);
                CargarDireccionEntrega(site.DireccionEntrega, nodoDirEntrega);
                _Almacenes.Add(site);
            }
        }

        private void CargarVendedores()
        {
            if(_Vendedores != null)
            {
                _Vendedores = null;
            }
            _Vendedores = new List<Seller>();
            // The path is Setup/Users/User, and sellers get only a main address.
            List<XElement> users = ObtenerNodosPorNombreEnElement("User", 
                ObtenerNodoPorNombreEnElement("Users", ObtenerNodoPorNombre("Setup")));
            Seller seller = null;
            foreach (var element in users)
            {
                seller = new Seller();
                seller.Identificador = ObtenerAtributoPorNombre("Identifier", element);
                seller.Iniciales = ValorDeNodoPorNombreEnElement("Initials", element);
                seller.Telefono = ValorDeNodoPorNombreEnElement("Phone", element);
                seller.CodigoAlmacen = ValorDeNodoPorNombreEnElement("SiteCode", element);
                seller.Apellidos = ValorDeNodoPorNombreEnElement("Name", element);
                seller.Nombre = ValorDeNodoPorNombreEnElement("FirstName", element);
                seller.Email = ValorDeNodoPorNombreEnElement("Email", element);
                // carga direccion principal
                XElement nodoDir = ObtenerNodoPorNombreEnElement("Address", element);
                CargarDireccion(seller.Direccion, nodoDir);
                _Vendedores.Add(seller);
            }
        }

        /// <summary>
        /// Name, phone, extension and the node named TittleId are read from the DeliveryAddress
        /// element itself. The address lines come from its nested Address child through
        /// CargarDireccion.
        /// </summary>
        private void CargarDireccionEntrega(DeliveryAddress direccion, XElement elem)
        {
            XElement nodoDir = ObtenerNodoPorNombreEnElement("Address", elem);
            direccion.TitleId = ValorDeNodoPorNombreEnElement("TittleId", elem);
            direccion.Nombre = ValorDeNodoPorNombreEnElement("Name", elem);
            direccion.Telefono = ValorDeNodoPorNombreEnElement("Phone", elem);
            direccion.Extension = ValorDeNodoPorNombreEnElement("Ext", elem);
            CargarDireccion(direccion,nodoDir);
        }

        /// <summary>
        /// Fills the six address fields from the Address1 to Address3, ZipCode, City and Country
        /// children of the given element.
        /// </summary>
        private void CargarDireccion(Address direccion, XElement dir)
        {
            direccion.Direccion1 = ValorDeNodoPorNombreEnElement("Address1", dir);
            direccion.Direccion2 = ValorDeNodoPorNombreEnElement("Address2", dir);
            direccion.Direccion3 = ValorDeNodoPorNombreEnElement("Address3", dir);
            direccion.CodigoPostal = ValorDeNodoPorNombreEnElement("ZipCode", dir);
            direccion.Ciudad = ValorDeNodoPorNombreEnElement("City", dir);
            direccion.Pais = ValorDeNodoPorNombreEnElement("Country", dir);
        }

        /// <summary>
        /// Returns the first seller whose Identificador equals id, or null when none matches.
        /// </summary>
        public Seller RecuperarVendedor(string id)
        {
            return Vendedores.
                Where(x => x.Identificador == id).FirstOrDefault();
        }

        /// <summary>
        /// Matches on the site's Codigo, read from the Code attribute, not on Identificador.
        /// Returns null when no site matches.
        /// </summary>
        public Site RecuperarAlmacen(string id)
        {
            Site al = Almacenes.
                Where(x => x.Codigo == id).FirstOrDefault();
            return al;
        }
    }
}
