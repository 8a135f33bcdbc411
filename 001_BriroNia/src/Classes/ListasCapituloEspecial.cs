using System;
using System.Collections.Generic;
using System.Linq;
using MelbeRo.MobiScriptHelper;

namespace BriroNia.Classes
{
    /// <summary>
    /// Los cajeos del catálogo: los bloques de los capítulos especiales cuyo código figura en la
    /// definición de cajeos (capítulo "_CAJEOS").
    /// </summary>
    public class ListaCapituloEspecialCajeo
    {
        private CapituloEspecial _Capitulo;

        public ListaCapituloEspecialCajeo(CapituloEspecial capitulo)
        {
            _Capitulo = capitulo;
        }

        private List<string> CodigosCajeo
        {
            get { return _Capitulo.BloquesCajeosDefEnCatalogo ?? new List<string>(); }
        }

        public List<Bloque> BloquesCajeos
        {
            get
            {
                return _Capitulo.Secciones.SelectMany(s => s.Bloques).Where(b => CodigosCajeo.Contains(b.Codigo)).ToList();
            }
        }

        /// <summary>
        /// El primer código de la lista que es un cajeo del catálogo, o "" si no hay ninguno.
        /// </summary>
        public string CheckCajeosInList(List<string> codigos)
        {
            return codigos.FirstOrDefault(c => CodigosCajeo.Contains(c)) ?? "";
        }
    }

    /// <summary>
    /// Las combinaciones del capítulo de especiales: bloques cuyo script nombra el mueble y el bloque
    /// que se combina con él ("BAJ CAJ1").
    /// </summary>
    public class ListaCapituloEspecialCombinacion
    {
        private CapituloEspecial _Capitulo;

        public ListaCapituloEspecialCombinacion(CapituloEspecial capitulo)
        {
            _Capitulo = capitulo;
        }

        private static string[] Codigos(Bloque bloque)
        {
            return (bloque.Script ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
        }

        public List<Bloque> BloquesCombinaciones
        {
            get
            {
                if (_Capitulo.Secciones.Count == 0)
                    return new List<Bloque>();
                return _Capitulo.Secciones[0].Bloques.Where(b => Codigos(b).Length == 2 && !b.Script.Contains("(")).ToList();
            }
        }

        /// <summary>
        /// Las combinaciones cuyo bloque combinado es un cajeo.
        /// </summary>
        public List<Bloque> BloquesCombinacionesCajeos
        {
            get
            {
                List<string> cajeos = _Capitulo.BloquesCajeosDefEnCatalogo ?? new List<string>();
                return BloquesCombinaciones.Where(b => cajeos.Contains(Codigos(b)[1])).ToList();
            }
        }

        public List<string> BloquesEnScript(string codigo)
        {
            Bloque bloque = BloquesCombinaciones.FirstOrDefault(b => b.Codigo == codigo);
            return bloque == null ? new List<string>() : Codigos(bloque).ToList();
        }

        private static string Combinado(List<Bloque> bloques, string codigo)
        {
            Bloque bloque = bloques.FirstOrDefault(b => b.Codigo == codigo || Codigos(b)[0] == codigo);
            return bloque == null ? "" : Codigos(bloque)[1];
        }

        /// <summary>
        /// El bloque que se combina con el mueble (o con la combinación) de ese código.
        /// </summary>
        public string RecuperarBloqueDeCombinacion(string codigo)
        {
            return Combinado(BloquesCombinaciones, codigo);
        }

        public string RecuperarBloqueCajeoDeCombinacion(string codigo)
        {
            return Combinado(BloquesCombinacionesCajeos, codigo);
        }

        /// <summary>
        /// El primer código de la lista que es el bloque combinado de una combinación, o "".
        /// </summary>
        public string CheckCombinacionInList(List<string> codigos)
        {
            return codigos.FirstOrDefault(c => BloquesCombinaciones.Any(b => Codigos(b)[1] == c)) ?? "";
        }

        public string CheckCajeosInList(List<string> codigos)
        {
            return codigos.FirstOrDefault(c => BloquesCombinacionesCajeos.Any(b => Codigos(b)[1] == c)) ?? "";
        }
    }

    /// <summary>
    /// Los comparadores de los artículos de la escena ya procesados.
    /// </summary>
    public class SceneItemsComparer : List<ItemComparer>
    {
    }
}
