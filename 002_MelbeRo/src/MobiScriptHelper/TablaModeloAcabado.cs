/*
 * Holds the rows of the MODELO_ACABADO table as ModeloAcabado objects, each tagged with its
 * cluster rank and the code of the model at that rank. The line count is cached in
 * _NModelosAcabados, where -1 means it must be fetched again. Carga reads every line once per call
 * and appends the results.
 */
using KD.SDK;
using System.Collections.Generic;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaModeloAcabado : List<ModeloAcabado>
    {
        #region Atributos

        private Appli _Appli;
        private Catalog _Catalog;
        private int _Rank = 0;

        private string _FicheroCatalogo;
        private string _ClaveCatalogo;

        private int _NModelosAcabados;
        #endregion Atributos
        #region Propiedades

        public Appli CurrentAppli { get => _Appli; }
        public Catalog CurrentCatalog { get => _Catalog; }
        public int Rank { get => _Rank; set => _Rank = value; }
        public string FicheroCatalogo { get => _FicheroCatalogo; set => _FicheroCatalogo = value; }
        public string ClaveCatalogo { get => _ClaveCatalogo; set => _ClaveCatalogo = value; }
        /// <summary>
        /// Setting true clears the cache; setting false leaves the current count.
        /// </summary>
        public bool Recarga { get => _NModelosAcabados < 0; set => _NModelosAcabados = (value) ? -1 : _NModelosAcabados; }
        public int NModelosAcabados
        {
            get
            {
                if (_NModelosAcabados < 0)
                {
                    // Without an Appli the count is 0, which is the case after the parameterless
                    // constructor.
                    _NModelosAcabados = (_Appli == null) ? 0 : this._Appli.Catalog.TableGetLinesNb(KD.SDK.CatalogEnum.TableId.MODELO_ACABADO);
                }
                return _NModelosAcabados;
            }
        }
        #endregion Propiedades

        #region Constructores

        public TablaModeloAcabado()
        {
            _NModelosAcabados = -1;
        }

        public TablaModeloAcabado(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            _NModelosAcabados = -1;
            _Catalog = appli.Catalog;
            _Appli = appli;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
        }
        #endregion Constructores

        #region Funciones

        public int Carga()
        {
            int nModelosAcabados = NModelosAcabados;
            // Calling Carga again appends a second copy of every row.
            for (int j = 0; j < nModelosAcabados; j++)
            {
                ModeloAcabado ma = new ModeloAcabado(this);
                ma.Read(-1, j);
                if (j > 0)
                {
                    ma.Rank = _Catalog.TableGetClusterRankFromLineRank(KD.SDK.CatalogEnum.TableId.MODELO_ACABADO, j);
                }
                else
                {
                    ma.Rank = 0;
                }
                // The model code is column 0 of the model at the same rank as the finishes'
                // cluster (one MODELO_REFERENCIA cluster a model), which is what
                // AcabadosModelo(string) matches on.
                int modeloRank = ma.Rank;
                string codigo = _Catalog.TableGetLineInfo(KD.SDK.CatalogEnum.TableId.MODELO, 0, modeloRank, 0).ToString();
                ma.ModeloCodigo = codigo;
                this.Add(ma);
            }
            return nModelosAcabados;
        }

        #endregion Funciones
    }
}
