/*
 * Models the store and the seller read from the setup file as flat string fields plus nested
 * addresses.
 */
namespace QuaneRix
{
    /// <summary>
    /// Store (Site) of the setup file.
    /// </summary>
    public class Site
    {
        public string Codigo { get; set; }
        public string Identificador { get; set; }
        public string Empresa { get; set; }
        public string Telefono { get; set; }
        public string Fax { get; set; }
        public string TipoSociedad { get; set; }
        public string CapitalSocial { get; set; }
        public string CodigoActividad { get; set; }
        public string NumeroIdentificacion { get; set; }
        public string Cif { get; set; }
        public string Url { get; set; }
        public string Email { get; set; }
        public string Extra1 { get; set; }
        public Address Direccion { get; set; }
        public DeliveryAddress DireccionEntrega { get; set; }

        /// <summary>
        /// Both addresses start as empty objects, so their fields can be read without a null test,
        /// though each field is still null until it is assigned.
        /// </summary>
        public Site()
        {
            Direccion = new Address();
            DireccionEntrega = new DeliveryAddress();
        }
    }

    /// <summary>
    /// Seller (User) of the setup file.
    /// </summary>
    public class Seller
    {
        public string Identificador { get; set; }
        public string Iniciales { get; set; }
        public string Telefono { get; set; }
        public string CodigoAlmacen { get; set; }
        public string Apellidos { get; set; }
        public string Nombre { get; set; }
        public string Email { get; set; }
        public Address Direccion { get; set; }

        /// <summary>
        /// Seller has only one address, created empty here like those of Site, and no delivery
        /// address.
        /// </summary>
        public Seller()
        {
            Direccion = new Address();
        }
    }
}
