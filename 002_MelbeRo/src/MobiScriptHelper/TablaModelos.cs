/*
 * Holds the rows of the MODELO table as Modelo objects and owns the finish-type and finish
 * sub-tables that models filter by rank or code. Carga with completa loads both sub-tables before
 * the models, so lookups such as Modelo.AcabadosModelo find them. Rank is shared state:
 * AddWriteByReferencia sets it from a model and passes it as the line to write at.
 * Modelo.WriteByCodigo overwrites it with the line it finds.
 */
using KD.SDK;
using System.Collections.Generic;
using System.Linq;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaModelos : List<Modelo>
    {
        #region Atributos

        private Appli _Appli;
        private Catalog _Catalog;
        private int _Rank = 0;

        private string _FicheroCatalogo;
        private string _ClaveCatalogo;

        //// Tipo de cada jbloque
        TablaModelosTipoAcabado _TiposAcabado;
        // Acabado de cada bloque
        TablaModeloAcabado _ModelosAcabados;

        #endregion Atributos

        #region Propiedades

        public Appli CurrentAppli { get => _Appli; }
        public Catalog CurrentCatalog { get => _Catalog; }
        public int Rank { get => _Rank; set => _Rank = value; }
        public string FicheroCatalogo { get => _FicheroCatalogo; set => _FicheroCatalogo = value; }
        public string ClaveCatalogo { get => _ClaveCatalogo; set => _ClaveCatalogo = value; }
        /// <summary>
        /// Read from the catalog on every access rather than cached; 0 without an Appli.
        /// </summary>
        public int NModelos
        {
            get
            {
                if(_Appli != null)
                {
                    return this._Appli.Catalog.TableGetLinesNb(KD.SDK.CatalogEnum.TableId.MODELO);
                }
                else
                {
                    return 0;
                }
            }
        }
        /// <summary>
        /// Prefers the finish sub-table's cached count and queries the catalog directly only when
        /// that sub-table is absent.
        /// </summary>
        public int NModelosAcabados
        {
            get
            {
                int ret = 0;
                if( _ModelosAcabados != null)
                {
                    ret = _ModelosAcabados.NModelosAcabados;
                }
                else
                {
                    ret = (_Appli == null) ? 0: this._Appli.Catalog.TableGetLinesNb(KD.SDK.CatalogEnum.TableId.MODELO_ACABADO);
                }
                return ret;
            }
        }

        public TablaModelosTipoAcabado TiposAcabado { get => _TiposAcabado; set => _TiposAcabado = value; }
        public TablaModeloAcabado ModelosAcabados { get => _ModelosAcabados; set => _ModelosAcabados = value; }
        #endregion Propiedades

        #region Constructores

        public TablaModelos()
        {
        }

        /// <summary>
        /// Only this constructor creates the sub-tables; the parameterless one leaves them, the
        /// Appli and the catalog null.
        /// </summary>
        public TablaModelos(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            _Catalog = appli.Catalog;
            _Appli = appli;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
            _TiposAcabado = new TablaModelosTipoAcabado(_Appli, ficheroCatalogo, claveCatalogo);
            _ModelosAcabados = new TablaModeloAcabado(_Appli, ficheroCatalogo, claveCatalogo);
        }
        #endregion Constructores

        #region Funciones

        /// <summary>
        /// Adds to the list without writing, although the Modelo constructor still reads its
        /// entities from PERFIL.
        /// </summary>
        public void Add(string codigo, int grupo, string referencia,
            string script, string descripcion, int nb, string useModelPrices)
        {
            Modelo m = new Modelo(codigo, grupo, referencia, script, descripcion, nb, useModelPrices, this);
            this.Add(m);
        }

        public void AddWriteByReferencia(Modelo modelo)
        {
            this.Rank = modelo.Rank;
            AddWriteByReferencia(modelo.Codigo, modelo.Grupo, modelo.Referencia, modelo.Script, modelo.Descripcion, modelo.Nb, modelo.UseModelPrices);
        }

        public void AddWriteByReferencia(string codigo, int grupo, string referencia,
            string script, string descripcion, int nb, string useModelPrices)
        {
            Modelo m = new Modelo(codigo, grupo, referencia, script, descripcion, nb, useModelPrices, this);
            // Writes with rank 0 and the stored Rank as the line argument.
            m.WriteByReferencia(0, Rank);
            this.Add(m);
        }

        public void AddWrite(string codigo, int grupo, string referencia,
            string script, string descripcion, int nb, string useModelPrices, int rank, int line)
        {
            Modelo m = new Modelo(codigo, grupo, referencia, script, descripcion, nb, useModelPrices, this);
            // The write result is ignored, and the model is added to the list either way.
            m.Write(rank, line);
            this.Add(m);
        }

        public void BorrarModelo(int rank, int line)
        {
            this.BorrarModelos(rank, line);
        }

        public void BorrarModelos(int rank, int line, int nModelos = 1)
        {
            Modelo modelo = new Modelo(this);
            modelo.DeleteLines(rank, line, nModelos);
        }

        public int Carga(bool completa = false)
        {
            int nModelos = NModelos;
            if (completa)
            {
                _ModelosAcabados.Carga();
                _TiposAcabado.Carga();
            }

            // Each model is read at table-wide line i and given Rank i, which the rank-based
            // finish filters compare against.
            for (int i = 0; i < nModelos; i++)
            {
                Modelo modelo = new Modelo(this);
                modelo.Read(-1, i);
                modelo.Rank = i;

                this.Add(modelo);
            }

            return nModelos;
        }

        public List<ModeloTipoAcabado> TiposAcabadosModelo(ModeloTipoAcabado modeloTipoAcabado)
        {
            return TiposAcabadosModelo(modeloTipoAcabado.Rank);
        }

        public List<ModeloAcabado> AcabadosModelo(ModeloAcabado modeloAcabado)
        {
            return AcabadosModelo(modeloAcabado.Rank);
        }
        /// <summary>
        /// These filters return whatever the sub-tables hold now, which is nothing until their
        /// Carga has run, as Carga(true) does.
        /// </summary>
        public List<ModeloTipoAcabado> TiposAcabadosModelo(int rank)
        {
            return _TiposAcabado.Where(x => x.Rank == rank).ToList();
        }

        public List<ModeloAcabado> AcabadosModelo(int rank)
        {
            return _ModelosAcabados.Where(x => x.Rank == rank).ToList();
        }

        public List<ModeloAcabado> AcabadosModelo(string modeloCodigo)
        {
            return _ModelosAcabados.Where(x => x.ModeloCodigo == modeloCodigo).ToList();
        }

        /// <summary>
        /// Saves through the Appli's catalog to the stored file name.
        /// </summary>
        public bool Save()
        {
            return _Appli.Catalog.FileSave(_FicheroCatalogo);
        }

        #endregion Funciones
    }
}
