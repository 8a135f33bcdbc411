/*
 * Keeps Familia items for the catalog's family table, each built with this table as its parent so
 * that it shares the catalog, file and key. Carga reads the code in column 0 of each line and
 * loads a family by it. AddNueva and the AddWrite methods write a family first and add it to the
 * list after, and WriteAll writes every family and its finish types back. Rank is shared state:
 * the add methods set it, and the string AddWriteByReferencia writes to it.
 */
using System.Collections.Generic;
using KD.SDK;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaFamilias : List<Familia>
    {
        Appli _Appli = null;
        Catalog _Catalog;
        int _Rank = 0;
        string _FicheroCatalogo = "";
        string _ClaveCatalogo = "";

        /// <summary>
        /// Without an Appli, NFamilias returns 0, so Carga adds nothing.
        /// </summary>
        public TablaFamilias()
        {
 
        }
        public TablaFamilias(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            _Catalog = appli.Catalog;
            _Appli = appli;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
        }

        public Appli CurrentAppli
        {
            get {return _Appli;}
        }

        public Catalog CurrentCatalog
        {
            get { return _Catalog; }
        }
        
        public int Rank
        {
            get { return _Rank; }
            set { _Rank = value; }
        }

        public string FicheroCatalogo
        {
            get { return _FicheroCatalogo; }
            set { _FicheroCatalogo = value; }
        }

        public string ClaveCatalogo
        {
            get { return _ClaveCatalogo; }
            set { _ClaveCatalogo = value; }
        }

        public int NFamilias
        {
            get 
            {
                if (_Appli != null)
                    return _Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.TypeIdFamilia);
                else 
                    return 0;
            }
        }

        public void Carga()
        {
            // NFamilias is asked for again on every pass of the loop.
            for (int x = 0; x < NFamilias; x++)
            {
                string codigo = _Catalog.TableGetLineInfo(CatalogEnum.TableId.TypeIdFamilia, -1, x, 0);
                Familia f = new Familia(this);
                f.CargaFamiliaByCode(codigo);
                this.Add(f);
            }
        }

        public void Add(string codigo, string referencia, int nb)
        {
            Familia f = new Familia(codigo, referencia, nb, this);
            this.Add(f);
        }


        public void AddNueva(string codigo, string referencia, int nb, bool insert = false)
        {
            Familia f = new Familia(codigo, referencia, nb, this);
            // The current line count is the next free line, so with 5 families the new one gets
            // Rank 5.
            f.Rank = NFamilias;
            if (insert == false)
                this.AddWriteByReferencia(f);
            else
                this.AddWriteByCodigo(f);
        }

        public void AddWriteByReferencia(Familia familia)
        {
            this.Rank = familia.Rank;
            // Written with rank 0 and the family's Rank as its line before the family joins the
            // list.
            familia.WriteByReferencia(0, this.Rank);
            this.Add(familia);
           
        }

        public void AddWriteByCodigo(Familia familia)
        {
            this.Rank = familia.Rank;
            familia.WriteByCodigo(0, this.Rank);
            this.Add(familia);

        }

        public void AddWriteByReferencia(string codigo, string referencia, int nb)
        {
            Familia familia = new Familia(codigo, referencia, nb, this);
            // Uses the stored Rank as it stands, as left by AddNueva, the Familia overloads,
            // WriteAll or the setter.
            familia.WriteByReferencia(0, this.Rank);
            this.Add(familia);
        }

        /// <summary>
        /// A rank of 0 or more replaces the stored Rank before writing. Each family is written back
        /// to its own row.
        /// </summary>
        public void WriteAll(int rank = -1)
        {
            if (rank >= 0)
                this.Rank = rank;
            foreach(Familia familia in this)
            {
                // The stored Rank plays no part here: the write uses rank -1 with the family's
                // Rank as its line.
                familia.Write(-1, familia.Rank);
                foreach (FamiliaTipoAcabado tipoacabado in familia.TiposAcabado)
                {
                    // Cada tipo de acabado vuelve a la línea de la que Familia.CargaTiposAcabados lo lee.
                    int linea = familia.TiposAcabado.IndexOf(tipoacabado);
                    tipoacabado.WriteReferencia(familia.Rank, linea);
                    tipoacabado.WriteNum(familia.Rank, linea);
                    tipoacabado.WriteSeleccion(familia.Rank, linea);
                    tipoacabado.WriteEnlazadas(familia.Rank, linea);
                    tipoacabado.WriteCodAcabadoRef(familia.Rank, linea);
                    tipoacabado.WriteNBloques(familia.Rank, linea);
                }

            }

        }


    }
}
