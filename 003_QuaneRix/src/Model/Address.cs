namespace QuaneRix
{
    /// <summary>
    /// Postal address of a customer, store, seller or supplier.
    /// </summary>
    public class Address
    {
        public string Direccion1 { get; set; }
        public string Direccion2 { get; set; }
        public string Direccion3 { get; set; }
        public string CodigoPostal { get; set; }
        public string Ciudad { get; set; }
        public string Pais { get; set; }
    }

    /// <summary>
    /// Delivery address: the address plus the contact who receives the delivery.
    /// </summary>
    public class DeliveryAddress : Address
    {
        public string TitleId { get; set; }
        public string Nombre { get; set; }
        public string Telefono { get; set; }
        public string Extension { get; set; }
    }
}
