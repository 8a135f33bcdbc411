namespace QuaneRix
{
    /// <summary>
    /// Customer of the scene; its own address fields come from Address.
    /// </summary>
    public class Customer : Address
    {
        public string EmpresaNegocio { get; set; }
        public string Empresa { get; set; }
        public string Apellidos { get; set; }
        public string Nombre { get; set; }
        public string Telefono { get; set; }
        public string Fax { get; set; }
        public string Movil { get; set; }
        public string Email { get; set; }
        /// <summary>
        /// Code of the seller who holds the customer (the scene's SellerId).
        /// </summary>
        public string CodigoComercial { get; set; }
        public DeliveryAddress DireccionEntrega { get; set; }

        public Customer()
        {
            DireccionEntrega = new DeliveryAddress();
        }
    }
}
