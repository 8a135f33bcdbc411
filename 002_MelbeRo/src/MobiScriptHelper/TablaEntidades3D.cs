/*
 * Keeps a list of Entidad3D items that mirror the lines of the catalog's 3D entity table, and
 * hands each of them the catalog, file name and key given to the constructor. Carga reads every
 * line into a new entity, optionally with its primitives. The Add overloads build entities in
 * memory only, while AddWrite and AddWriteByReferencia also write the new entity through
 * Entidad3D.WriteByReferencia. Save writes the catalog back to the stored file.
 */
using System.Collections.Generic;
using System.Linq;
using KD.SDK;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// Entidades tridimensionales
    /// </summary>
    public class TablaEntidades3D : List<Entidad3D>
    {
        Catalog _Catalog;
        Appli _Appli;
        string _FicheroCatalogo;
        string _ClaveCatalogo;

        public TablaEntidades3D(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            _Appli = appli;
            _Catalog = appli.Catalog;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;

            // An empty or null file name is replaced by the catalog's nonAppFileName info, and the
            // entities and Save use that name.
            if (string.IsNullOrEmpty(_FicheroCatalogo))
            {
                _FicheroCatalogo = _Catalog.GetInfo(CatalogEnum.InfoId.nonAppFileName);
            }
        }

        /// <summary>
        /// Counts through the stored catalog, while NEntidades3D asks the Appli's catalog and gives
        /// 0 when there is no Appli.
        /// </summary>
        public int NEntidades
        {
            get { return _Catalog.TableGetLinesNb(CatalogEnum.TableId.TableIdEntity3d); }
        }

        public Catalog CurrentCatalog
        {
            get { return _Catalog; }
        }

        public string FicheroCatalogo
        {
            get { return _FicheroCatalogo; }
        }

        public string ClaveCatalogo
        {
            get { return _ClaveCatalogo; }
        }

        public int NEntidades3D
        {
            get 
            {
                if (_Appli != null)
                    return _Appli.Catalog.TableGetLinesNb(CatalogEnum.TableId.TableIdEntity3d); 
                else 
                    return 0;
            }
        }

        /// <summary>
        /// Appends to whatever the list already holds. On an empty list entity x lands at index x,
        /// which CargaPrimitivasEntidad relies on. The result is the catalog line count, not the
        /// list's Count.
        /// </summary>
        public int Carga(bool cargaPrimitivas = false)
        {
            // numero de entidades3d
            int nentidades3d = this.NEntidades3D;

            for (int x = 0; x < nentidades3d; x++)
            {
                Entidad3D entidad3d = new Entidad3D(this);
                entidad3d.Rank = x;
                // Each entity is read from line x with rank -1, and its Rank is x so later calls
                // find the same row.
                entidad3d.Read(-1, x);
                

                if(cargaPrimitivas)
                {
                    entidad3d.CargaPrimitivas(x);
                }
                Add(entidad3d);
            }
            return nentidades3d;
        }

        /// <summary>
        /// Carga las primitivas de las entidades indicadas
        /// </summary>
        /// <param name="ranks"></param>
        public void CargaPrimitivas(List<int> ranks)
        {
            int n = NEntidades3D;
            for(int x = 0; x < ranks.Count; x++)
            {
                CargaPrimitivasEntidad(ranks[x]);
            }

        }

        /// <summary>
        /// Carga las primitivas de la Entidad de rank
        /// </summary>
        /// <param name="rank"></param>
        public void CargaPrimitivasEntidad(int rank)
        {
            // The rank is both the list index and the catalog rank, so the list must be in catalog
            // order, as Carga leaves it on an empty list.
            this[rank].CargaPrimitivas(rank);
        }

        /// <summary>
        /// The source entity's Rank goes in as the rank argument, and its primitives are copied
        /// into the new entity before the write.
        /// </summary>
        public void AddWriteByReferencia(Entidad3D entidad)
        {
            this.AddWrite(entidad.Referencia, entidad.Ancho, entidad.Profundidad, entidad.Altura, entidad.Alisado, entidad.No,
                entidad.Angulo, entidad.AnguloV, entidad.Apertura, entidad.Izquierda, entidad.Cerrado, entidad.NBloques, entidad.Rank ,0, entidad.Primitivas3D);

        }
        public void AddWrite(string referencia, string ancho, string profundidad, string altura, string alisado, string no,
                string angulo, string anguloV, string apertura, string izquierda, string cerrado, string nBloques, int rank, int line)
        {
            this.Add(referencia, ancho, profundidad, altura, alisado, no, angulo, anguloV, apertura, izquierda, cerrado, nBloques);

            // Enumerable.Last is called by name because the Last property below hides the
            // extension method; the list is not empty here since Add just ran.
            Entidad3D entidad = Enumerable.Last(this);
            if (entidad != null)
            {
                // The entity is written with rank 0 and the rank argument as its line.
                entidad.WriteByReferencia(0, rank);
            }
        }



        public void AddWrite(string referencia, int ancho, int profundidad, int altura, int alisado, int no,
                            int angulo, int anguloV, int apertura, int izquierda, int cerrado, int nBloques, int rank, int line, TablaPrimitivas3D primitivas = null)
        {
            this.Add(referencia, ancho, profundidad, altura, alisado, no, angulo, anguloV, apertura, izquierda, cerrado, nBloques);

            Entidad3D entidad = Enumerable.Last(this);

            // Primitives are added before the write so that Entidad3D.Write also writes them into
            // the new line's cluster.
            if (primitivas != null)
            {
                foreach (Primitiva3D p in primitivas)
                {
                    entidad.Primitivas3D.AddPrimitiva(p);
                }
            }

            if (entidad != null)
            {
                entidad.WriteByReferencia(0, rank);
            }
        }


        /// <summary>
        /// Añade una entidad
        /// </summary>
        /// <param name="referencia"></param>
        /// <param name="ancho"></param>
        /// <param name="profundidad"></param>
        /// <param name="altura"></param>
        /// <param name="alisado"></param>
        /// <param name="no"></param>
        /// <param name="angulo"></param>
        /// <param name="anguloV"></param>
        /// <param name="apertura"></param>
        /// <param name="izquierda"></param>
        /// <param name="cerrado"></param>
        /// <param name="nBloques"></param>
        public void Add(string referencia, string ancho, string profundidad, string altura, string alisado, string no,
                        string angulo, string anguloV, string apertura, string izquierda, string cerrado, string nBloques)
        {

            int a;
            int p;
            int h;
            int al;
            int nn;
            int ang;
            int anv;
            int ape;
            int iz;
            int ce;
            int nb;

            // int.TryParse leaves 0 for text it cannot parse, so "" or "12a" become 0 while "600"
            // becomes 600.
            int.TryParse(ancho, out a);
            int.TryParse(profundidad, out p);
            int.TryParse(altura, out h);
            int.TryParse(alisado, out al);
            int.TryParse(no, out nn);
            int.TryParse(angulo, out ang);
            int.TryParse(anguloV, out anv);
            int.TryParse(apertura, out ape);
            int.TryParse(izquierda, out iz);
            int.TryParse(cerrado, out ce);
            int.TryParse(nBloques, out nb);

            Add(referencia, a, p, h, al, nn, ang, anv, ape, iz, ce, nb);
        }

        public void Add(string referencia, int ancho, int profundidad, int altura, int alisado, int no,
                        int angulo, int anguloV, int apertura, int izquierda, int cerrado, int nBloques)
        {
            Entidad3D entidad = new Entidad3D(referencia, ancho, profundidad, altura, alisado, no, angulo, anguloV, apertura, izquierda, cerrado, nBloques, this);
            this.Add(entidad);
        }


        public Entidad3D Last
        {
            get
            {
                // Gives null on an empty list instead of throwing.
                return this.LastOrDefault();
            }
        }

        public bool Save()
        {
            // Returns the catalog's own result for saving to the stored file name.
            return  _Appli.Catalog.FileSave(_FicheroCatalogo);
        }
    }
}
