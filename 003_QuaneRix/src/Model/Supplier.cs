using System.Collections.Generic;

namespace QuaneRix
{
    /// <summary>
    /// Supplier of the suppliers file, with the catalogue files it owns.
    /// </summary>
    public class Supplier
    {
        public string Codigo { get; set; }
        public string Identificador { get; set; }
        public string Nombre { get; set; }
        public Address Direccion { get; set; }
        public string Pais { get; set; }
        public string Telefono { get; set; }
        public string Email { get; set; }
        public List<string> Catalogos { get; set; }

        public Supplier()
        {
            Direccion = new Address();
            Catalogos = new List<string>();
        }
    }
}
