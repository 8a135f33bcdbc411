/*
 * Loads one scene XML file into an in-memory model: scene-level settings, the customer with its
 * delivery address, and a list of headings, each with model data, finishes and a tree of items and
 * sub-items. The constructor first rewrites the file on disk so certain description and marker
 * elements are wrapped in CDATA. It then assigns Ruta, whose setter runs Inicializa to read every
 * value. Inicializa reads scalar nodes under Scene, then builds the customer, the headings
 * (recursing through CargarArticulo for nested items) and the distinct catalog file names. The
 * public Recuperar methods match caller-supplied supplier lists against that loaded data, so they
 * only give results after loading.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Windows.Forms;
using System.IO;

namespace QuaneRix.Utilities
{
    /// <summary>
    /// Scalar values read by Inicializa live in the fields below. The list fields are rebuilt by
    /// the Cargar methods and partly filled lazily by the property getters.
    /// </summary>
    public class SceneXmlHelper : XmlHelper
    {
        #region Atributos
        private string _Nombre;
        private string _RutaSetupFullFileName;
        private string _RutaSupplierFullFileName;
        private string _CodigoVendedor;
        private double _Iva;
        private double _PurchasePriceScene;
        private string _SiteExtra1;
        private string _SceneFullFileName;
        private string _CustomerComment;
        private string _Comment;

        private Customer _Cliente;
        private List<Heading> _Headings;
        private Heading _Heading;
        private List<Item> _Articulos;
        /// <summary>
        /// Holds catalog file names taken from the headings (see CargarProveedoresEnEscena), not
        /// supplier objects.
        /// </summary>
        private List<string> _ProveedoresEnEscena;
        #endregion

        #region Constructores
        public SceneXmlHelper(string ruta)
        {
            // The encoding obtained here is reused for reading and for both write-backs below, so
            // every rewrite uses the encoding the file was read with.
            var encoding = ruta.GetEncoding();
            var text = File.ReadAllText(ruta, encoding);
            var varReplace = false;
            // The test covers the whole text: if even one FirstObjectDesciption is already
            // wrapped, none are touched. Otherwise every opening and closing tag is rewritten so
            // the content becomes CDATA, which an XML parser takes as literal text, so characters
            // such as < or & inside it need no escaping.
            if (!text.Contains("<FirstObjectDesciption><![CDATA[") && text.Contains("<FirstObjectDesciption>"))
            {
                text = text.Replace("<FirstObjectDesciption>", "<FirstObjectDesciption><![CDATA[");
                text = text.Replace("</FirstObjectDesciption>", "]]></FirstObjectDesciption>"); 
                varReplace = true;
            }
            // Same all-or-nothing test and rewrite as above, for FinalObjectDesciption.
            if (!text.Contains("<FinalObjectDesciption><![CDATA[") && text.Contains("<FinalObjectDesciption>"))
            {
                text = text.Replace("<FinalObjectDesciption>", "<FinalObjectDesciption><![CDATA[");
                text = text.Replace("</FinalObjectDesciption>", "]]></FinalObjectDesciption>");
                varReplace = true;
            }
            // The file is rewritten before any parsing. It is also rewritten before the line pass
            // below reads it again from disk, so that pass starts from the wrapped descriptions
            // and writes them back intact.
            if (varReplace)
                File.WriteAllText(ruta, text, encoding);
            if (text.Contains(@"PPKD_PLBEC_ARTL_"))
            {
                var lineas = File.ReadAllLines(ruta, encoding).ToList();
                for (int i = 0; i < lineas.Count(); i++)
                {
                    var linea = lineas[i];
                    // Only lines holding the marker and no CDATA yet are rewritten. Each such line
                    // is expected to hold one element with its opening and closing tag on that
                    // same line, because every > and every </ in the line is rewritten.
                    if (linea.Contains("PPKD_PLBEC_ARTL_") &&
                        !linea.Contains("<![CDATA["))
                    {
                        linea = linea.Replace(">", "><![CDATA[").Replace("</", "]]></");
                        // Example: <X>PPKD_PLBEC_ARTL_1</X> becomes
                        // <X><![CDATA[PPKD_PLBEC_ARTL_1]]></X><![CDATA[ after the two
                        // replacements, and dropping the last 9 characters removes that trailing
                        // <![CDATA[.
                        linea = linea.Substring(0, linea.Length - 9);
                        varReplace = true;
                    }
                    lineas[i] = linea;
                }
                if (varReplace)
                    File.WriteAllLines(ruta, lineas.ToArray(), encoding);
            }
            // Assigning Ruta runs the overriding setter, which stores the path in the base class
            // and loads all scene data through the parameterless Inicializa. The call below it is
            // the inherited one-argument overload, not the loader defined in this class.
            Ruta = ruta;
            Inicializa(ruta);
        }
        #endregion

        #region Destructor
        /// <summary>
        /// The lists are only let go: a caller may still hold them.
        /// </summary>
        ~SceneXmlHelper()
        {
            _Cliente = null;
            _Headings = null;
            _Articulos = null;
        }
        #endregion

        #region Inicializa
        /// <summary>
        /// Only the setter is overridden. Every new path reloads the scalars, customer, headings
        /// and catalog names, replacing the earlier customer and heading and item lists.
        /// </summary>
        public override string Ruta
        {
            set
            {
                base.Ruta = value;
                Inicializa();
            }
        }

        /// <summary>
        /// The stored Name attribute of Scene is passed through FormateaNombreEscena on every read,
        /// so callers never see the characters that method replaces.
        /// </summary>
        public string Nombre
        {
            get
            {
                return FormateaNombreEscena(_Nombre);
            }
        }

        public string RutaSetupFullFileName
        {
            get { return _RutaSetupFullFileName; }
        }

        public string RutaSuppliersFullFileName
        {
            get { return _RutaSupplierFullFileName; }
        }

        public string CodigoVendedor
        {
            get
            {
                return _CodigoVendedor;
            }
        }
        #endregion

        #region Campos de Composite
        /// <summary>
        /// Rebuilds the customer from the loaded XML only when the field is null. After Inicializa
        /// it is already set, so the getter just returns it.
        /// </summary>
        public Customer Cliente
        {
            get
            {
                if (_Cliente == null)
                {
                    CargarCliente();
                }
                return _Cliente;
            }
        }

        /// <summary>
        /// Never returns null: an empty list is created on first access if nothing was loaded or
        /// null was assigned.
        /// </summary>
        public List<Heading> Headings
        {
            get
            {
                if (_Headings == null)
                {
                    _Headings = new List<Heading>();
                }
                return _Headings;
            }
            set
            {
                _Headings = value;
            }
        }

        /// <summary>
        /// Unlike Headings, returns the raw field, so it can be null. Both properties share the
        /// same backing list.
        /// </summary>
        public List<Heading> Headings1
        {
            get
            {
                return _Headings;
            }
            set
            {
                _Headings = value;
            }
        }

        /// <summary>
        /// When the cached list is empty, it is filled with the top-level items of every heading,
        /// in heading order; sub-items stay inside their parents' SubItems and are not added.
        /// CargarHeadings leaves this list empty, so the first read after a load does the
        /// flattening. If no heading has items, the list stays empty and the scan repeats on each
        /// read; assigning an empty list also triggers a refill.
        /// </summary>
        public List<Item> Articulos
        {
            get
            {
                if (_Articulos == null)
                {
                    _Articulos = new List<Item>();
                }
                if (_Articulos.Count == 0)
                {
                    foreach (Heading heading in _Headings)
                    {
                        _Articulos.AddRange(heading.Articulos);
                    }
                }
                return _Articulos;
            }
            set
            {
                _Articulos = value;
            }
        }

        /// <summary>
        /// Never returns null. The setter may replace the whole list, which
        /// RecuperarProveedoresEnEscenaPorPvSup then reads.
        /// </summary>
        public List<string> ProveedoresEnEscena
        {
            get
            {
                if (_ProveedoresEnEscena == null)
                {
                    _ProveedoresEnEscena = new List<string>();
                }
                return _ProveedoresEnEscena;
            }
            set
            {
                _ProveedoresEnEscena = value;
            }
        }

        /// <summary>
        /// Caches the first loaded heading and returns null when the scene has no headings.
        /// CargarHeadings clears the cache, so after a reload this points at the new first heading.
        /// CargarArticulo reads it while items are still loading.
        /// </summary>
        public Heading Heading
        {
            get
            {
                if (_Heading == null)
                {
                    if(_Headings.Count > 0)
                        _Heading = _Headings.First();
                }
                return _Heading;
            }
        }

        /// <summary>
        /// Filled by Inicializa from VATRate. An empty or unparseable value leaves 0, because
        /// Double.TryParse sets its out argument to 0 when it fails.
        /// </summary>
        public double Iva
        {
            get { return _Iva; }
            set { _Iva = value; }
        }

        /// <summary>
        /// Parsed the same way as Iva, from the scene's PurchasePrice node; 0 when missing or
        /// unparseable.
        /// </summary>
        public double PurchasePriceScene
        {
            get { return _PurchasePriceScene; }
            set { _PurchasePriceScene = value; }
        }

        /// <summary>
        /// This and the next three string properties hold the raw text of the Scene child nodes
        /// with the same names, read in Inicializa, or an empty string when the node is missing.
        /// </summary>
        public string SiteExtra1
        {
            get
            {
                return _SiteExtra1;
            }
            set
            {
                _SiteExtra1 = value;
            }
        }

        public string SceneFullFileName
        {
            get
            {
                return _SceneFullFileName;
            }
            set
            {
                _SceneFullFileName = value;
            }
        }

        public string CustomerComment
        {
            get
            {
                return _CustomerComment;
            }
            set
            {
                _CustomerComment = value;
            }
        }

        public string Comment
        {
            get
            {
                return _Comment;
            }
            set
            {
                _Comment = value;
            }
        }
        #endregion

        /// <summary>
        /// Order matters: SellerId is read before CargarCliente, which copies it into the customer,
        /// and CargarHeadings runs before CargarProveedoresEnEscena, which reads the headings.
        /// Every scalar comes from a direct child of Scene; missing nodes give an empty string, and
        /// numeric ones go through cultureNumberFormat before Double.TryParse.
        /// </summary>
        public void Inicializa()
        {
            _Nombre = ObtenerAtributo("Name", "Scene");
            _RutaSetupFullFileName = ValorDeNodoPorNombreEnEscena("SetupFullFileName");
            _RutaSupplierFullFileName = ValorDeNodoPorNombreEnEscena("SuppliersFullFileName");
            _CodigoVendedor = ValorDeNodoPorNombreEnEscena("SellerId");
            string strIva = ValorDeNodoPorNombreEnEscena("VATRate");
            strIva = strIva.cultureNumberFormat();
            Double.TryParse(strIva, out _Iva);
            _SiteExtra1 = ValorDeNodoPorNombreEnEscena("SiteExtra1");
            _SceneFullFileName = ValorDeNodoPorNombreEnEscena("SceneFullFileName");
            _Comment = ValorDeNodoPorNombreEnEscena("Comment");
            _CustomerComment = ValorDeNodoPorNombreEnEscena("CustomerComment");
            string strPurchasePriceScene = ValorDeNodoPorNombreEnEscena("PurchasePrice");
            strPurchasePriceScene = strPurchasePriceScene.cultureNumberFormat();
            Double.TryParse(strPurchasePriceScene, out _PurchasePriceScene);
            CargarCliente();
            CargarHeadings();
            CargarProveedoresEnEscena();
        }

        // Carga informacion de cliente
        private void CargarCliente()
        {
            // Any existing customer is replaced by a fresh one built from the current XML. Fields
            // whose nodes are missing end up as empty strings.
            if(_Cliente != null)
            {
                _Cliente = null;
            }
            _Cliente = new Customer();
            _Cliente.EmpresaNegocio = ValorDeNodoPorNombreEnEscena("CustomerBusiness");
            _Cliente.Empresa = ValorDeNodoPorNombreEnEscena("CustomerCompany");
            _Cliente.Apellidos = ValorDeNodoPorNombreEnEscena("CustomerName");
            _Cliente.Nombre = ValorDeNodoPorNombreEnEscena("CustomerFirstName");
            _Cliente.Direccion1 = ValorDeNodoPorNombreEnEscena("CustomerAddress1");
            _Cliente.Direccion2 = ValorDeNodoPorNombreEnEscena("CustomerAddress2");
            _Cliente.Direccion3 = ValorDeNodoPorNombreEnEscena("CustomerAddress3");
            _Cliente.CodigoPostal = ValorDeNodoPorNombreEnEscena("CustomerZipCode");
            _Cliente.Ciudad = ValorDeNodoPorNombreEnEscena("CustomerCity");
            _Cliente.Telefono = ValorDeNodoPorNombreEnEscena("CustomerTel1");
            _Cliente.Fax = ValorDeNodoPorNombreEnEscena("CustomerFax");
            _Cliente.Movil = ValorDeNodoPorNombreEnEscena("CustomerTel3");
            _Cliente.Email = ValorDeNodoPorNombreEnEscena("CustomerEmail");
            // Copies the seller code that Inicializa read earlier. Before that read the field
            // still holds its default null.
            _Cliente.CodigoComercial = _CodigoVendedor;

            // Delivery data comes from separate Delivery* nodes under Scene, not from the customer
            // nodes above.
            _Cliente.DireccionEntrega.Nombre = ValorDeNodoPorNombreEnEscena("DeliveryName");
            _Cliente.DireccionEntrega.Direccion1 = ValorDeNodoPorNombreEnEscena("DeliveryAddress1");
            _Cliente.DireccionEntrega.Direccion2 = ValorDeNodoPorNombreEnEscena("DeliveryAddress2");
            _Cliente.DireccionEntrega.Direccion3 = ValorDeNodoPorNombreEnEscena("DeliveryAddress3");
            _Cliente.DireccionEntrega.Ciudad = ValorDeNodoPorNombreEnEscena("DeliveryCity");
            _Cliente.DireccionEntrega.CodigoPostal = ValorDeNodoPorNombreEnEscena("DeliveryZipCode");
        }

        // Carga headings de escena
        private void CargarHeadings()
        {
            // Clears the items, the headings and the cached first heading before rebuilding, so
            // the Articulos and Heading getters derive their values from the new headings.
            if (_Articulos != null)
            {
                _Articulos.Clear();
                _Articulos = null;
            }
            _Headings = null;
            _Heading = null;
            _Articulos = new List<Item>();
            _Headings = new List<Heading>();
            // The path is Scene/Headings/Heading, and each heading element yields one Heading in
            // document order.
            List<XElement> headings = ObtenerNodosPorNombreEnElement(
                "Heading", ObtenerNodoPorNombreEnElement("Headings", ObtenerNodoPorNombre("Scene")));
            foreach (var element in headings)
            {
                Heading heading = new Heading();
                heading.NombreModelo = ObtenerAtributoPorNombre("Name", element);
                heading.TopicCode = ObtenerAtributoPorNombre("TopicCode", element);
                double purchasePrice = 0;
                string strPurchasePrice = ValorDeNodoPorNombreEnElement("PurchasePrice", element);
                strPurchasePrice = strPurchasePrice.cultureNumberFormat();
                // A missing or unparseable PurchasePrice leaves heading.PurchasePrice unassigned
                // rather than writing 0.
                if (Double.TryParse(strPurchasePrice, out purchasePrice))
                {
                    heading.PurchasePrice = purchasePrice;
                }
                string type = "Gross"; // Sin Descuento
                string tax = "0"; // sin tax
                string nodoStr = "SellPrice";
                // Two lookups on the repeated SellPrice nodes, both with Type Gross: WithTax 0
                // gives the price without tax and WithTax 1 the price with tax.
                heading.PrecioVentaSinIva = ObtenerPrecio(type, tax, nodoStr, element);
                tax = "1";
                heading.PrecioVentaConIva =
                    ObtenerPrecio(type, tax, nodoStr, element);
                // The delivery date is optional: when the node is absent or empty, DeliveryDate is
                // not assigned.
                DateTime? deliveryDate = ObtenerFechaEntrega("DeliveryDate",
                    element);
                if (deliveryDate != null)
                {
                    heading.DeliveryDate = deliveryDate.Value;
                }
                // Model code, price column and name are attributes of the heading's Model child.
                // The description is read from the first Model element found.
                heading.Modelo.Codigo = ObtenerAtributoEnElement(
                    "Code", "Model", element);
                heading.Modelo.ColumnaPuntos = ObtenerAtributoEnElement(
                    "PriceColumn", "Model", element);
                heading.Modelo.Nombre = ObtenerAtributoEnElement(
                    "Name", "Model", element);
                heading.Modelo.Descripcion = ValorDeNodoPorNombreEnElement(
                    "Description", ObtenerNodosPorNombreEnElement("Model",
                    element).FirstOrDefault());
                heading.FicheroCatalogo = ValorDeNodoPorNombreEnElement(
                    "CatalogFileName", element);
                heading.CatalogCode = ValorDeNodoPorNombreEnElement(
                    "CatalogCode", element);
                List<XElement> acabados = null;
                // Each Detail element becomes one finish through CargarAcabado.
                acabados = ObtenerNodosPorNombreEnElement("Detail", element);
                if (element != null)
                {
                    foreach (var acabado in acabados)
                    {
                        heading.Acabados.Add(CargarAcabado(acabado));
                    }
                }
                // Adding the heading before its item loop matters. CargarArticulo reads the
                // Heading property, which takes the first entry of this list; without it, no
                // sub-item of the first heading would get the model comparison.
                _Headings.Add(heading);
                // Items/Item children are the top-level items. Each is loaded with no parent and
                // with this heading, and brings its own SubItems tree with it.
                List<XElement> articulos =
                    ObtenerNodosPorNombreEnElement("Item",
                    ObtenerNodoPorNombreEnElement("Items", element));
                foreach (var articulo in articulos)
                {
                    heading.Articulos.Add(CargarArticulo(
                        articulo, heading.TopicCode, null,heading));
                }
            }
        }

        // Obtiene dato de Precio de Venta que
        // son nodos repetidos.
        // a partir de atributos
        private double ObtenerPrecio(string type, string tax, string nodoStr,
            XElement elem)
        {
            // Builds the Type plus WithTax attribute filter that selects one of the repeated price
            // nodes; for example, Gross and 1 picks <SellPrice Type="Gross" WithTax="1">. The
            // method returns 0 when no node matches or its text does not parse.
            List<XAttribute> atributos = new List<XAttribute>();
            atributos.Clear();
            atributos.Add(new XAttribute("Type", type));
            atributos.Add(new XAttribute("WithTax", tax));
            XElement prec = ObtenerNodoPorValoresDeAtributosEnElement(
                nodoStr,elem, atributos);
            double pre = 0;
            if (prec != null)
            {
                string strPrecio = prec.Value.ToString();
                strPrecio = strPrecio.cultureNumberFormat();
                if (!Double.TryParse(strPrecio, out pre))
                {
                    pre = 0;
                }
            }
            return pre;
        }

        /// <summary>
        /// Reads a date stored as year (4 digits), month (2) and day (2), optionally followed by
        /// '-' and more text, which is discarded. Returns null when the node is missing or empty.
        /// </summary>
        public DateTime? ObtenerFechaEntrega(string nombre, XElement elemento)
        {
            DateTime? fecha;
            fecha = null;
            string strDate = ValorDeNodoPorNombreEnElement(nombre, elemento);
            if (!string.IsNullOrEmpty(strDate))
            {
                var arrCfg = strDate.Split(new string[] { "-" },
                    StringSplitOptions.RemoveEmptyEntries);
                //arrCfg[0] viene con la fecha 20150417 
                strDate = arrCfg[0];
                int day = 0;
                int month = 0;
                int year = 0;
                // The first piece must be at least eight characters long, or Substring throws.
                // Parts that fail to parse stay 0, and a month or day of 0 makes the DateTime
                // constructor throw.
                int.TryParse(strDate.Substring(0, 4), out year);
                int.TryParse(strDate.Substring(4, 2), out month);
                int.TryParse(strDate.Substring(6, 2), out day);
                fecha = new DateTime(year, month, day);
            }
            return fecha;
        }

        // Acaba de cargar el acabado ubicado en Finish de 
        // Heading
        private FinishModel CargarAcabado(XElement element)
        {
            // Reads the Type, Title and Model attributes and the Code and Name child values of one
            // Detail element. The Type is what CargarArticulo matches against the parent's
            // finishes.
            FinishModel acabado = new FinishModel();
            acabado.Tipo = ObtenerAtributoPorNombre("Type", element);
            acabado.Titulo = ObtenerAtributoPorNombre("Title", element);
            acabado.Modelo = ObtenerAtributoPorNombre("Model", element);
            acabado.Codigo = ValorDeNodoPorNombreEnElement("Code", element);
            acabado.Nombre = ValorDeNodoPorNombreEnElement("Name", element);
            return acabado;
        }

        // Acaba de cargar los datos de un articulo ubicado en Items
        // de Heading, formando un subarbol con elemento padre
        // Si es padre es nulo es porque el elemento viene de un 
        // Items del heading directamente.
        private Item CargarArticulo(XElement element, 
            string topic, Item padre = null,Heading heading = null)
        {
            // Builds one item and, recursively, its sub-item tree. Top-level calls pass the
            // heading and no parent; recursive calls pass the parent item and a null heading, so
            // heading-based steps below (catalog file name, topic override) apply only to
            // top-level items.
            Item articulo = new Item(heading,padre);
            articulo.Referencia = ObtenerAtributoPorNombre("Reference", element);
            articulo.Codigo = ObtenerAtributoPorNombre("Code", element);
            articulo.ReferenciaClave = ObtenerAtributoPorNombre("KeyRef", element);
            articulo.ReferenciaArticulo = ObtenerAtributoPorNombre("ArticleRef", element);
            articulo.Apertura = ObtenerAtributoPorNombre("Direction", element);
            articulo.ItemId = ValorDeNodoPorNombreEnElement("ItemId", element);
            articulo.BlockCode = ValorDeNodoPorNombreEnElement("BlockCode", element);
            articulo.CatalogName = ValorDeNodoPorNombreEnElement("CatalogName", element);
            if (heading != null)
                articulo.CatalogFileName = heading.FicheroCatalogo;
            articulo.CatalogCode = ValorDeNodoPorNombreEnElement("CatalogCode", element);
            articulo.Descripcion = ValorDeNodoPorNombreEnElement("Description", element);
            articulo.DescripcionModificada = ValorDeNodoPorNombreEnElement("ModifiedDescription", element);
            articulo.FirstObjectDesciption = ValorDeNodoPorNombreEnElement("FirstObjectDesciption", element);
            articulo.ParentItemId = ValorDeNodoPorNombreEnElement("XmlParentItemId", element);
            articulo.SupplierId = ValorDeNodoPorNombreEnElement("SupplierId", element);
            articulo.SupplierCode = ValorDeNodoPorNombreEnElement("SupplierCode", element);
            articulo.SupplierName = ValorDeNodoPorNombreEnElement("SupplierName", element);
            articulo.EcoMobCode = ValorDeNodoPorNombreEnElement("EcoMobCode", element);

            // A sub-item with no SupplierId of its own takes all three supplier fields from its
            // parent. The parent was filled first, so this cascades: a grandchild with no supplier
            // gets the value its parent inherited from the top-level item.
            if(string.IsNullOrEmpty(articulo.SupplierId) && padre != null)
            {
                articulo.SupplierId = padre.SupplierId;
                articulo.SupplierCode = padre.SupplierCode;
                articulo.SupplierName = padre.SupplierName;
            }

            // Quantity, points and the six dimensions below follow one pattern: a value is
            // assigned only when the text parses, so a missing node leaves the property
            // unassigned.
            double cantidad = 0;
            string strCantidad = ValorDeNodoPorNombreEnElement("Quantity", element);
            strCantidad = strCantidad.cultureNumberFormat();
            if (Double.TryParse(strCantidad, out cantidad))
            {
                articulo.Cantidad = cantidad;
            }
            double puntos = 0;
            string strPuntos = ValorDeNodoPorNombreEnElement("Points", element);
            strPuntos = strPuntos.cultureNumberFormat();
            if (Double.TryParse(strPuntos, out puntos))
            {
                articulo.Puntos = puntos;
            }
            // Dimensions go through cultureNumberFormat too, as the export writes "." as the
            // decimal point whatever the culture.
            double med = 0;
            string strMed = ValorDeNodoPorNombreEnElement("Dx", element).cultureNumberFormat();
            if (Double.TryParse(strMed, out med))
            {
                articulo.Ancho = med;
            }
            strMed = ValorDeNodoPorNombreEnElement("Dy", element).cultureNumberFormat();
            if (Double.TryParse(strMed, out med))
            {
                articulo.Fondo = med;
            }
            strMed = ValorDeNodoPorNombreEnElement("Dz", element).cultureNumberFormat();
            if (Double.TryParse(strMed, out med))
            {
                articulo.Alto = med;
            }
            double med2 = 0;
            string strMed2 = ValorDeNodoPorNombreEnElement("DxOrder", element).cultureNumberFormat();
            if (Double.TryParse(strMed2, out med2))
            {
                articulo.AnchoEnCatalogo = med2;
            }
            strMed2 = ValorDeNodoPorNombreEnElement("DyOrder", element).cultureNumberFormat();
            if (Double.TryParse(strMed2, out med2))
            {
                articulo.FondoEnCatalogo = med2;
            }
            strMed2 = ValorDeNodoPorNombreEnElement("DzOrder", element).cultureNumberFormat();
            if (Double.TryParse(strMed2, out med2))
            {
                articulo.AltoEnCatalogo = med2;
            }
            double purchasePrice = 0;
            string strPurchasePrice = ValorDeNodoPorNombreEnElement("PurchasePrice", element);
            strPurchasePrice = strPurchasePrice.cultureNumberFormat();
            if (Double.TryParse(strPurchasePrice, out purchasePrice))
            {
                articulo.PurchasePrice = purchasePrice;
            }
            string type = "Gross"; // Sin Descuento
            string tax = "0"; // sin tax
            string nodoStr = "SellPrice";
            // Precios de venta sin descuento,
            //con iva y sin iva.
            articulo.PrecioVentaSinIva = ObtenerPrecio(type, tax, nodoStr, element);
            tax = "1";
            articulo.PrecioVentaConIva =
                ObtenerPrecio(type, tax, nodoStr, element);
            type = "Net"; //con Descuento
            // Precio de Venta con descuento y con Iva
            articulo.PrecioVentaConIvaConDescuento =
                ObtenerPrecio(type, tax, nodoStr, element);

            // For top-level items, the Topic always ends up equal to the heading's TopicCode,
            // whatever the item's own Topic code says. Sub-items, which get a null heading, keep
            // their own Topic code.
            articulo.Topic = ObtenerAtributoEnElement("Code", "Topic", element);
            if (heading != null)
            {
                if (articulo.Topic != heading.TopicCode)
                {
                    articulo.Topic = heading.TopicCode;
                }
            }
            articulo.Layer = ObtenerAtributoEnElement(
                "Code", "Layer", element);
            // Proveedor is read again from this item's own SupplierId node. When that node is
            // empty, Proveedor stays empty even though SupplierId was inherited from the parent
            // above.
            articulo.Proveedor = ValorDeNodoPorNombreEnElement(
                "SupplierId", element);
            articulo.Modelo.Codigo = ObtenerAtributoEnElement(
                "Code", "Model", element);
            articulo.Modelo.ColumnaPuntos = ObtenerAtributoEnElement(
                "PriceColumn", "Model", element);
            articulo.Modelo.Nombre = ObtenerAtributoEnElement(
                "Name", "Model", element);
            articulo.Modelo.Descripcion = ValorDeNodoPorNombreEnElement(
                "Description", ObtenerNodosPorNombreEnElement(
                "Model", element).FirstOrDefault());
            // The first heading is in the list while its own items load.
            if (padre != null)
            {
                // Only sub-items are compared. The flag is set when the model code differs from
                // the parent's, or from the model code of Heading, which is the scene's first
                // heading rather than the item's own.
                if(Heading != null)
                {
                    if (padre.Modelo.Codigo != articulo.Modelo.Codigo ||
                        articulo.Modelo.Codigo != Heading.Modelo.Codigo)
                        articulo.ModeloDistintoDelPadre = true;
                }
            }
            List<XElement> acabados = null;
            acabados = ObtenerNodosPorNombreEnElement("Detail", element);
            // A finish can also set the flag, if the flag is not yet set and the item has a
            // parent. A parent with no finishes makes any child finish count as a difference.
            // Otherwise the parent's finish of the same type is looked up, and a different code
            // sets the flag unless that parent finish has type "5". Example: parent type 1 code A
            // with child type 1 code B sets it; child code A leaves it.
            foreach (var acabado in acabados)
            {
                FinishModel acab = CargarAcabado(acabado);
                if (!articulo.ModeloDistintoDelPadre)
                {
                    if (padre != null)
                    {
                        if (padre.Acabados.Count > 0)
                        {
                            var acabEnPadre = padre.AcabadoPorTipo(acab.Tipo);
                            if (acab.Tipo == acabEnPadre.Tipo
                                && acab.Codigo != acabEnPadre.Codigo && acabEnPadre.Tipo != "5")
                                articulo.ModeloDistintoDelPadre = true;
                        }
                        else articulo.ModeloDistintoDelPadre = true;
                    }
                }
                articulo.Acabados.Add(acab);
            }
            // Sub-items load only after this item's model and finishes are set, because each
            // recursive call compares against them. A missing SubItems element means no children.
            XElement subItemElem = ObtenerNodoPorNombreEnElement("SubItems", element);
            List<XElement> subItems =
                subItemElem == null ? null :
                ObtenerNodosPorNombreEnElement("SubItem", subItemElem);

            if(subItems != null)
            {
                foreach (var subItem in subItems)
                {
                    articulo.SubItems.Add(CargarArticulo(subItem, topic, articulo, null));
                }
            }
            return articulo;
        }

        /// <summary>
        /// Looks only at direct children of the Scene element. It returns an empty string instead
        /// of null when the node is missing, so callers can pass the result on without a null
        /// check.
        /// </summary>
        private string ValorDeNodoPorNombreEnEscena(string nombre)
        {
            XElement elemento =
                ObtenerNodoPorNombreEnElement(nombre, ObtenerNodoPorNombre("Scene"));
            return elemento == null ? "" : elemento.Value;
        }

        // Recupera los ficheros de catalogo (sin repetir)
        // de los headings de la escena
        private void CargarProveedoresEnEscena()
        {
            // Adds each heading's catalog file name, then keeps one copy of each with Distinct;
            // headings with files a, b, a give a and b. A null catalog name can enter the list,
            // and RecuperarProveedoresEnEscenaPorPvSup skips nulls.
            if (_ProveedoresEnEscena == null)
                _ProveedoresEnEscena = new List<string>();
            foreach (var heading in Headings)
            {
                _ProveedoresEnEscena.Add(heading.FicheroCatalogo);
            }
            _ProveedoresEnEscena = _ProveedoresEnEscena.Select(c => c).Distinct().ToList();
        }

        // Recupera los proveedores que se utilizan
        // en el proyecto, a traves del SupplierId
        // de los articulos de cada heading
        public List<Supplier> RecuperarProveedoresEnEscena(
            List<Supplier> proveedoresEnXML)
        {
            // Returns each supplier from the given list whose Identificador equals the SupplierId
            // of at least one top-level item in any heading, once each and in input order.
            // Sub-items in SubItems are not searched, and a later supplier with an Identificador
            // already added is skipped.
            List<Supplier> proveedores = new List<Supplier>();
            foreach (var proveedor in proveedoresEnXML)
            {
                foreach (var heading in Headings)
                {
                    foreach (var art in heading.Articulos)
                    {
                        if (art.SupplierId == proveedor.Identificador)
                        {
                            if (!proveedores.Where(
                                x => x.Identificador == art.SupplierId).Any())
                                proveedores.Add(proveedor);
                        }
                    }
                }
            }
            return proveedores;
        }

        // Recupera los proveedores que forman parte de
        // la escena, a partir de los que se encuentran
        // en la lista de los proveedores que se encuentran
        // en la escena y el propietario (proveedor supervisor)
        // de los mismos
        public List<Supplier> RecuperarProveedoresEnEscenaPorPvSup(
            List<Supplier> proveedoresEnXML)
        {
            // Adds a supplier once for every one of its catalogs that matches a name in
            // ProveedoresEnEscena, so a supplier with two matching catalogs appears twice.
            // Matching uses string.CompareTo, a culture-sensitive comparison under the current
            // culture.
            List<Supplier> proveedoresDelPvSupEnEscena = null;
            proveedoresDelPvSupEnEscena = new List<Supplier>();
            foreach (var proveedor in proveedoresEnXML)
            {
                foreach (var catalogoPvSup in proveedor.Catalogos.ToList())
                {
                    foreach (var catalogoEnEscena in ProveedoresEnEscena)
                    {
                        if (catalogoEnEscena != null)
                        {
                            if (catalogoEnEscena.CompareTo(catalogoPvSup) == 0)
                            {
                                proveedoresDelPvSupEnEscena.Add(proveedor);
                            }
                        }
                    }
                }
            }
            return proveedoresDelPvSupEnEscena;
        }

        // Recupera el proveedor de la lista cuyos
        // catalogos contienen el fichero de catalogo
        // del heading
        public Supplier RecuperarProveedorGeneral(
            List<Supplier> proveedoresEnEscena, Heading heading)
        {
            // Returns null for a null list or when no catalog matches the heading's catalog file
            // name. The break only leaves the inner catalog loop, so the outer loop continues and
            // the last matching supplier wins: if S1 and S2 both list the file, S2 is returned.
            if (proveedoresEnEscena != null)
            {
                Supplier proveedorEnEscena = null;
                foreach (var proveedor in proveedoresEnEscena)
                {
                    foreach (var catalogo in proveedor.Catalogos.ToList())
                    {
                        if (catalogo.CompareTo(heading.FicheroCatalogo) == 0)
                        {
                            proveedorEnEscena = new Supplier();
                            proveedorEnEscena = proveedor;
                            break;
                        }
                    }
                }
                return proveedorEnEscena;
            }
            else
            {
                return null;
            }
        }

        // Recupera el nombre de la escena sustuyendo caracteres extraños
        public string FormateaNombreEscena(string nombre)
        {
            // Replaces the path separators / and \, plus comma, semicolon and double quote, with
            // '-'; for example, A/B;C becomes A-B-C. Other characters pass through unchanged.
            nombre = nombre.Replace('/', '-');
            nombre = nombre.Replace('\\', '-');
            nombre = nombre.Replace(',', '-');
            nombre = nombre.Replace(';', '-');
            nombre = nombre.Replace('"', '-');
            return nombre;
        }
    }
}
