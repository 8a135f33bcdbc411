// Stand-in for the CAD host's SDK: the scene, a tree of objects with integer ids, their info
// fields, scripts and custom info. The host's part loads it from the scene XML (FileImportXML)
// and FileExportXML writes it back in the same form, with the objects' current values.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace KD.SDK
{
    public class Scene
    {
        private class Objeto
        {
            public int Id;
            public int Padre = -1;
            public List<int> Hijos = new List<int>();
            public Dictionary<int, string> Info = new Dictionary<int, string>();
            public Dictionary<string, string> CustomInfo = new Dictionary<string, string>();
            public string Script = "";
            public string DescripcionOriginal = "";
            public string Topic = "";
            public XElement Elemento;
            public int Heading;
        }

        private readonly Dictionary<int, Objeto> _Objetos = new Dictionary<int, Objeto>();
        private readonly Dictionary<string, string> _CustomInfo = new Dictionary<string, string>();
        private XElement _Cabecera = new XElement("Scene");
        private List<XElement> _Headings = new List<XElement>();
        private int _ObjetoActivo = -1;

        /// <summary>
        /// The host's part: the unit of the scene's lengths ("mm" or "cm").
        /// </summary>
        public string Unit { get; set; } = "mm";

        // Info fields that the export writes: attribute (@) or element of the item.
        private static readonly KeyValuePair<SceneEnum.ObjectInfo, string>[] CamposXml =
        {
            Campo(SceneEnum.ObjectInfo.OI_REF, "@Reference"),
            Campo(SceneEnum.ObjectInfo.OI_REFCODE, "@KeyRef"),
            Campo(SceneEnum.ObjectInfo.OI_CODE, "@Code"),
            Campo(SceneEnum.ObjectInfo.ObjectToLink, "@ArticleRef"),
            Campo(SceneEnum.ObjectInfo.OI_BLOCKCODE, "BlockCode"),
            Campo(SceneEnum.ObjectInfo.objectCatalogName, "CatalogName"),
            Campo(SceneEnum.ObjectInfo.OI_CUSTOM_STRING10, "Description"),
            Campo(SceneEnum.ObjectInfo.OI_CST_INT32_3, "Quantity"),
            Campo(SceneEnum.ObjectInfo.OI_CST_STR_7, "PurchasePrice"),
            Campo(SceneEnum.ObjectInfo.Width, "Dx"),
            Campo(SceneEnum.ObjectInfo.Depth, "Dy"),
            Campo(SceneEnum.ObjectInfo.Height, "Dz"),
        };

        private static KeyValuePair<SceneEnum.ObjectInfo, string> Campo(SceneEnum.ObjectInfo info, string nombre)
        {
            return new KeyValuePair<SceneEnum.ObjectInfo, string>(info, nombre);
        }

        #region Objetos
        private Objeto Obj(int id)
        {
            Objeto obj;
            return _Objetos.TryGetValue(id, out obj) ? obj : null;
        }

        public int GetActiveObject()
        {
            return _ObjetoActivo;
        }

        /// <summary>
        /// The host's part: the object the user has selected.
        /// </summary>
        public void SetActiveObject(int id)
        {
            _ObjetoActivo = id;
        }

        public int ObjectGetParentId(int id)
        {
            Objeto obj = Obj(id);
            return obj == null ? -1 : obj.Padre;
        }

        private List<int> Hijos(int id, bool recursive)
        {
            var lista = new List<int>();
            Objeto obj = Obj(id);
            if (obj != null)
            {
                foreach (int hijo in obj.Hijos)
                {
                    lista.Add(hijo);
                    if (recursive)
                        lista.AddRange(Hijos(hijo, true));
                }
            }
            return lista;
        }

        public int ObjectGetChildrenNb(int id, bool recursive)
        {
            return Hijos(id, recursive).Count;
        }

        public int ObjectGetChildId(int id, int rank, bool recursive)
        {
            var hijos = Hijos(id, recursive);
            return rank >= 0 && rank < hijos.Count ? hijos[rank] : -1;
        }

        public string ObjectGetInfo(int id, SceneEnum.ObjectInfo info)
        {
            Objeto obj = Obj(id == (int)SceneEnum.SpecialObject.objectLast ? (_Objetos.Count > 0 ? _Objetos.Keys.Max() : -1) : id);
            string valor;
            return obj != null && obj.Info.TryGetValue((int)info, out valor) ? valor : "";
        }

        public bool ObjectSetInfo(int id, string value, SceneEnum.ObjectInfo info)
        {
            Objeto obj = Obj(id);
            if (obj == null)
                return false;
            obj.Info[(int)info] = value ?? "";
            return true;
        }

        public string ObjectGetScript(int id)
        {
            Objeto obj = Obj(id);
            return obj == null ? "" : obj.Script;
        }

        public bool ObjectSetScript(int id, string script)
        {
            Objeto obj = Obj(id);
            if (obj == null)
                return false;
            obj.Script = script ?? "";
            return true;
        }

        public string ObjectGetCustomInfo(int id, string key)
        {
            Objeto obj = Obj(id);
            string valor;
            return obj != null && obj.CustomInfo.TryGetValue(key, out valor) ? valor : "";
        }

        public bool ObjectSetCustomInfo(int id, string value, string key)
        {
            Objeto obj = Obj(id);
            if (obj == null)
                return false;
            obj.CustomInfo[key] = value ?? "";
            return true;
        }

        /// <summary>
        /// Puts back the description the object had when it was placed.
        /// </summary>
        public bool ObjectRestoreDescription(int id)
        {
            Objeto obj = Obj(id);
            return obj != null && ObjectSetInfo(id, obj.DescripcionOriginal, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
        }

        public string SceneGetCustomInfo(string key)
        {
            string valor;
            return _CustomInfo.TryGetValue(key, out valor) ? valor : "";
        }

        public bool SceneSetCustomInfo(string value, string key)
        {
            _CustomInfo[key] = value ?? "";
            return true;
        }

        /// <summary>
        /// The height of the scene's bounding volume (the tallest object) with its unit.
        /// </summary>
        public string SceneGetInfo(SceneEnum.SceneInfo info)
        {
            double alto = 0, valor;
            foreach (Objeto obj in _Objetos.Values)
            {
                if (double.TryParse(ObjectGetInfo(obj.Id, SceneEnum.ObjectInfo.Height), NumberStyles.Float, CultureInfo.InvariantCulture, out valor))
                    alto = Math.Max(alto, valor);
            }
            return alto.ToString(CultureInfo.InvariantCulture) + " " + Unit;
        }
        #endregion

        #region XML
        /// <summary>
        /// The host's part: loads the scene from its XML, one object for each item and sub-item.
        /// </summary>
        public void FileImportXML(string path)
        {
            XElement raiz = XDocument.Load(path).Root;
            _Objetos.Clear();
            _CustomInfo.Clear();
            _Headings = raiz.Element("Headings") == null ? new List<XElement>() : raiz.Element("Headings").Elements("Heading").Select(h => new XElement(h)).ToList();
            _Cabecera = new XElement(raiz);
            _Cabecera.Elements("Headings").Remove();
            for (int h = 0; h < _Headings.Count; h++)
            {
                XElement items = _Headings[h].Element("Items");
                _Headings[h].Elements("Items").Remove();
                if (items != null)
                {
                    foreach (XElement item in items.Elements("Item"))
                        Importa(item, -1, h);
                }
            }
            _ObjetoActivo = _Objetos.Count > 0 ? _Objetos.Keys.Min() : -1;
        }

        private void Importa(XElement item, int padre, int heading)
        {
            int id;
            if (!int.TryParse((string)item.Element("ItemId"), out id) || _Objetos.ContainsKey(id))
                id = _Objetos.Count == 0 ? 1 : _Objetos.Keys.Max() + 1;
            var obj = new Objeto { Id = id, Padre = padre, Heading = heading, Elemento = new XElement(item) };
            obj.Elemento.Elements("SubItems").Remove();
            foreach (var campo in CamposXml)
                obj.Info[(int)campo.Key] = Lee(item, campo.Value);
            obj.Info[(int)SceneEnum.ObjectInfo.OI_LAYER] = (string)item.Element("Layer")?.Attribute("Code") ?? "";
            obj.Topic = (string)item.Element("Topic")?.Attribute("Code") ?? "";
            obj.Script = (string)item.Element("Script") ?? "";
            obj.DescripcionOriginal = obj.Info[(int)SceneEnum.ObjectInfo.OI_CUSTOM_STRING10];
            _Objetos[id] = obj;
            if (padre >= 0)
                _Objetos[padre].Hijos.Add(id);
            XElement subItems = item.Element("SubItems");
            if (subItems != null)
            {
                foreach (XElement subItem in subItems.Elements("SubItem"))
                    Importa(subItem, id, heading);
            }
        }

        private static string Lee(XElement item, string nombre)
        {
            return nombre.StartsWith("@") ? (string)item.Attribute(nombre.Substring(1)) ?? "" : (string)item.Element(nombre) ?? "";
        }

        public bool FileExportXML(string path, bool overwrite)
        {
            var raiz = new XElement(_Cabecera);
            var headings = new XElement("Headings");
            for (int h = 0; h < _Headings.Count; h++)
            {
                var heading = new XElement(_Headings[h]);
                heading.Add(new XElement("Items", _Objetos.Values.Where(o => o.Padre < 0 && o.Heading == h).Select(o => Exporta(o, "Item"))));
                headings.Add(heading);
            }
            raiz.Add(headings);
            new XDocument(new XDeclaration("1.0", "utf-8", null), raiz).Save(path);
            return true;
        }

        private XElement Exporta(Objeto obj, string nombre)
        {
            var item = new XElement(obj.Elemento) { Name = nombre };
            item.SetElementValue("ItemId", obj.Id);
            foreach (var campo in CamposXml)
            {
                string valor = ObjectGetInfo(obj.Id, campo.Key);
                if (campo.Value.StartsWith("@"))
                    item.SetAttributeValue(campo.Value.Substring(1), valor);
                else
                    item.SetElementValue(campo.Value, valor);
            }
            Codigo(item, "Layer", ObjectGetInfo(obj.Id, SceneEnum.ObjectInfo.OI_LAYER));
            Codigo(item, "Topic", obj.Topic);
            item.SetElementValue("Script", obj.Script);
            if (obj.Padre >= 0)
                item.SetElementValue("XmlParentItemId", obj.Padre);
            item.Add(new XElement("SubItems", obj.Hijos.Select(h => Exporta(_Objetos[h], "SubItem"))));
            return item;
        }

        private static void Codigo(XElement item, string nombre, string valor)
        {
            if (item.Element(nombre) == null)
                item.Add(new XElement(nombre));
            item.Element(nombre).SetAttributeValue("Code", valor);
        }
        #endregion
    }
}
