/*
 * Loads the special-dimension chapters of a catalog file and uses them to choose replacement
 * articles for scene items whose size differs from their catalog article. The constructor reads
 * the chapters into _Secciones and parses the type, exclusion, recess and carcase lists from them.
 * For each item, GeneraComparador builds an ItemComparer and records the reference in
 * _ReferenciaActual. CompruebaEspecial or ObtenerEspecial then use that reference to pick groups
 * of special blocks by dimension code, take one article from each group, and may swap it for a
 * recess or combination block article. GeneraComparador must run before ObtenerEspecial for the
 * same item, because the block lookup splits the stored reference.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuaneRix;
using MelbeRo.MobiScriptHelper;

namespace BriroNia.Classes
{
    public class CapituloEspecial
    {
        /// <summary>
        /// Chapter names passed to TablaSecciones.LoadByName in the constructor. Later code reads
        /// the loaded sections by index: 0 holds the special blocks, 1 the drawer components and
        /// the OPESP block, 2 the exclusions, 3 the recess list and 4 the carcases.
        /// </summary>
        public const string CAPITULO_ESPECIALES = "@ESPECIALES_ves1.0";
        public const string CAPITULO_ESPECIALES_TIPOS = "@ESPECIALES_ves1.0_TIPOS";
        public const string CAPITULO_ESPECIALES_EXCLUSIONES = "@ESPECIALES_ves1.0_EXCL";
        public const string CAPITULO_ESPECIALES_CAJEOS = "@ESPECIALES_ves1.0_CAJEOS";
        public const string CAPITULO_ESPECIALES_CASCOS = "@ESPECIALES_ves1.0_CASCOS";
        public const string CAPITULO_ESPECIALES_VERSION = "@ESPECIALES_ves1.0_VERSION";

        /// <summary>
        /// This name is looked up in the catalog's resource table, and the same name is used for
        /// the exported copy in the plugin folder.
        /// </summary>
        public const string RECURSO_FICHERO_EXCLUSIONES = "ExclusionesEspeciales.ini";
        /// <summary>
        /// The constructor assigns this value to _TipoExclusion, and no other method shown writes
        /// that field.
        /// </summary>
        private const int TIPO_EXCLUSION_SE = -1;
        private const int TIPO_EXCLUSION_POR_RANK = 1;
        private const int TIPO_EXCLUSION_POR_NOMBRE = 2;

        /// <summary>
        /// These are dimension codes: N for width, L for height and R for depth. Combined codes
        /// keep the N, L, R order. RecuperaBloqueEspecial pads the code before the cabinet type so
        /// the type always starts at the fourth character. For type "T1", that gives "N__T1",
        /// "NL_T1" and "NLRT1".
        /// </summary>
        public const string ESPECIAL_EN_ANCHO = "N";
        public const string ESPECIAL_EN_ALTO = "L";
        public const string ESPECIAL_EN_FONDO= "R";
        public const string ESPECIAL_EN_ANCHO_ALTO = "NL";
        public const string ESPECIAL_EN_ANCHO_FONDO = "NR";
        public const string ESPECIAL_EN_ALTO_FONDO = "LR";
        public const string ESPECIAL_EN_ANCHO_ALTO_FONDO = "NLR";
        /// <summary>
        /// ExisteCajeo matches block codes that are "CAJ" or that start with it.
        /// </summary>
        public const string ESPECIAL_CAJEO = "CAJ";
        public const string ESPECIAL_CAJEO_ANCHO = "ECAJN";
        public const string ESPECIAL_CAJEO_ALTO = "ECAJL";
        public const string ESPECIAL_CAJEO_FONDO = "ECAJR";
        public const string ESPECIAL_CAJEO_ANCHO_ALTO = "ECAJNL";
        public const string ESPECIAL_CAJEO_ANCHO_FONDO = "ECAJNR";
        public const string ESPECIAL_CAJEO_ALTO_FONDO = "ECAJLR";
        public const string ESPECIAL_CAJEO_ANCHO_ALTO_FONDO = "ECAJNLR";
        /// <summary>
        /// ExisteDiagonal accepts only the exact code "DIA". A code such as "DIAT1" does not count.
        /// </summary>
        public const string ESPECIAL_DIAGONAL = "DIA";
        public const string ESPECIAL_DIAGONAL_ANCHO = "EDIAN";
        public const string ESPECIAL_DIAGONAL_ALTO = "EDIAL";
        public const string ESPECIAL_DIAGONAL_FONDO = "EDIAR";
        public const string ESPECIAL_DIAGONAL_ANCHO_ALTO = "EDIANL";
        public const string ESPECIAL_DIAGONAL_ANCHO_FONDO = "EDIANP";
        public const string ESPECIAL_DIAGONAL_ALTO_FONDO = "EDIALR";
        public const string ESPECIAL_DIAGONAL_ANCHO_ALTO_FONDO = "EDIANLR";

        /// <summary>
        /// Code of the block in section 1 whose script lines are parsed by OperacionesEspeciales.
        /// </summary>
        public const string OPERACIONES_ESPECIALES = "OPESP";
        /// <summary>
        /// RecuperarArticuloEspecial_v1 discards an article whose reference ends with this suffix
        /// and returns null in its place.
        /// </summary>
        public const string ARTICULO_TRAMO_SIN_INCREMENTO = "#TSI";

        private KD.SDK.Appli _Appli;
        private string _FicheroCatalogo;
        private string _Clave;
        /// <summary>
        /// Filled by CargaCapitulosEspecialesEnCatalogo. Most getters test it for null and then
        /// index it directly, so they expect the loaded sections to be present.
        /// </summary>
        private MelbeRo.MobiScriptHelper.TablaSecciones _Secciones;
        /// <summary>
        /// Replaced with a new table on every GeneraComparador call. The articles built there
        /// belong to that table.
        /// </summary>
        private MelbeRo.MobiScriptHelper.TablaArticulos _ArticulosAux;

        private MelbeRo.MobiScriptHelper.TablaBloques _BloquesAux;

        /// <summary>
        /// Collects every comparer passed to CompruebaEspecial, whether or not that comparer is
        /// special.
        /// </summary>
        private SceneItemsComparer _Comparador;
        /// <summary>
        /// Holds the last list built by ObtenerEspecial. GeneraComparador resets it to null.
        /// CompruebaEspecial keeps the previous value when the comparer is not special.
        /// </summary>
        private List<Articulo> _ArticuloEspecial;
        private List<string> _ListaTiposMueble;
        /// <summary>
        /// Tokens from the first block of section 1. MuebleConCajones searches these.
        /// </summary>
        private List<string> _ListaComponentesCajones;
        private ListaCapituloEspecialCajeo _CajeosArticulos;
        private ListaCapituloEspecialCombinacion _Combinaciones;
        private int _TipoExclusion;
        /// <summary>
        /// With Plugin.Version 1, the first entry is a mode word (BYRANK, BYNAME or BYCODE) and the
        /// rest are values. Otherwise the entries are exact codes or "*" patterns, and lines from
        /// the resource file's [Capitulos] section are added to them.
        /// </summary>
        private List<string> _ListaExclusiones;
        /// <summary>
        /// Filled only from the resource file's [Referencias] section, which happens only when
        /// Plugin.Version is not 1.
        /// </summary>
        private List<string> _ListaExclusionesReferencias;
        /// <summary>
        /// Tokens of the first block in section 3, exposed by BloquesCajeosDefEnCatalogo.
        /// </summary>
        private List<string> _ListaCajeosEnCatalogo;
        /// <summary>
        /// Holds one entry per block of section 4, keyed by block code. It is handed to every
        /// ItemComparer that GeneraComparador creates.
        /// </summary>
        private BloqueCascoEspecialLista _ListaCascosEspeciales;


        private bool? _EspecialesDefinidos;
        private Dictionary<string, List<object>> _OperacionesEspeciales;


        /// <summary>
        /// Set by GeneraComparador and split on "@" by RecuperaBloqueEspecialByCodigoEspecial. It
        /// stays null until the first comparer is generated.
        /// </summary>
        private string _ReferenciaActual;

        /// <summary>
        /// Cached answers that are null until first read while section 0 has blocks. Replacing
        /// Secciones through its setter does not clear them, so they keep values computed from the
        /// earlier sections.
        /// </summary>
        private bool? _EspecialAnchoAltoFondoDef;
        private bool? _EspecialAnchoAltoDef;
        private bool? _EspecialAnchoFondoDef;
        private bool? _EspecialAltoFondoDef;
        private bool? _EspecialAnchoDef;
        private bool? _EspecialAltoDef;
        private bool? _EspecialFondoDef;

        /// <summary>
        /// Returns a new list copy of section 0's blocks on each read, or null before sections
        /// exist.
        /// </summary>
        public List<Bloque> BloquesEspeciales
        {
            get
            {
                if (_Secciones != null)
                {
                    return (_Secciones[0].Bloques).ToList();
                }
                return null;
            }
        }

        /// <summary>
        /// Rebuilt on every read. It holds the section 0 blocks whose script has the token CAJ
        /// followed or preceded by a space, then the combination recess blocks. A script "NLT1 CAJ"
        /// matches through " CAJ", while "CAJA" alone does not. The Cajeo properties and
        /// CombinacionEspecialCajeo read this several times per call, and each read rebuilds it.
        /// </summary>
        public List<Bloque> BloquesCajeosCombinados
        {
            get
            {
                if (_Secciones != null)
                {
                    List<Bloque> bloquesCajeos = new List<Bloque>();
                    List<Bloque> cajeos = _Secciones[0].Bloques.Where(x => x.Script.Contains("CAJ ") || x.Script.Contains(" CAJ")).ToList();
                    if (cajeos != null)
                    {
                        bloquesCajeos.AddRange(_Secciones[0].Bloques.Where(x => x.Script.Contains("CAJ ") || x.Script.Contains(" CAJ")).ToList());
                    }
                    List<Bloque> bloquesCajeosCombinados = _Combinaciones.BloquesCombinacionesCajeos;
                    if (bloquesCajeosCombinados != null)
                    {
                        bloquesCajeos.AddRange(bloquesCajeosCombinados);
                    }
                    return bloquesCajeos;
                }
                return null;
            }
        }

        /// <summary>
        /// Delegates to the recess list created in the constructor. The null test only covers
        /// _Secciones.
        /// </summary>
        public List<Bloque> BloquesCajeos
        {
            get
            {
                if (_Secciones != null)
                {
                    return _CajeosArticulos.BloquesCajeos;
                }
                return null;
            }
        }

        /// <summary>
        /// The result can still be null when sections exist but section 3 had no script to parse.
        /// </summary>
        public List<string> BloquesCajeosDefEnCatalogo
        {
            get
            {
                if (_Secciones != null)
                {
                    return _ListaCajeosEnCatalogo;
                }
                return null;
            }
        }

        public List<Bloque> BloquesCombinaciones
        {
            get
            {
                if (_Secciones != null)
                {
                    return _Combinaciones.BloquesCombinaciones;
                }
                return null;
            }
        }

        /// <summary>
        /// Each read runs the section 1 search again through BloqueOperacionesEspeciales.
        /// </summary>
        public bool ExistenOperacionesEspeciales
        {
            get
            {
                return BloqueOperacionesEspeciales != null;
            }
        }

        /// <summary>
        /// Returns the first block of section 1 with code OPESP, or null when there is none. It
        /// expects _Secciones to hold at least two sections.
        /// </summary>
        public Bloque BloqueOperacionesEspeciales
        {
            get
            {
                if (_Secciones != null)
                {
                    return _Secciones[1].Bloques.Where(x => x.Codigo == OPERACIONES_ESPECIALES).FirstOrDefault();
                }
                return null;
            }
        }

        /// <summary>
        /// Parsed once and then cached, even when the result is empty. Each script line is split on
        /// spaces. The first token, with "///" removed, becomes the key, and the remaining tokens
        /// are stored as strings. For example, "///A12 X Y" gives key "A12" with values "X" and
        /// "Y".
        /// </summary>
        public Dictionary<string, List<object>> OperacionesEspeciales
        {
            get
            {
                if (_OperacionesEspeciales == null)
                {
                    _OperacionesEspeciales = new Dictionary<string, List<object>>();
                    if (BloqueOperacionesEspeciales != null)
                    {
                        // Splitting on both CRLF and LF accepts scripts with either line ending.
                        // RemoveEmptyEntries drops blank lines.
                        string[] bloques = BloqueOperacionesEspeciales.Script.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);
                        if (bloques.Count() > 0)
                        {

                            foreach (string opEspecial in bloques)
                            {
                                string[] elementos = opEspecial.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
                                // A line holding only a code and no values is skipped and produces
                                // no key.
                                if (elementos.Count() > 1)
                                {
                                    List<object> opsEspeciales = new List<object>();
                                    string codigoOperacion = elementos[0].Replace("///", "");
                                    int iElemento = 0;
                                    // Every token after the first is copied into the values list,
                                    // in order.
                                    foreach (string elemento in elementos)
                                    {
                                        if (iElemento != 0)
                                        {
                                            opsEspeciales.Add(elemento);
                                        }
                                        iElemento++;
                                    }
                                    // Dictionary.Add throws when two lines produce the same code
                                    // after "///" is removed.
                                    _OperacionesEspeciales.Add(codigoOperacion, opsEspeciales);
                                }
                            }
                        }
                    }
                }
                return _OperacionesEspeciales;
            }
        }

        public List<Articulo> ArticuloEspecial
        {
            get { return _ArticuloEspecial; }
            set { _ArticuloEspecial = value; }
        }

        /// <summary>
        /// Computed once. When _Secciones is empty the cached value stays null, which reads as false.
        /// The StartsWith("N"), "L" and "R" tests alone already cover every other listed code.
        /// </summary>
        public bool EspecialesDefinidos
        {
            get
            {
                if(_EspecialesDefinidos == null && _Secciones.Count > 0)
                {
                    _EspecialesDefinidos = false;
                    if (_Secciones[0].Bloques.Count > 0)
                    {
                        _EspecialesDefinidos = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith(ESPECIAL_EN_ANCHO_ALTO_FONDO)).Any() || //Bloques con especial de ancho, alto y fondo
                                                _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("NL__")).Any() || //Bloques con especial de ancho/alto y tipo de mueble suspendido
                                                _Secciones[0].Bloques.Where(x => x.Codigo == ESPECIAL_EN_ANCHO_ALTO).Any() || //Bloques con especial de ancho y alto
                                                _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("NR__")).Any() || //Bloques con especial de ancho/fondo y tipo de mueble suspendido
                                                _Secciones[0].Bloques.Where(x => x.Codigo == ESPECIAL_EN_ANCHO_FONDO).Any() || //Bloques con especial de ancho y fondo
                                                _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith(ESPECIAL_EN_ALTO_FONDO)).Any() || //Bloques con especial de alto y fondo
                                                _Secciones[0].Bloques.Where(x => x.Codigo == ESPECIAL_EN_ALTO_FONDO).Any() || //Bloques con especial de alto y fondo
                                                _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("N")).Any() || //Bloques con especial de ancho y tipo de mueble suspendido
                                                _Secciones[0].Bloques.Where(x => x.Codigo == "N").Any() || //Bloques con especial de ancho y el tipo a default (suspendido)
                                                _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("L")).Any() || //Bloques con especial de alto y tipo de mueble suspendido
                                                _Secciones[0].Bloques.Where(x => x.Codigo == "L").Any() || //Bloques con especial de alto y el tipo a default (suspendido)
                                                _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("R")).Any() || //Bloques con especial de fondo y tipo de mueble suspendido
                                                _Secciones[0].Bloques.Where(x => x.Codigo == "R").Any(); //Bloques con especial de fondo y el tipo a default (suspendido)
                    }
                }
                return _EspecialesDefinidos == null ? false : _EspecialesDefinidos.Value;
            }
        }

        /// <summary>
        /// True when any block code starts with "NLR". Both the bare "NLR" and a typed code such as
        /// "NLRT1" count.
        /// </summary>
        public bool EspecialAnchoAltoFondoDef
        {
            get
            {
                if (_Secciones != null && _Secciones[0].Bloques.Count > 0 && _EspecialAnchoAltoFondoDef == null)
                {
                    _EspecialAnchoAltoFondoDef = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith(ESPECIAL_EN_ANCHO_ALTO_FONDO)).Any();
                }
                return _EspecialAnchoAltoFondoDef == null ? false : _EspecialAnchoAltoFondoDef.Value;
            }
        }

        /// <summary>
        /// "NL_" matches typed codes such as "NL_T1". The exact test covers the bare "NL". A code
        /// like "NLRT1" matches neither.
        /// </summary>
        public bool EspecialAnchoAltoDef
        {
            get
            {
                if (_Secciones != null && _Secciones[0].Bloques.Count > 0 && _EspecialAnchoAltoDef == null)
                {
                    _EspecialAnchoAltoDef = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("NL_")).Any() ||
                                            _Secciones[0].Bloques.Where(x => x.Codigo == ESPECIAL_EN_ANCHO_ALTO).Any();
                }
                return _EspecialAnchoAltoDef == null ? false : _EspecialAnchoAltoDef.Value;
            }
        }

        /// <summary>
        /// Same rule as EspecialAnchoAltoDef, using "NR_" for the typed codes and "NR" for the bare
        /// code.
        /// </summary>
        public bool EspecialAnchoFondoDef
        {
            get
            {
                if (_Secciones != null && _Secciones[0].Bloques.Count > 0 && _EspecialAnchoFondoDef == null)
                {
                    _EspecialAnchoFondoDef = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("NR_")).Any() ||
                                            _Secciones[0].Bloques.Where(x => x.Codigo == ESPECIAL_EN_ANCHO_FONDO).Any();
                }
                return _EspecialAnchoFondoDef == null ? false : _EspecialAnchoFondoDef.Value;
            }
        }

        /// <summary>
        /// Same rule again, using "LR_" for the typed codes and "LR" for the bare code.
        /// </summary>
        public bool EspecialAltoFondoDef
        {
            get
            {
                if (_Secciones != null && _Secciones[0].Bloques.Count > 0 && _EspecialAltoFondoDef == null)
                {
                    _EspecialAltoFondoDef = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("LR_")).Any() ||
                                            _Secciones[0].Bloques.Where(x => x.Codigo == ESPECIAL_EN_ALTO_FONDO).Any();
                }
                return _EspecialAltoFondoDef == null ? false : _EspecialAltoFondoDef.Value;
            }
        }

        /// <summary>
        /// One-letter typed codes are padded with "__", so "N__T1" starts with "N_" and counts.
        /// "NL_T1" does not count, because its second character is L.
        /// </summary>
        public bool EspecialAnchoDef
        {
            get
            {
                if (_Secciones != null && _Secciones[0].Bloques.Count > 0 && _EspecialAnchoDef == null)
                {
                    _EspecialAnchoDef = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("N_")).Any() ||
                                        _Secciones[0].Bloques.Where(x => x.Codigo == "N").Any();
                }
                return _EspecialAnchoDef == null ? false : _EspecialAnchoDef.Value;
            }
        }

        /// <summary>
        /// Height counterpart: "L__T1" and the bare "L" count. "LR_T1" does not.
        /// </summary>
        public bool EspecialAltoDef
        {
            get
            {
                if (_Secciones != null && _Secciones[0].Bloques.Count > 0 && _EspecialAltoDef == null)
                {
                    _EspecialAltoDef = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("L_")).Any() ||
                                            _Secciones[0].Bloques.Where(x => x.Codigo == "L").Any();
                }
                return _EspecialAltoDef == null ? false : _EspecialAltoDef.Value;
            }
        }

        /// <summary>
        /// Depth counterpart: "R__T1" and the bare "R" count.
        /// </summary>
        public bool EspecialFondoDef
        {
            get
            {
                if (_Secciones != null && _Secciones[0].Bloques.Count > 0 && _EspecialFondoDef == null)
                {
                    _EspecialFondoDef = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith("R_")).Any() ||
                                            _Secciones[0].Bloques.Where(x => x.Codigo == "R").Any();
                }
                return _EspecialFondoDef == null ? false : _EspecialFondoDef.Value;
            }
        }

        /// <summary>
        /// The StartsWith test already covers the equality test. This goes through
        /// BloquesEspeciales, so it needs the sections to be loaded.
        /// </summary>
        public bool ExisteCajeo
        {
            get
            {
                bool existeCajeo = false;
                existeCajeo = BloquesEspeciales.Where(x => x.Codigo == ESPECIAL_CAJEO || x.Codigo.StartsWith(ESPECIAL_CAJEO)).Any();
                return existeCajeo;
            }
        }

        public bool ExisteDiagonal
        {
            get
            {
                bool existeDiagonal = false;
                existeDiagonal = BloquesEspeciales.Where(x => x.Codigo == ESPECIAL_DIAGONAL).Any();
                return existeDiagonal;
            }
        }

        /// <summary>
        /// This is a substring test on the script, so an N anywhere counts, including inside "NL"
        /// or "NLR". A recess script "NL CAJ" makes CajeoAncho and CajeoAlto both true.
        /// </summary>
        public bool CajeoAncho
        {
            get
            {
                if (BloquesCajeosCombinados == null)
                {
                    return false;
                }
                return BloquesCajeosCombinados.Where(x => x.Script.Contains("N") || x.Script.Contains("N_")).Any();
            }
        }
        public bool CajeoAlto
        {
            get
            {
                if (BloquesCajeosCombinados == null)
                {
                    return false;
                }
                return BloquesCajeosCombinados.Where(x => x.Script.Contains("L") || x.Script.Contains("L_")).Any();
            }
        }
        public bool CajeoFondo
        {
            get
            {
                if (BloquesCajeosCombinados == null)
                {
                    return false;
                }
                return BloquesCajeosCombinados.Where(x => x.Script.Contains("R") || x.Script.Contains("R_")).Any();
            }
        }
        public bool CajeoAnchoAlto
        {
            get
            {
                if (BloquesCajeosCombinados == null)
                {
                    return false;
                }
                // Matches scripts containing "NL". "NL_" is contained in that test, so "NLR"
                // scripts match here too.
                return BloquesCajeosCombinados.Where(x => x.Script.Contains(ESPECIAL_EN_ANCHO_ALTO) || x.Script.Contains("NL_")).Any();
            }
        }
        public bool CajeoAnchoFondo
        {
            get
            {
                if (BloquesCajeosCombinados == null)
                {
                    return false;
                }
                return BloquesCajeosCombinados.Where(x => x.Script.Contains(ESPECIAL_EN_ANCHO_FONDO) || x.Script.Contains("NR_")).Any();
            }
        }
        public bool CajeoAltoFondo
        {
            get
            {
                if (BloquesCajeosCombinados == null)
                {
                    return false;
                }
                return BloquesCajeosCombinados.Where(x => x.Script.Contains(ESPECIAL_EN_ALTO_FONDO) || x.Script.Contains("LR_")).Any();
            }
        }
        public bool CajeoAnchoAltoFondo
        {
            get
            {
                if (BloquesCajeosCombinados == null)
                {
                    return false;
                }
                // Only scripts containing "NLR" count. This is the narrowest of the recess flags.
                return BloquesCajeosCombinados.Where(x => x.Script.Contains(ESPECIAL_EN_ANCHO_ALTO_FONDO)).Any();
            }
        }

        /// <summary>
        /// The setter replaces the sections without resetting the cached flags or the parsed lists
        /// built at construction.
        /// </summary>
        public TablaSecciones Secciones
        {
            get { return _Secciones; }
            set { _Secciones = value; }
        }

        public ListaCapituloEspecialCajeo CajeosArticulos
        {
            get { return _CajeosArticulos; }
            set { _CajeosArticulos = value; }
        }

        public ListaCapituloEspecialCombinacion Combinaciones
        {
            get { return _Combinaciones; }
            set { _Combinaciones = value; }
        }

        /// <summary>
        /// The order matters: the chapters and their lists are loaded before the combination and
        /// recess lists are built with this instance. clave defaults to the empty string and is
        /// passed to every table created here.
        /// </summary>
        public CapituloEspecial(KD.SDK.Appli appli, string ficheroCatalogo, string clave = "")
        {
            _Appli = appli;
            _Clave = clave;
            _FicheroCatalogo = ficheroCatalogo;
            _BloquesAux = new TablaBloques(_Appli, _FicheroCatalogo, clave);
            _Comparador = new SceneItemsComparer();
            _TipoExclusion = TIPO_EXCLUSION_SE;
            CargaCapitulosEspecialesEnCatalogo();
            _Combinaciones = new ListaCapituloEspecialCombinacion(this);
            _CajeosArticulos = new ListaCapituloEspecialCajeo(this);
        }

        /// <summary>
        /// The catalog path is the application location plus "Catalogs\" plus the file name. Only
        /// the first block's script of sections 1 to 3 is read, while every block of section 4 is
        /// processed.
        /// </summary>
        private void CargaCapitulosEspecialesEnCatalogo()
        {
            _Secciones = new TablaSecciones(_Appli, QuaneRix.Application.Environment.Location + "Catalogs\\" + _FicheroCatalogo, _Clave);
            _Secciones.LoadByName(CAPITULO_ESPECIALES);
            _Secciones.LoadByName(CAPITULO_ESPECIALES_TIPOS);
            _Secciones.LoadByName(CAPITULO_ESPECIALES_EXCLUSIONES);
            _Secciones.LoadByName(CAPITULO_ESPECIALES_CAJEOS);
            _Secciones.LoadByName(CAPITULO_ESPECIALES_CASCOS);

            string componentes = "";
            string exclusiones = "";
            string cajeos = "";

            // Each Count test guards the index that follows it. Sections missing from the catalog
            // leave the matching string empty, and its parser is then skipped.
            if (_Secciones.Count > 1)
            {
                if (_Secciones[1].Bloques.Count > 0)
                {
                    componentes = _Secciones[1].Bloques[0].Script;
                }
            }

            if (_Secciones.Count > 2)
            {
                if (_Secciones[2].Bloques.Count > 0)
                {
                    exclusiones = _Secciones[2].Bloques[0].Script;
                }
            }

            if (_Secciones.Count > 3)
            {
                if (_Secciones[3].Bloques.Count > 0)
                {
                    cajeos = _Secciones[3].Bloques[0].Script;
                }
            }

            // The carcases are parsed before the other lists. They are independent of those lists,
            // so this order has no effect on the result.
            if (_Secciones.Count > 4)
            {
                if (_Secciones[4].Bloques.Count > 0)
                {
                    CargaComponentesCascosEspeciales(_Secciones[4].Bloques);
                }
            }

            if (!string.IsNullOrEmpty(componentes))
            {
                CargaComponentesCajonesCaceroleros(componentes);
            }

            // When exclusions are empty, the resource file is not read either, because
            // CargaComponentesExclusiones is the only caller of
            // CargaComponentesExclusionesDeRecursos.
            if (!string.IsNullOrEmpty(exclusiones))
            {
                CargaComponentesExclusiones(exclusiones);
            }

            if (!string.IsNullOrEmpty(cajeos))
            {
                CargaComponentesCajeosEnCatalogo(cajeos);
            }
        }

        /// <summary>
        /// Splits the script into _ListaTiposMueble, using the same token rules as the other lists.
        /// </summary>
        private void CargaTiposMueble(string tipos)
        {
            CargaScriptElementos(tipos, ref _ListaTiposMueble);
        }

        private void CargaComponentesCajonesCaceroleros(string compCajones)
        {
            CargaScriptElementos(compCajones, ref _ListaComponentesCajones);
        }

        /// <summary>
        /// The script tokens go in first. For versions other than 1, the resource file's
        /// [Capitulos] lines are then appended to the same list.
        /// </summary>
        private void CargaComponentesExclusiones(string compCajones)
        {
            CargaScriptElementos(compCajones, ref _ListaExclusiones);
            if (Plugin.Version != 1)
            {
                CargaComponentesExclusionesDeRecursos();
            }
        }

        /// <summary>
        /// Exports the exclusions resource to the plugin folder and reads it line by line. A
        /// bracketed line sets which list receives the lines after it. A line before any header, or
        /// after a header other than [Capitulos] or [Referencias], is ignored. Lines are compared
        /// without trimming, so " [Capitulos]" with a leading space is added as a value. A blank
        /// line inside a section is added as an empty entry.
        /// </summary>
        private void CargaComponentesExclusionesDeRecursos()
        {
            if (_ListaExclusiones == null)
            {
                _ListaExclusiones = new List<string>();
            }
            if (_ListaExclusionesReferencias == null)
            {
                _ListaExclusionesReferencias = new List<string>();
            }
            int rankFicheroEnCatalogo = _Secciones.CurrentCatalog.TableGetLineRankFromName(KD.SDK.CatalogEnum.TableId.Resources, -1, 0, RECURSO_FICHERO_EXCLUSIONES);

            // A negative rank means the catalog has no such resource, and both lists then keep
            // only what the chapter script gave.
            if (rankFicheroEnCatalogo >= 0)
            {
                string rutaFicheroExportado = Utils.Config.PathPlugin + RECURSO_FICHERO_EXCLUSIONES;
                _Appli.Catalog.FileExportResource(rankFicheroEnCatalogo, rutaFicheroExportado);
                if (System.IO.File.Exists(rutaFicheroExportado))
                {
                    List<string> lineas = System.IO.File.ReadLines(rutaFicheroExportado).ToList();
                    bool esReferencias = false;
                    bool esCapitulos = false;
                    foreach (string linea in lineas)
                    {
                        // Both flags are recomputed on every header, so "[Capitulos]" followed by
                        // "[Referencias]" switches the target list rather than enabling both.
                        bool esTipo = linea.StartsWith("[")&& linea.EndsWith("]");
                        if (esTipo)
                        {
                            esReferencias = linea == "[Referencias]";
                        }
                        if (esTipo)
                        {
                            esCapitulos = linea == "[Capitulos]";
                        }
                        if (!esTipo)
                        {
                            if (esCapitulos)
                            {
                                _ListaExclusiones.Add(linea);
                            }
                            if (esReferencias)
                            {
                                _ListaExclusionesReferencias.Add(linea);
                            }
                        }
                    }
                }
            }
        }

        private void CargaComponentesCajeosEnCatalogo(string compCajones)
        {
            if (_ListaCajeosEnCatalogo == null)
            {
                _ListaCajeosEnCatalogo = new List<string>();
            }
            CargaScriptElementos(compCajones, ref _ListaCajeosEnCatalogo);
        }

        /// <summary>
        /// Creates one carcase entry per block, keyed by the block code, and copies that block's
        /// script tokens into it. The shared buffer is cleared after each copy. Without the clear,
        /// each entry would also receive the tokens of every earlier block.
        /// </summary>
        private void CargaComponentesCascosEspeciales(TablaBloques bloques)
        {
            List<string> cascos = new List<string>();
            if (_ListaCascosEspeciales == null)
            {
                _ListaCascosEspeciales = new BloqueCascoEspecialLista();
            }
            foreach (Bloque bloque in bloques)
            {
                BloqueCascoEspecial bloqueCascoEspecial = _ListaCascosEspeciales.Add(bloque.Codigo);
                CargaScriptElementos(bloque.Script, ref cascos);
                bloqueCascoEspecial.Cascos.AddRange(cascos);
                cascos.Clear();
            }
        }

        /// <summary>
        /// Removes "/// " (with its trailing space) and splits the rest on spaces, appending the
        /// tokens to the list. For example, "/// A B  C" gives A, B and C. Newlines are not
        /// separators, so "A\nB" stays one token. The list is passed by ref so that a list created
        /// here is stored back into the caller's field.
        /// </summary>
        private void CargaScriptElementos(string elementos, ref List<string> listaElementos)
        {
            elementos = elementos.Replace("/// ", "");

            string[] tiposMuebles = elementos.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);

            if (listaElementos == null)
            {
                listaElementos = new List<string>();
            }

            foreach(string elemento in tiposMuebles)
            {
                listaElementos.Add(elemento);
            }
        }

        /// <summary>
        /// Version 1 catalogs use the mode-word lists, and every other version uses the pattern
        /// lists from chapter and resource.
        /// </summary>
        public bool ElementoExclusion(int itemId)
        {
            if (Plugin.Version != 1)
            {
                return ElementoExclusion_v2(itemId);
            }
            return ElementoExclusion_v1(itemId);
        }

        /// <summary>
        /// Exact entries in the chapter list are compared with the block code, while its "*"
        /// patterns are tested against the chapter. The reference list is consulted only when the
        /// chapter list gave no match, and it tests both exact and "*" entries against the linked
        /// object. When both lists are null, the scene is not queried and the result is false.
        /// </summary>
        public bool ElementoExclusion_v2(int itemId)
        {
            bool exclusion = false;
            if (_ListaExclusiones != null || _ListaExclusionesReferencias != null)
            {
                string capitulo = _Appli.Scene.ObjectGetInfo(itemId, KD.SDK.SceneEnum.ObjectInfo.ObjectChapterOfParam);
                string codigoReferencia = _Appli.Scene.ObjectGetInfo(itemId, KD.SDK.SceneEnum.ObjectInfo.BlockCode);
                string referencia = _Appli.Scene.ObjectGetInfo(itemId, KD.SDK.SceneEnum.ObjectInfo.ObjectToLink);

                if (_ListaExclusiones != null && _ListaExclusiones.Count > 0)
                {
                    exclusion = _ListaExclusiones.Contains(codigoReferencia);

                    if (!exclusion)
                    {
                        exclusion = ComprobarComodines(capitulo, _ListaExclusiones);
                    }
                }
                if (!exclusion && _ListaExclusionesReferencias != null && _ListaExclusionesReferencias.Count > 0)
                {
                    exclusion = _ListaExclusionesReferencias.Contains(referencia);

                    if (!exclusion)
                    {
                        exclusion = ComprobarComodines(referencia, _ListaExclusionesReferencias);
                    }
                }
            }
            return exclusion;
        }

        /// <summary>
        /// Only entries containing "*" are tested, and every "*" is removed before comparing.
        /// "*AB*" means contains, "*AB" means ends with, and "AB*" means starts with. So "*12"
        /// matches "BX12". An entry with "*" only in the middle, like "A*B", fits no branch and
        /// matches nothing. The loop stops at the first match.
        /// </summary>
        private bool ComprobarComodines(string elementoCatalogo, List<string> listaElementos)
        {
            bool comprobado = false;
            List<string> listaExclusionesConComodines = listaElementos.Where(x => x.Contains("*")).ToList();
            foreach (string exclusionConComodin in listaExclusionesConComodines)
            {
                if (exclusionConComodin.StartsWith("*") && exclusionConComodin.EndsWith("*"))
                {
                    comprobado = elementoCatalogo.Contains(exclusionConComodin.Replace("*", ""));
                }
                else if (exclusionConComodin.StartsWith("*"))
                {
                    comprobado = elementoCatalogo.EndsWith(exclusionConComodin.Replace("*", ""));
                }
                else if (exclusionConComodin.EndsWith("*"))
                {
                    comprobado = elementoCatalogo.StartsWith(exclusionConComodin.Replace("*", ""));
                }
                if (comprobado)
                {
                    break;
                }
            }
            return comprobado;
        }

        /// <summary>
        /// The first list entry selects the mode. BYRANK compares the item's block rank, as text,
        /// with every entry. BYNAME compares the localized name found through the chapter and
        /// catalog file. BYCODE compares the block code. Any other first entry returns false. For
        /// example, with "BYRANK", "12" and "40", an item whose rank is 40 is excluded.
        /// </summary>
        public bool ElementoExclusion_v1(int itemId)
        {
            bool exclusion = false;
            if (_ListaExclusiones != null)
            {
                string capitulo = _Appli.Scene.ObjectGetInfo(itemId, KD.SDK.SceneEnum.ObjectInfo.ObjectChapterOfParam);
                string tipoMueble = _Appli.Scene.ObjectGetInfo(itemId, KD.SDK.SceneEnum.ObjectInfo.BlockCode);
                string referencia = _Appli.Scene.ObjectGetInfo(itemId, KD.SDK.SceneEnum.ObjectInfo.MasterCatalogPositionId);
                string language = _Appli.GetLanguage();
                string catalogoReferencia = _Appli.CatalogGetInfo(referencia, KD.SDK.CatalogEnum.InfoId.ObjectCatalogFileName);
                string referenciaLocalizado = _Appli.Dico.GetStringFromKey(capitulo, catalogoReferencia);
                // The rank lookup runs for every mode, although only BYRANK uses it.
                var articuloEncontrado = _Appli.Catalog.TableGetLineRankFromName(KD.SDK.CatalogEnum.TableId.Block, -1, 0, referenciaLocalizado);
                if (_ListaExclusiones.Count > 0)
                {
                    if (_ListaExclusiones[0] == "BYRANK")
                    {
                        if (articuloEncontrado >= 0)
                        {
                            foreach (string exclusionRango in _ListaExclusiones)
                            {
                                if (articuloEncontrado.ToString() == exclusionRango)
                                {
                                    exclusion = true;
                                    break;
                                }
                            }
                        }
                    }
                    else if (_ListaExclusiones[0] == "BYNAME" || _ListaExclusiones[0] == "BYCODE")
                    {
                        if (_ListaExclusiones[0] == "BYCODE")
                        {
                            // In BYCODE mode the block code replaces the localized name, so the
                            // loop below can serve both name and code modes.
                            referenciaLocalizado = tipoMueble;
                        }
                        foreach (string exclusionNombre in _ListaExclusiones)
                        {
                            if (referenciaLocalizado == exclusionNombre)
                            {
                                exclusion = true;
                                break;
                            }
                        }
                    }
                }
            }
            return exclusion;
        }

        /// <summary>
        /// Every comparer is recorded first. The list is rebuilt only for special comparers. The
        /// result is true only when the comparer is special and the first article of the list is
        /// not null. A non-special comparer always gives false, even when an older list is still
        /// stored.
        /// </summary>
        public bool CompruebaEspecial(ItemComparer comparer)
        {
            bool encontradoEspecial = false;
            _Comparador.Add(comparer);
            if (comparer.Especial)
            {
                _ArticuloEspecial = ObtenerEspecial(comparer);
            }
            if (_ArticuloEspecial != null)
            {
                encontradoEspecial = _ArticuloEspecial.Count > 0;
                if (encontradoEspecial)
                {
                    encontradoEspecial = comparer.Especial && _ArticuloEspecial[0] != null;
                }
            }
            return encontradoEspecial;
        }

        /// <summary>
        /// Groups are chosen by priority. A full NLR group found blocks all two- and one-dimension
        /// groups. Each single-dimension group is skipped when a pair group covering that dimension
        /// was found. For example, if width and height differ and an NL group is found, the width
        /// and height groups are skipped, but a depth group can still be added. The pair groups are
        /// tried on either the special flag or the plain difference, while the single groups are
        /// tried only on the difference.
        /// </summary>
        public List<Articulo> ObtenerEspecial(ItemComparer item)
        {
            bool[] encontradoEspecialGeneral = { false, false, false, false };
            List<List<Bloque>> bloquesEspeciales = new List<List<Bloque>>();
            List<Articulo> articulosEspeciales = new List<Articulo>();
            if (item.EspecialAnchoAltoFondo)
            {
                List<Bloque> bloques = RecuperaEspecialAnchoAltoFondo(item.TipoMueble);
                if (bloques.Count > 0)
                {
                    bloquesEspeciales.Add(bloques);
                    encontradoEspecialGeneral[0] = bloquesEspeciales[bloquesEspeciales.Count - 1].Count > 0;
                }
            }
            // The flag array positions are 0 for NLR, 1 for NL, 2 for NR and 3 for LR. The
            // single-dimension checks below read them in those pairs.
            if (item.EspecialAnchoAlto || item.DiferenciaAnchuraAltura)
            {
                if (!encontradoEspecialGeneral[0])
                {
                    List<Bloque> bloques = RecuperaEspecialAnchoAlto(item.TipoMueble);
                    if (bloques.Count > 0)
                    {
                        bloquesEspeciales.Add(bloques);
                        encontradoEspecialGeneral[1] = bloquesEspeciales[bloquesEspeciales.Count - 1].Count > 0;
                    }
                }
            }
            if (item.EspecialAnchoFondo || item.DiferenciaAnchuraProfundidad)
            {
                if (!encontradoEspecialGeneral[0])
                {
                    List<Bloque> bloques = RecuperaEspecialAnchoFondo(item.TipoMueble);
                    if (bloques.Count > 0)
                    {
                        bloquesEspeciales.Add(bloques);
                        encontradoEspecialGeneral[2] = bloquesEspeciales[bloquesEspeciales.Count - 1].Count > 0;
                    }
                }
            }
            if (item.EspecialAltoFondo || item.DiferenciaAlturaProfundidad)
            {
                if (!encontradoEspecialGeneral[0])
                {
                    List<Bloque> bloques = RecuperaEspecialAltoFondo(item.TipoMueble);
                    if (bloques.Count > 0)
                    {
                        bloquesEspeciales.Add(bloques);
                        encontradoEspecialGeneral[3] = bloquesEspeciales[bloquesEspeciales.Count - 1].Count > 0;
                    }
                }
            }
            // The single-dimension lookups are added without a count check. Empty results are
            // removed before the articles are built.
            if (item.DiferenciaAnchura)
            {
                if (!encontradoEspecialGeneral[0] && !encontradoEspecialGeneral[2] && !encontradoEspecialGeneral[1])
                {
                    bloquesEspeciales.Add(RecuperaEspecialAncho(item.TipoMueble));
                }
            }
            if (item.DiferenciaAltura)
            {
                if (!encontradoEspecialGeneral[0] && !encontradoEspecialGeneral[3] && !encontradoEspecialGeneral[1])
                {
                    bloquesEspeciales.Add(RecuperaEspecialAlto(item.TipoMueble));
                }
            }
            if (item.DiferenciaProfundidad)
            {
                if (!encontradoEspecialGeneral[0] && !encontradoEspecialGeneral[3] && !encontradoEspecialGeneral[2])
                {
                    bloquesEspeciales.Add(RecuperaEspecialFondo(item.TipoMueble));
                }
            }

            // Each group gives at most one article. After that, a recess combination takes
            // priority over a plain combination, and the plain combination is applied only when
            // the item has no recess. An empty group gives no special.
            bloquesEspeciales.RemoveAll(b => b.Count == 0);
            if (bloquesEspeciales.Count > 0)
            {
                foreach (List<Bloque> bloques in bloquesEspeciales)
                {
                    // The version-specific picker chooses one article from this group. A null
                    // result adds nothing for this group.
                    Articulo articuloEncontrado = RecuperarArticuloEspecial(item, bloques);

                    if (articuloEncontrado != null)
                    {
                        articulosEspeciales.Add(articuloEncontrado);
                        int posicionEspecial = articulosEspeciales.Count - 1;
                        // A recess replaces the picked article with the first article of the
                        // matching recess block, or keeps it when nothing matches. Because the
                        // combination branch requires no recess, at most one of the two
                        // substitutions runs.
                        if (item.ItemConCajeo)
                        {
                            articulosEspeciales[posicionEspecial] = CombinacionEspecialCajeo(item, articulosEspeciales[posicionEspecial]);
                        }
                        if (item.ItemConCombinacion && !item.ItemConCajeo)
                        {
                            articulosEspeciales[posicionEspecial] = CombinacionEspecial(item, articulosEspeciales[posicionEspecial]);
                        }
                        if (articulosEspeciales[posicionEspecial] == null)
                        {
                            articulosEspeciales[posicionEspecial] = ObtenerEspecialEnSobreDimensionado(item);
                        }
                    }
                }
            }

            return articulosEspeciales;
        }

        /// <summary>
        /// The two versions differ. Version 1 searches for an article large enough with odd
        /// dimensions. Other versions take the smallest article that still fits inside the catalog
        /// item.
        /// </summary>
        private Articulo RecuperarArticuloEspecial(ItemComparer item, List<Bloque> bloquesEspeciales)
        {
            if (Plugin.Version != 1)
            {
                return RecuperarArticuloEspecial_v2(item, bloquesEspeciales);
            }
            return RecuperarArticuloEspecial_v1(item, bloquesEspeciales);
        }

        /// <summary>
        /// Only the group's first block is searched. Its articles are sorted ascending by depth,
        /// then height, then width, and the first one that is no larger than the catalog article in
        /// all three is taken. For example, with a catalog width of 450 and candidates of width 300
        /// and 600 at equal depth and height, 300 is taken. When none fits, the block's first
        /// article in its original order is used, so the block must hold at least one article.
        /// </summary>
        private Articulo RecuperarArticuloEspecial_v2(ItemComparer item, List<Bloque> bloquesEspeciales)
        {
            List<Articulo> articulos = bloquesEspeciales[0].Articulos.OrderBy(x => x.Profundidad).ThenBy(x => x.Altura).ThenBy(x => x.Ancho).ToList();
            Articulo itemCatalogo = item.ItemCatalogo;
            Articulo articuloEncontrado = articulos.Where(x => x.Profundidad <= itemCatalogo.Profundidad &&
                                                                x.Altura <= itemCatalogo.Altura &&
                                                                x.Ancho <= itemCatalogo.Ancho).FirstOrDefault();
            if (articuloEncontrado == null)
            {
                articuloEncontrado = bloquesEspeciales[0].Articulos[0];

            }
            return articuloEncontrado;
        }

        /// <summary>
        /// Only items with a dimension difference are scanned. An article qualifies when each of
        /// its dimensions is at least the item's or is 0. The block type then decides which
        /// dimensions must be odd, and even candidates are skipped. When no article is picked and
        /// no direct match occurred, fallbacks search the first block by depth and height, then by
        /// the flagged dimensions. For example, with item width 450 and widths 400, 500 and 601,
        /// 400 is too small, 500 is even and 601 is picked.
        /// </summary>
        private Articulo RecuperarArticuloEspecial_v1(ItemComparer item, List<Bloque> bloquesEspeciales)
        {
            Articulo articuloEncontrado = null;
            bool encontradoEspecialDirecto = false;
            foreach (Bloque bloquesEspecial in bloquesEspeciales)
            {
                if (item.DiferenciaAnchura || item.DiferenciaAltura || item.DiferenciaProfundidad)
                {
                    List<Articulo> listaArticulosMenores = bloquesEspecial.Articulos.ToList();
                    for (int iArt = 0; iArt < listaArticulosMenores.Count; iArt++)
                    {
                        Articulo art = listaArticulosMenores[iArt];
                        if (art.Ancho >= item.ItemAComparar.Ancho || art.Ancho == 0)
                        {
                            if (art.Altura >= item.ItemAComparar.Alto || art.Altura == 0)
                            {
                                if (art.Profundidad >= item.ItemAComparar.Fondo || art.Profundidad == 0)
                                {
                                    if (item.EspecialAnchoAltoFondo && bloquesEspecial.BloqueCheckTipoEspecial(ESPECIAL_EN_ANCHO_ALTO_FONDO))
                                    {
                                        if (art.Ancho % 2 == 0 || art.Altura % 2 == 0 || art.Profundidad % 2 == 0)
                                        {
                                            continue;
                                        }
                                        articuloEncontrado = listaArticulosMenores[iArt];
                                        break;
                                    }
                                    else if (item.EspecialAnchoAlto && bloquesEspecial.BloqueCheckTipoEspecial(ESPECIAL_EN_ANCHO_ALTO))
                                    {
                                        if (art.Ancho % 2 == 0 || art.Altura % 2 == 0)
                                        {
                                            continue;
                                        }
                                        articuloEncontrado = listaArticulosMenores[iArt];
                                        break;
                                    }
                                    else if (item.EspecialAnchoFondo && bloquesEspecial.BloqueCheckTipoEspecial(ESPECIAL_EN_ANCHO_FONDO))
                                    {
                                        if (art.Ancho % 2 == 0 || art.Profundidad % 2 == 0)
                                        {
                                            continue;
                                        }
                                        articuloEncontrado = listaArticulosMenores[iArt];
                                        break;
                                    }
                                    else if (item.EspecialAltoFondo && bloquesEspecial.BloqueCheckTipoEspecial(ESPECIAL_EN_ALTO_FONDO))
                                    {
                                        if (art.Altura % 2 == 0 || art.Profundidad % 2 == 0)
                                        {
                                            continue;
                                        }
                                        articuloEncontrado = listaArticulosMenores[iArt];
                                        break;
                                    }
                                    else if (item.EspecialAncho && bloquesEspecial.BloqueCheckTipoEspecial(ESPECIAL_EN_ANCHO))
                                    {
                                        // An even width equal to the item's is a direct match. It
                                        // ends this block's scan with no article and suppresses
                                        // every fallback below.
                                        if (art.Ancho == item.ItemAComparar.Ancho && art.Ancho % 2 == 0)
                                        {
                                            encontradoEspecialDirecto = true;
                                            break;
                                        }
                                        if (art.Ancho % 2 == 0)
                                        {
                                            continue;
                                        }
                                        articuloEncontrado = listaArticulosMenores[iArt];
                                        break;
                                    }
                                    else if (item.EspecialAlto && bloquesEspecial.BloqueCheckTipoEspecial(ESPECIAL_EN_ALTO))
                                    {
                                        if (art.Altura == item.ItemAComparar.Alto && art.Altura % 2 == 0)
                                        {
                                            encontradoEspecialDirecto = true;
                                            break;
                                        }
                                        if (art.Altura % 2 == 0)
                                        {
                                            continue;
                                        }
                                        articuloEncontrado = listaArticulosMenores[iArt];
                                        break;
                                    }
                                    else if (item.EspecialFondo && bloquesEspecial.BloqueCheckTipoEspecial(ESPECIAL_EN_FONDO))
                                    {
                                        // Unlike width and height, an even depth that is not equal
                                        // to the item's falls through without an explicit
                                        // continue, and the loop moves to the next article anyway.
                                        if (art.Profundidad == item.ItemAComparar.Fondo && art.Profundidad % 2 == 0)
                                        {
                                            encontradoEspecialDirecto = true;
                                            break;
                                        }
                                        else if (art.Profundidad % 2 != 0)
                                        {
                                            articuloEncontrado = listaArticulosMenores[iArt];
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                // Stops at the first block that yields an article. After a direct match the outer
                // loop continues, so a later block can still supply one.
                if (articuloEncontrado != null)
                {
                    break;
                }
            }
            if (!encontradoEspecialDirecto && articuloEncontrado == null)
            {
                foreach (Bloque bloque in bloquesEspeciales)
                {
                    // The first fallback takes the first article of the first block that covers
                    // both the item's depth and height, whatever its width.
                    articuloEncontrado = bloquesEspeciales[0].Articulos.Where(x => x.Profundidad >= item.ItemAComparar.Fondo && x.Altura >= item.ItemAComparar.Alto).FirstOrDefault();
                    if (articuloEncontrado != null)
                    {
                        break;
                    }
                }
                if (articuloEncontrado == null)
                {
                    foreach (Bloque bloque in bloquesEspeciales)
                    {
                        // The second fallback tries width, then depth (and, when height also
                        // differs, height), then height alone. It leaves without a result when
                        // height does not differ.
                        if (item.DiferenciaAnchura)
                        {
                            articuloEncontrado = bloquesEspeciales[0].Articulos.Where(x => x.Ancho >= item.ItemAComparar.Ancho).FirstOrDefault();
                        }
                        if (articuloEncontrado != null)
                        {
                            break;
                        }
                        if (item.DiferenciaProfundidad)
                        {
                            articuloEncontrado = bloquesEspeciales[0].Articulos.Where(x => x.Profundidad >= item.ItemAComparar.Fondo).FirstOrDefault();
                            if (articuloEncontrado != null)
                            {
                                break;
                            }
                            if (item.DiferenciaAltura)
                            {
                                articuloEncontrado = bloquesEspeciales[0].Articulos.Where(x => x.Altura >= item.ItemAComparar.Alto).FirstOrDefault();
                                if (articuloEncontrado != null)
                                {
                                    break;
                                }
                            }
                        }
                        if (articuloEncontrado == null)
                        {
                            if (!item.DiferenciaAltura)
                            {
                                break;
                            }
                            articuloEncontrado = bloquesEspeciales[0].Articulos.Where(x => x.Altura >= item.ItemAComparar.Alto).FirstOrDefault();
                            if (articuloEncontrado != null)
                            {
                                break;
                            }
                        }

                    }
                }
            }
            // A match whose reference ends in #TSI is discarded, so the caller receives null for
            // this group.
            if (articuloEncontrado != null && articuloEncontrado.Referencia.EndsWith(ARTICULO_TRAMO_SIN_INCREMENTO))
            {
                articuloEncontrado = null;
            }
            return articuloEncontrado;
        }

        /// <summary>
        /// The cabinet code is the code of the picked article's parent block. For each recess item
        /// it looks for a combined recess block whose script is exactly "&lt;cabinet code&gt;
        /// &lt;recess code&gt;". For example, "NLT1" with recess "CAJ1" needs the script "NLT1
        /// CAJ1". It then tries the recess code that the combinations give for this cabinet, and
        /// then any script containing the cabinet code.
        /// </summary>
        private Articulo CombinacionEspecialCajeo(ItemComparer comparer, Articulo articulo)
        {
            Articulo articuloEncontrado = null;
            string codigoMueble = articulo.TablaArticulosPadre.BloquePadre.Codigo;
            Bloque bloqueEncontrado = null;
            if (comparer.ItemsCajeos != null)
            {
                foreach (Item item in comparer.ItemsCajeos)
                {
                    string blockCodeCajeo = item.BlockCode;
                    bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script == string.Format("{0} {1}", codigoMueble, blockCodeCajeo)).FirstOrDefault();
                    if (bloqueEncontrado != null)
                    {
                        break;
                    }

                    blockCodeCajeo = Combinaciones.RecuperarBloqueCajeoDeCombinacion(codigoMueble);
                    bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script == string.Format("{0} {1}", codigoMueble, blockCodeCajeo)).FirstOrDefault();
                    if (bloqueEncontrado != null)
                    {
                        break;
                    }
                }
            }
            if (bloqueEncontrado == null)
            {
                bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script.Contains(articulo.TablaArticulosPadre.BloquePadre.Codigo)).FirstOrDefault();
            }
            // Only the first branch whose condition holds runs, in the order width, height, depth,
            // NL, NR, LR, NLR. If the width branch finds nothing, the later branches are not
            // tried. The N test also matches NL and NLR scripts.
            if (CajeoAncho && comparer.EspecialAncho && bloqueEncontrado == null)
            {
                bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script.Contains("N")).FirstOrDefault();
            }
            else if (CajeoAlto && comparer.EspecialAlto && bloqueEncontrado == null)
            {
                bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script.Contains("L")).FirstOrDefault();
            }
            else if (CajeoFondo && comparer.EspecialFondo && bloqueEncontrado == null)
            {
                bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script.Contains("R")).FirstOrDefault();
            }
            else if (CajeoAnchoAlto && comparer.EspecialAnchoAlto && bloqueEncontrado == null)
            {
                bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script.Contains(ESPECIAL_EN_ANCHO_ALTO)).FirstOrDefault();
            }
            else if (CajeoAnchoFondo && comparer.EspecialAnchoFondo && bloqueEncontrado == null)
            {
                bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script.Contains(ESPECIAL_EN_ANCHO_FONDO)).FirstOrDefault();
            }
            else if (CajeoAltoFondo && comparer.EspecialAltoFondo && bloqueEncontrado == null)
            {
                bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script.Contains(ESPECIAL_EN_ALTO_FONDO)).FirstOrDefault();
            }
            else if (CajeoAnchoAltoFondo && comparer.EspecialAnchoAltoFondo && bloqueEncontrado == null)
            {
                bloqueEncontrado = BloquesCajeosCombinados.Where(x => x.Script.Contains(ESPECIAL_EN_ANCHO_ALTO_FONDO)).FirstOrDefault();
            }
            // The first article of the chosen block replaces the input article. When no block was
            // found, the input article is returned unchanged, so this method never returns null.
            if (bloqueEncontrado != null)
            {
                articuloEncontrado = bloqueEncontrado.Articulos[0];
            }
            if (articuloEncontrado == null)
            {
                articuloEncontrado = articulo;
            }
            return articuloEncontrado;
        }

        /// <summary>
        /// Uses the same exact "&lt;cabinet code&gt; &lt;block code&gt;" script match as the recess
        /// search, but over the combination blocks. There is no dimension fallback. When nothing
        /// matches, the article passed in is returned.
        /// </summary>
        private Articulo CombinacionEspecial(ItemComparer comparer, Articulo articulo)
        {
            Articulo articuloEncontrado = null;
            string codigoMueble = articulo.TablaArticulosPadre.BloquePadre.Codigo;
            Bloque bloqueEncontrado = null;
            if (comparer.ItemsCombinaciones != null)
            {
                foreach (Item item in comparer.ItemsCombinaciones)
                {
                    string blockCodeCombinacion = item.BlockCode;
                    bloqueEncontrado = BloquesCombinaciones.Where(x => x.Script == string.Format("{0} {1}", codigoMueble, blockCodeCombinacion)).FirstOrDefault();
                    if (bloqueEncontrado != null)
                    {
                        break;
                    }

                    blockCodeCombinacion = Combinaciones.RecuperarBloqueDeCombinacion(codigoMueble);
                    bloqueEncontrado = BloquesCombinaciones.Where(x => x.Script == string.Format("{0} {1}", codigoMueble, blockCodeCombinacion)).FirstOrDefault();
                    if (bloqueEncontrado != null)
                    {
                        break;
                    }
                }
            }
            if (bloqueEncontrado != null)
            {
                articuloEncontrado = bloqueEncontrado.Articulos[0];
            }
            if (articuloEncontrado == null)
            {
                articuloEncontrado = articulo;
            }
            return articuloEncontrado;
        }

        public Articulo CombinacionEspecialDiagonal(ItemComparer comparer, Articulo art)
        {
            return art;
        }

        private Articulo ObtenerEspecialEnSobreDimensionado(ItemComparer item)
        {
            return null;
        }

        /// <summary>
        /// A script token counts as a drawer when it equals a listed component, or contains that
        /// component followed by "(" or "+". With component "CJ", the tokens "CJ", "CJ(2)" and
        /// "XCJ+Y" all count. The result is false when the component list was never loaded.
        /// </summary>
        public bool MuebleConCajones(string script)
        {
            bool tieneCajones = false;
            if (_ListaComponentesCajones != null)
            {
                string[] elementos = script.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string elemento in elementos)
                {
                    foreach (string componenteCajon in _ListaComponentesCajones)
                    {
                        if (elemento == componenteCajon)
                        {
                            tieneCajones = true;
                        }
                        else if (elemento.Contains(componenteCajon + "(") || elemento.Contains(componenteCajon + "+"))
                        {
                            tieneCajones = true;
                        }

                        if (tieneCajones)
                        {
                            break;
                        }
                    }
                }
            }
            return tieneCajones;
        }

        /// <summary>
        /// Each of these wrappers passes its dimension code to RecuperaBloqueEspecial with the
        /// cabinet type unchanged.
        /// </summary>
        private List<Bloque> RecuperaEspecialAnchoAltoFondo(string tipo)
        {
            return RecuperaBloqueEspecial(ESPECIAL_EN_ANCHO_ALTO_FONDO, tipo);
        }

        private List<Bloque> RecuperaEspecialAnchoAlto(string tipo)
        {
            return RecuperaBloqueEspecial(ESPECIAL_EN_ANCHO_ALTO, tipo);
        }

        private List<Bloque> RecuperaEspecialAnchoFondo(string tipo)
        {
            return RecuperaBloqueEspecial(ESPECIAL_EN_ANCHO_FONDO, tipo);
        }

        private List<Bloque> RecuperaEspecialAltoFondo(string tipo)
        {
            return RecuperaBloqueEspecial(ESPECIAL_EN_ALTO_FONDO, tipo);
        }

        private List<Bloque> RecuperaEspecialAncho(string tipo)
        {
            return RecuperaBloqueEspecial(ESPECIAL_EN_ANCHO, tipo);
        }

        private List<Bloque> RecuperaEspecialAlto(string tipo)
        {
            return RecuperaBloqueEspecial(ESPECIAL_EN_ALTO, tipo);
        }

        private List<Bloque> RecuperaEspecialFondo(string tipo)
        {
            return RecuperaBloqueEspecial(ESPECIAL_EN_FONDO, tipo);
        }

        /// <summary>
        /// Lookups are tried in order until one returns blocks. First come the codes built from the
        /// reference's "@" parts, then the exact padded code, then padded codes used as a prefix,
        /// and finally the bare dimension code. For "L" and type "T1", that is "L__T1" exactly,
        /// then codes starting with "L__T1", then "L". Codes longer than three characters skip the
        /// padded steps and reach only the bare-code match.
        /// </summary>
        private List<Bloque> RecuperaBloqueEspecial(string especial, string tipoDeMueble)
        {
            string referencia = _ReferenciaActual;

            List<Bloque> especiales = RecuperaBloqueEspecialByCodigoEspecial(especial, tipoDeMueble, referencia);

            if (especiales.Count == 0)
            {
                if (especial.Length == 1)
                {
                    especiales = _Secciones[0].Bloques.Where(x => x.Codigo == especial + "__" + tipoDeMueble).ToList();
                }
                else if (especial.Length == 2)
                {
                    especiales = _Secciones[0].Bloques.Where(x => x.Codigo == especial + "_" + tipoDeMueble).ToList();
                }
                else if (especial.Length == 3)
                {
                    especiales = _Secciones[0].Bloques.Where(x => x.Codigo == especial + tipoDeMueble).ToList();
                }
            }
            if (especiales.Count == 0)
            {
                if (especial.Length == 1)
                {
                    especiales = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith(especial + "__" + tipoDeMueble)).ToList();
                }
                else if (especial.Length == 2)
                {
                    especiales = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith(especial + "_" + tipoDeMueble)).ToList();
                }
                else if (especial.Length == 3)
                {
                    especiales = _Secciones[0].Bloques.Where(x => x.Codigo.StartsWith(especial + tipoDeMueble)).ToList();
                }

                if (especiales.Count == 0)
                {
                    especiales = _Secciones[0].Bloques.Where(x => x.Codigo == especial).ToList();
                }
            }
            return especiales;
        }

        /// <summary>
        /// The reference is split on "@", with empty parts removed, and the first part is skipped.
        /// Each later part is appended to the padded code without the "@". For example, reference
        /// "A@X@Y" with "NL" and type "T1" searches "NL_T1X" and "NL_T1Y". A reference without "@"
        /// gives an empty list.
        /// </summary>
        private List<Bloque> RecuperaBloqueEspecialByCodigoEspecial(string especial, string tipoDeMueble, string referencia)
        {
            List<Bloque> especiales = new List<Bloque>();
            string[] tipos = referencia.Split(new string[] { "@" }, StringSplitOptions.RemoveEmptyEntries);

            if (tipos.Count() > 1)
            {
                //con 0 se recupera de cocina (la referencia), con 1 se recupera el especial del cajón segun la referencia
                int i = 0;
                foreach (string tipo in tipos)
                {
                    if (i > 0)
                    {
                        if (especial.Length == 1)
                        {
                            especiales.AddRange(_Secciones[0].Bloques.Where(x => x.Codigo == especial + "__" + tipoDeMueble + tipo).ToList());
                        }
                        else if (especial.Length == 2)
                        {
                            especiales.AddRange(_Secciones[0].Bloques.Where(x => x.Codigo == especial + "_" + tipoDeMueble + tipo).ToList());
                        }
                        else if (especial.Length == 3)
                        {
                            especiales.AddRange(_Secciones[0].Bloques.Where(x => x.Codigo == especial + tipoDeMueble + tipo).ToList());
                        }
                    }
                    i++;
                }
            }
            return especiales;
        }

        /// <summary>
        /// Reads the catalog article for the item's key reference and loads its sibling articles
        /// from that first read. When the key contains "_" and the article has no dimensions, the
        /// last "_" segment is dropped and the article is read again. For example, "ABC_60_X"
        /// becomes "ABC_60". If that gives a non-zero width it is kept. Otherwise the item's
        /// article reference is used. _ReferenciaActual always ends with the reference that was
        /// finally adopted.
        /// </summary>
        public ItemComparer GeneraComparador(QuaneRix.Item item)
        {
            bool modificado = false;
            _ArticuloEspecial = null;
            _ArticulosAux = new TablaArticulos(_Appli, _FicheroCatalogo, _Clave);
            Articulo art = new Articulo(_ArticulosAux);
            art.ReadByName(item.ReferenciaClave);
            _ReferenciaActual = item.ReferenciaClave;
            Bloque bloque = art.BloquePadre;
            List<Articulo> articulos = CargarArticulos(_ArticulosAux, art);
            if (item.ReferenciaClave.Contains("_") && art.Ancho == 0 && art.Altura == 0 && art.Profundidad == 0)
            {
                string[] opcionesReferencia = item.ReferenciaClave.Split(new char[] { '_' }, StringSplitOptions.RemoveEmptyEntries);
                if (opcionesReferencia.Count() > 1)
                {
                    List<string> opcionesReferenciaArt = opcionesReferencia.ToList();
                    opcionesReferenciaArt.RemoveAt(opcionesReferenciaArt.Count - 1);
                    string referenciaWithoutPrefix = string.Join("_", opcionesReferenciaArt);
                    art.ReadByName(referenciaWithoutPrefix);
                    if (art.Ancho != 0)
                    {
                        _ReferenciaActual = referenciaWithoutPrefix;
                        modificado = true;
                    }
                }
                if (!modificado)
                {
                    art.ReadByName(item.ReferenciaArticulo);
                    _ReferenciaActual = item.ReferenciaArticulo;
                }
            }
            return new ItemComparer(item, art, this, _ListaCascosEspeciales, articulos);
        }

        /// <summary>
        /// Locates the article's line in the Article table and its cluster. It then reads the codes
        /// of the first NBloques lines of that cluster and loads an article for each one. A
        /// reference not found in the table gives an empty list.
        /// </summary>
        private List<Articulo> CargarArticulos(TablaArticulos tablaArticulos, Articulo art)
        {
            List<Articulo> articulos = new List<Articulo>();
            int rangoReferenciaEnLista = art.CurrentCatalog.TableGetLineRankFromName(KD.SDK.CatalogEnum.TableId.Article, -1, 0, art.Referencia);
            if (rangoReferenciaEnLista >= 0)
            {
                int rangoReferenciaSubListas = art.CurrentCatalog.TableGetClusterRankFromLineRank(KD.SDK.CatalogEnum.TableId.Article, rangoReferenciaEnLista);
                for (int i = 0; i < art.BloquePadre.NBloques; i++)
                {
                    Articulo artCargado = new Articulo(tablaArticulos);
                    string infoDimensionesArticulo = art.CurrentCatalog.TableGetLineInfo(KD.SDK.CatalogEnum.TableId.Article, rangoReferenciaSubListas, i, KD.SDK.Defines.MasterCatalogPositionInfo.Code);
                    artCargado.ReadByName(infoDimensionesArticulo);
                    articulos.Add(artCargado);
                }
            }
            return articulos;
        }

        /// <summary>
        /// Returns the last "#" segment when it parses as an integer, and otherwise returns an
        /// empty string. "ABC#12" gives "12" and "ABC#TSI" gives "". "#12" alone gives "" because
        /// only one segment remains after empty ones are removed.
        /// </summary>
        public static string RecuperaOperacionDeReferencia(string referencia)
        {
            string operacion = "";
            string[] elementos = referencia.Split(new string[] { "#" }, StringSplitOptions.RemoveEmptyEntries);
            if (elementos.Count() > 1)
            {
                int totalElementos = elementos.Count();
                operacion = elementos[totalElementos - 1];
                int n;
                if (!Int32.TryParse(operacion, out n))
                {
                    operacion = "";
                }
            }
            return operacion;
        }

        /// <summary>
        /// Each code must be followed by "(" or a space. A code at the very end of the script, such
        /// as "X BA90", is not detected.
        /// </summary>
        public static bool DetectaTipoDeCascoRincon(string script)
        {
            return script.Contains("BA90(") || script.Contains("BA90 ") ||
                    script.Contains("BAPC(") || script.Contains("BAPC ") ||
                    script.Contains("BA2F ") || script.Contains("BA2F(") ||
                    script.Contains("HA90(") || script.Contains("HA90 ") ||
                    script.Contains("HAPC ") || script.Contains("HAPC(") ||
                    script.Contains("APHA2F ") || script.Contains("APHA2F(");
        }

        /// <summary>
        /// Only descriptions with at least two lines are examined. The last word of the first line
        /// is compared case-insensitively with the three recess side constants and returned in its
        /// original casing. Anything else gives an empty string.
        /// </summary>
        public static string DetectaTipoDeCajeo(string descripcion)
        {
            string tipo = "";
            string[] lineasDescripcion = descripcion.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);
            if (lineasDescripcion.Count() > 1)
            {
                string[] opcionesCajeo = lineasDescripcion[0].Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
                tipo = opcionesCajeo[opcionesCajeo.Count() - 1];
                if (tipo.ToLower() != CalculoEspecial.ADD_CAJEO_CENTRAL.ToLower() &&
                    tipo.ToLower() != CalculoEspecial.ADD_CAJEO_DERECHO.ToLower() &&
                    tipo.ToLower() != CalculoEspecial.ADD_CAJEO_IZQUIERDO.ToLower())
                {
                    tipo = "";
                }
            }
            return tipo;
        }

        /// <summary>
        /// The last two words of the first line are joined with a single space, so repeated spaces
        /// in the description do not matter. Descriptions with one line, or a first line of one
        /// word, give an empty string.
        /// </summary>
        public static string DetectaTipoDeChaflan(string descripcion)
        {
            string tipo = "";
            string[] lineasDescripcion = descripcion.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);
            if (lineasDescripcion.Count() > 1)
            {
                string[] opcionesCajeo = lineasDescripcion[0].Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
                if (opcionesCajeo.Count() >= 2)
                {
                    tipo = string.Format("{0} {1}", opcionesCajeo[opcionesCajeo.Count() - 2], opcionesCajeo[opcionesCajeo.Count() - 1]);
                    if (tipo.ToLower() != CalculoEspecial.ADD_CHAFLAN_IZQUIERDO.ToLower() &&
                        tipo.ToLower() != CalculoEspecial.ADD_CHAFLAN_DERECHO.ToLower())
                    {
                        tipo = "";
                    }
                }
            }
            return tipo;
        }

        /// <summary>
        /// The container code is cut at its first "_" and then to three characters. "NL_T1" becomes
        /// "NL", "NLRT1" becomes "NLR" and "N__T1" becomes "N". It then tests whether the
        /// dimensions named by contenido are part of that code. Single-letter or unknown codes
        /// match no case and give false.
        /// </summary>
        public static bool EspecialContenido(string contenedorEspecial, string contenido)
        {
            bool contenidoEspecial = false;

            string codigo = contenedorEspecial;

            if (codigo.Contains("_"))
            {
                codigo = codigo.Substring(0, codigo.IndexOf("_"));
            }
            if (codigo.Length > 3)
            {
                codigo = codigo.Substring(0, 3);
            }

            switch (codigo)
            {
                // In this case contenido needs at least two characters, because the first tests
                // read contenido[1]. For example, container "NLRT1" with content "NR" passes the
                // second test.
                case ESPECIAL_EN_ANCHO_ALTO_FONDO:
                    if (string.Format("{0}{1}", contenido[0], contenido[1]) == ESPECIAL_EN_ANCHO_ALTO &&
                        string.Format("{0}{1}", codigo[0], codigo[1]) == string.Format("{0}{1}", contenido[0], contenido[1]))
                    {
                        contenidoEspecial = true;
                    }
                    else if (string.Format("{0}{1}", contenido[0], contenido[1]) == ESPECIAL_EN_ANCHO_FONDO &&
                        string.Format("{0}{1}", codigo[0], codigo[2]) == string.Format("{0}{1}", contenido[0], contenido[1]))
                    {
                        contenidoEspecial = true;
                    }
                    else if (string.Format("{0}{1}", contenido[0], contenido[1]) == ESPECIAL_EN_ALTO_FONDO &&
                        string.Format("{0}{1}", codigo[1], codigo[2]) == string.Format("{0}{1}", contenido[0], contenido[1]))
                    {
                        contenidoEspecial = true;
                    }
                    else if (contenido[0] == ESPECIAL_EN_ANCHO[0] && codigo[0] == contenido[0])
                    {
                        contenidoEspecial = true;
                    }
                    else if (contenido[0] == ESPECIAL_EN_ALTO[0] && codigo[1] == contenido[0])
                    {
                        contenidoEspecial = true;
                    }
                    else if (contenido[0] == ESPECIAL_EN_FONDO[0])
                    {
                        contenidoEspecial = codigo[2] == contenido[0];
                    }
                    break;
                case ESPECIAL_EN_ANCHO_ALTO:
                    if (contenido[0] == ESPECIAL_EN_ANCHO[0] && codigo[0] == contenido[0])
                    {
                        contenidoEspecial = true;
                    }
                    else if(contenido[0] == ESPECIAL_EN_ALTO[0])
                    {
                        contenidoEspecial = codigo[1] == contenido[0];
                    }
                    break;
                case ESPECIAL_EN_ANCHO_FONDO:
                    if (contenido[0] == ESPECIAL_EN_ANCHO[0] && codigo[0] == contenido[0])
                    {
                        contenidoEspecial = true;
                    }
                    else if(contenido[0] == ESPECIAL_EN_FONDO[0])
                    {
                        contenidoEspecial = codigo[1] == contenido[0];
                    }
                    break;
                // Here the depth branch requires contenido to be exactly "R", while the other
                // cases only compare its first character.
                case ESPECIAL_EN_ALTO_FONDO:
                    if (contenido[0] == ESPECIAL_EN_ALTO[0] && codigo[0] == contenido[0])
                    {
                        contenidoEspecial = true;
                    }
                    else if(contenido == ESPECIAL_EN_FONDO)
                    {
                        contenidoEspecial = codigo[1] == contenido[0];
                    }
                    break;
            }

            return contenidoEspecial;
        }
    }
}
