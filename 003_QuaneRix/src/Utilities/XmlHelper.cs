/*
 * Wraps a loaded XDocument with name-based lookups used by derived readers such as
 * SupplierXmlHelper. The document is kept in _Doc, and all queries go through it rather than
 * through the inherited XDocument. Inicializa loads it and shows an error message box on failure,
 * while setting Ruta loads it and lets errors propagate. The single-node lookups reload from _Ruta
 * when _Doc is null, and the value and attribute helpers turn missing nodes into empty strings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Windows.Forms;


namespace QuaneRix.Utilities
{
    public class XmlHelper:XDocument
    {
        private XDocument _Doc = null;
	    private string _Ruta = null;

        public XmlHelper()
        {

        }
	
	    public XmlHelper(string ruta)
	    {
            Inicializa(ruta);
	    }
	
	    /// <summary>
	    /// On failure _Doc stays as it was and _Ruta is not set; the error appears only in the
	    /// message box.
	    /// </summary>
	    protected void Inicializa(string ruta)
	    {
            try
            {
                _Doc = System.Xml.Linq.XDocument.Load(ruta);
            }
            catch (Exception)
            {
                MessageBox.Show("Error de configuración. No se han podido cargar los datos de escena, almacén o proveedor. Por favor, revisa la configuración.",
                    "Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
	    }

        public virtual string Ruta
        {
            get
            {
                return _Ruta;
            }
            set
            {
                _Ruta = value;
                // Loading here throws on a missing or malformed file, unlike Inicializa.
                Cargar(_Ruta);
            }
        }

        private void Cargar(string ruta)
        {
            _Doc = XDocument.Load(ruta);
        }

        protected string ValorDeNodoPorNombre(string nombre)
        {
            XElement elem = ObtenerNodoPorNombre(nombre);
            // XElement.Value joins all descendant text, so <Name>A<b>B</b></Name> gives "AB".
            return elem == null ? "" : elem.Value;
        }

        protected string ValorDeNodoPorNombreEnElement(string nombre, XElement elem)
        {
            XElement elem2 = ObtenerNodoPorNombreEnElement(nombre, elem);
            return elem2 == null ? "" : elem2.Value;
        }

        public XElement ObtenerNodoPorValorDeAtributoEnElement(string nombreNodo, XElement elem, XAttribute attr)
        {
            List<XAttribute> arrAttrs = new List<XAttribute>();
            arrAttrs.Add(attr);
            return ObtenerNodoPorValoresDeAtributosEnElement(nombreNodo, elem, arrAttrs);
        }

        /// <summary>
        /// Returns the first child named nombreNodo whose attributes match every given name and
        /// value, or null. Checking stops at the first mismatch, so attrs Code="7" and Type="x"
        /// match &lt;Supplier Code="7" Type="x"&gt; but not &lt;Supplier Code="7"&gt;. An empty
        /// attrs list matches the first child.
        /// </summary>
        public XElement ObtenerNodoPorValoresDeAtributosEnElement(string nombreNodo, XElement elem, List<XAttribute> attrs)
        {
            XElement elemRet = null;
            List<XElement> nodes = ObtenerNodosPorNombreEnElement(nombreNodo, elem);

            foreach (XElement node in nodes)
            {
                int numAttrsOK = 0;
                foreach (XAttribute attr in attrs)
                {
                    if (node.Attribute(attr.Name) != null 
                        && node.Attribute(attr.Name).Value == attr.Value)
                    {
                        numAttrsOK += 1;
                    }
                    else
                        break;
                }

                // A node counts only when no attribute check failed.
                if (numAttrsOK == attrs.Count)
                {
                    elemRet = node;
                    break;
                }


            }
            return elemRet;
        }

        public XElement ObtenerNodoPorNombre(string nombre)
        {
            if (_Doc == null)
                 Cargar(_Ruta);
            
            // Elements on a document yields only its root, so this finds nombre only when it is
            // the root element's name.
            XElement element = (from elementos in _Doc.Elements(nombre)
                               select elementos).FirstOrDefault();
            return element;
        }

        public XElement ObtenerNodoPorNombreEnElement(string nombre, XElement element)
        {
            if (_Doc == null)
                Cargar(_Ruta);

            XElement elem = null;
            if (element != null)
            {
                // Only direct children are searched, not deeper descendants.
                elem = (from elementos in element.Elements(nombre)
                        select elementos).FirstOrDefault();
            }

            return elem;
        }

        public List<XElement> ObtenerNodosPorNombre(string nombre)
        {
            IEnumerable<XElement> element = null;
            // Like ObtenerNodoPorNombre, this can return at most the root element.
            if (_Doc.Elements(nombre) != null)
                element = (from elementos in _Doc.Elements(nombre)
                                select elementos);

            return element == null ? new List<XElement>() : element.ToList();
        }

        public List<XElement> ObtenerNodosPorNombreEnElement(string nombre, XElement element)
        {
            IEnumerable<XElement> elem = null;

            // A null parent gives an empty list, which lets calls chain on lookups that found
            // nothing.
            if (element != null)
            {
                if (element.Elements(nombre) != null)
                    elem = (from elementos in element.Elements(nombre)
                            select elementos);
            }

            return elem == null ? new List<XElement>() : elem.ToList();
        }

        protected string ObtenerAtributo(string atributo, string elementoXml)
        {
            XElement elem = ObtenerNodoPorNombre(elementoXml);
            return elem == null ? string.Empty : ObtenerAtributoPorNombre(atributo, elem);
        }

        protected string ObtenerAtributoEnElement(string atributo, string elementoXml, XElement elem)
        {
            XElement elem2 = ObtenerNodoPorNombreEnElement(elementoXml, elem);
            return elem2 == null ? string.Empty : ObtenerAtributoPorNombre(atributo, elem2);
        }

        public string ObtenerAtributoPorNombre(string nombre, XElement elemento)
        {
            // elemento must not be null; the callers in this class check before calling.
            XAttribute attr = elemento.Attribute(nombre);

            return attr == null ? string.Empty : attr.Value;
        }
    }
}
