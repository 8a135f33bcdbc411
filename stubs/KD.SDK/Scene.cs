// Stand-in for the CAD host's SDK: the scene, a tree of objects with integer ids, their info
// fields, scripts and custom info. The host's part loads it from the scene XML (FileImportXML)
// and FileExportXML writes it back in the same form, with the objects' current values; an item's
// elements keep the scene export's order (CamposOrden). What the export has no element for is
// kept in the stand-in's own elements, read back on import:
//   <Info Id="n">value</Info>              an info field outside CamposXml (n: its number)
//   <CustomInfo Key="k">value</CustomInfo> custom info of the item, or of the scene under <Scene>
//   <PlacedDescription>                    the description the object was placed with, when the
//                                          current one differs (ObjectRestoreDescription)
// Script blocks: ObjectSetScript places, as children of the object, the block of each "&<code>"
// token that the new script adds (unless a child already has that block code) and removes a
// child of each token it drops. A placed block takes from the catalogue loaded in the session
// its block code, its first article's reference (Reference and KeyRef), that article's price
// (column 2 of the price table, PurchasePrice) and the block's description, and is marked as
// the plug-in reads a block placed by a script: OI_CUSTOM_INFO4 "1" (placed by the program) and
// OI_CUSTOM_INTEGER15 "1" (active).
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

        // An item's elements in the order of the scene export; others go before them.
        private static readonly string[] CamposOrden =
        {
            "ItemId", "XmlParentItemId", "Script", "Info", "CustomInfo", "PlacedDescription", "BlockCode", "CatalogName",
            "Description", "SupplierId", "SupplierCode", "SupplierName", "Quantity", "Dx", "Dy", "Dz", "DxOrder", "DyOrder",
            "DzOrder", "PurchasePrice", "SellPrice", "Topic", "Layer", "Model", "Detail", "SubItems"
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
            var anteriores = Bloques(obj.Script);
            obj.Script = script ?? "";
            var nuevos = Bloques(obj.Script);
            foreach (string codigo in anteriores.Except(nuevos))
            {
                int hijo = obj.Hijos.FirstOrDefault(h => ObjectGetInfo(h, SceneEnum.ObjectInfo.OI_BLOCKCODE) == codigo);
                if (hijo > 0)
                    Quita(hijo);
            }
            foreach (string codigo in nuevos.Except(anteriores))
            {
                if (!obj.Hijos.Any(h => ObjectGetInfo(h, SceneEnum.ObjectInfo.OI_BLOCKCODE) == codigo))
                    ColocaBloque(obj, codigo);
            }
            return true;
        }

        private static List<string> Bloques(string script)
        {
            return System.Text.RegularExpressions.Regex.Matches(script, "&([^\\s&]+)").Cast<System.Text.RegularExpressions.Match>()
                .Select(m => m.Groups[1].Value).Distinct().ToList();
        }

        /// <summary>
        /// Places the block of that code, from the catalogue loaded in the session, as a child of
        /// the object; nothing when the catalogue has no such block.
        /// </summary>
        private void ColocaBloque(Objeto padre, string codigo)
        {
            Catalog catalogo = Appli.Sesion.Catalog;
            int linea = catalogo.TableGetLineRankFromCode(CatalogEnum.TableId.Block, -1, 0, codigo);
            if (linea < 0)
                return;
            string referencia = catalogo.TableGetLineInfo(CatalogEnum.TableId.Article, linea, 0, 0);
            var obj = new Objeto { Id = _Objetos.Keys.Max() + 1, Padre = padre.Id, Heading = padre.Heading, Elemento = new XElement("SubItem") };
            obj.Info[(int)SceneEnum.ObjectInfo.OI_BLOCKCODE] = codigo;
            obj.Info[(int)SceneEnum.ObjectInfo.OI_REF] = referencia;
            obj.Info[(int)SceneEnum.ObjectInfo.OI_REFCODE] = referencia;
            obj.Info[(int)SceneEnum.ObjectInfo.OI_CST_STR_7] = catalogo.TableGetLineInfo(CatalogEnum.TableId.TUNOPRECIO, -1,
                catalogo.TableGetLineRankFromName(CatalogEnum.TableId.TUNOPRECIO, -1, 0, referencia), 2);
            obj.Info[(int)SceneEnum.ObjectInfo.OI_CUSTOM_STRING10] = obj.DescripcionOriginal = catalogo.TableGetLineInfo(CatalogEnum.TableId.Block, -1, linea, 8);
            obj.Info[(int)SceneEnum.ObjectInfo.OI_CUSTOM_INFO4] = "1";
            obj.Info[(int)SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15] = "1";
            _Objetos[obj.Id] = obj;
            padre.Hijos.Add(obj.Id);
        }

        private void Quita(int id)
        {
            foreach (int hijo in Hijos(id, true))
                _Objetos.Remove(hijo);
            _Objetos[_Objetos[id].Padre].Hijos.Remove(id);
            _Objetos.Remove(id);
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
            LeeCustomInfo(_Cabecera, _CustomInfo);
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
            foreach (XElement info in item.Elements("Info"))
                obj.Info[(int)info.Attribute("Id")] = info.Value;
            LeeCustomInfo(obj.Elemento, obj.CustomInfo);
            obj.Info[(int)SceneEnum.ObjectInfo.OI_LAYER] = (string)item.Element("Layer")?.Attribute("Code") ?? "";
            obj.Topic = (string)item.Element("Topic")?.Attribute("Code") ?? "";
            obj.Script = (string)item.Element("Script") ?? "";
            obj.DescripcionOriginal = (string)item.Element("PlacedDescription") ?? obj.Info[(int)SceneEnum.ObjectInfo.OI_CUSTOM_STRING10];
            obj.Elemento.Elements().Where(e => e.Name == "Info" || e.Name == "PlacedDescription").Remove();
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

        /// <summary>
        /// Reads the element's CustomInfo children into the dictionary and takes them out.
        /// </summary>
        private static void LeeCustomInfo(XElement elemento, Dictionary<string, string> customInfo)
        {
            foreach (XElement info in elemento.Elements("CustomInfo"))
                customInfo[(string)info.Attribute("Key")] = info.Value;
            elemento.Elements("CustomInfo").Remove();
        }

        private static IEnumerable<XElement> CustomInfo(Dictionary<string, string> customInfo)
        {
            return customInfo.Select(c => new XElement("CustomInfo", new XAttribute("Key", c.Key), c.Value));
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
            raiz.Add(CustomInfo(_CustomInfo));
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
            int[] enXml = CamposXml.Select(c => (int)c.Key).Concat(new[] { (int)SceneEnum.ObjectInfo.OI_LAYER }).ToArray();
            item.Add(obj.Info.Where(i => !enXml.Contains(i.Key)).Select(i => new XElement("Info", new XAttribute("Id", i.Key), i.Value)));
            item.Add(CustomInfo(obj.CustomInfo));
            if (obj.DescripcionOriginal != ObjectGetInfo(obj.Id, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10))
                item.Add(new XElement("PlacedDescription", obj.DescripcionOriginal));
            if (obj.Hijos.Count > 0)
                item.Add(new XElement("SubItems", obj.Hijos.Select(h => Exporta(_Objetos[h], "SubItem"))));
            item.ReplaceNodes(item.Elements().OrderBy(e => Array.IndexOf(CamposOrden, e.Name.LocalName)).ToList());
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
