using System.Collections.Generic;
using System.Linq;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// Grouped prices with the same group and value, and ungrouped prices with the same column
    /// title, are kept only once.
    /// </summary>
    public class ListaArticuloPrecioGrupo : List<ArticuloPrecioGrupo>
    {
        private ArticuloPrecioGrupo _PrecioColumnaInit;

        /// <summary>
        /// Precio de la primera columna del Precio
        /// </summary>
        public ArticuloPrecioGrupo PrecioColumnaInit
        {
            get
            {
                return _PrecioColumnaInit;
            }
        }

        /// <summary>
        /// Devuelve la lista de precios de cada grupo, que sean efectivos
        /// </summary>
        public List<ArticuloPrecioGrupo> EfectivePriceList
        {
            get
            {
                //precios ordenados, ordenados individualmente, descartando los que no sean efectivos
                List<ArticuloPrecioGrupo> precioLista = this.Where(x => x.GroupsExists).OrderBy(x => x.GroupInt).ToList(); 

                // Ungrouped prices are used only when no grouped price exists.
                if(precioLista == null || precioLista.Count == 0)
                    precioLista = this.Where(x => !x.GroupsExists).ToList();

                if (precioLista == null || precioLista.Count == 0)
                {
                    if (precioLista == null)
                        precioLista = new List<ArticuloPrecioGrupo>();

                    // With neither kind present the result holds only the "Precio" column, which
                    // is null if that column was never added.
                    precioLista.Add(PrecioColumnaInit);
                }

                return precioLista;
            }
        }

        /// <summary>
        /// Añade un articulo+precio, descarta duplicados.
        /// </summary>
        /// <param name="columnTitle">Nombre de la columna del precio en la tabla del catalogo</param>
        /// <param name="price">Valor del precio</param>
        /// <param name="group">Nombre del grupo al que pertenece el precio</param>
        public ArticuloPrecioGrupo Add(string columnTitle, string price, string group = "")
        {
            //si no lo hago asi, el valor solo se copia en las global variable, y la referencia sigue leyendo el viejo y se pierde la informacion de la función.
            ArticuloPrecioGrupo localArticulpoPrecioGrupo = new ArticuloPrecioGrupo(columnTitle, price, group);
            // The "Precio" column is kept apart from the list, and a later "Precio" replaces it.
            if (columnTitle == "Precio")
            {
                this._PrecioColumnaInit = localArticulpoPrecioGrupo;
            }
            else
            {
                bool insertarLocally = false;

                if (!(this.Where(x => x.Group == localArticulpoPrecioGrupo.Group && x.Price == localArticulpoPrecioGrupo.Price).Any()) && !string.IsNullOrEmpty(localArticulpoPrecioGrupo.Group))
                {
                    // A grouped price that is empty or "0" is dropped.
                    if (!(string.IsNullOrEmpty(price)) && price != "0")
                    {
                        //no existe un group igual en la lista, lo agregamos
                        this.Add(localArticulpoPrecioGrupo);
                        insertarLocally = true;
                    }
                }
                else if (!string.IsNullOrEmpty(price) && !(this.Where(x => x.ColumnTitle == localArticulpoPrecioGrupo.ColumnTitle).Any()) && string.IsNullOrEmpty(localArticulpoPrecioGrupo.Group))
                {
                    //no existe group en la lista, y tenemos que añadirlo sin group. (Actualmente estariamos filtrando de un 500 columnas a 4 precios posibles)
                    this.Add(localArticulpoPrecioGrupo);
                    insertarLocally = true;
                }

                if (!insertarLocally) //es igual al anterior, descartamos el local
                {
                    localArticulpoPrecioGrupo = null;
                }
            }

            // Null when the price was not added, so callers can tell a dropped value.
            return localArticulpoPrecioGrupo;
        }


        public ArticuloPrecioGrupo PriceByGroup(string group)
        {
            // Returns the first match in list order, or null when no price has that group.
            return this.Where(x => x.Group == group).FirstOrDefault();
        }
    }

    public class ArticuloPrecioGrupo
    {
        private string _Price;
        public string Price
        {
            get { return _Price; }
            set { _Price = value; }
        }

        private string _Group;
        public string Group
        {
            get
            {
                if (_Group == null)
                {
                    _Group = "";
                }
                return _Group;
            }
            set
            {
                _Group = value;
            }
        }

        public int GroupInt
        {
            get
            {
                int groupNumber = 0;
                // Any integer string parses, including negatives; only text that is not an integer
                // gives -1.
                if (int.TryParse(this.Group, out groupNumber)) //si pasa el filtro es que es un numero válido, de 0 a x ( -1001 sería invalido)
                {
                    return groupNumber;
                }
                return -1;
            }
        }

        private string _ColumnTitle;
        public string ColumnTitle
        {
            get { return _ColumnTitle; }
            set
            {
                _ColumnTitle = value;
                ExtractGroup(_ColumnTitle);
            }
        }

        public bool GroupsExists
        {
            get
            {
                return !string.IsNullOrEmpty(this._Group);
            }
        }

        public ArticuloPrecioGrupo(string columntitle, string price, string group = "")
        {
            // Set first so a group taken from the title wins over the group argument.
            this.ColumnTitle = columntitle;

            if (string.IsNullOrEmpty(_Group))
            {
                this._Group = group;
            }
            this._Price = price;
        }

        private void ExtractGroup(string columnTitle)
        {
            // Text after the first colon, up to the first space, is the group; "P:3 X" gives "3".
            // A colon at position 0 is ignored, and null throws.
            int index = columnTitle.IndexOf(":");
            if (index > 0)
            {
                string group = columnTitle.Substring(index + 1);
                int spaceIndex = group.IndexOf(" ");
                if (spaceIndex >= 0)
                {
                    group = group.Substring(0, spaceIndex);
                }
                _Group = group;
            }
        }
    }
}
