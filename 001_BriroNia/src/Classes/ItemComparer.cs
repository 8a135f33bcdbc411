 /*
  * Compares an item with its catalogue article: it classifies the furniture type from the script
  * of the article's parent block and from the item's layer number, finds cajeo, diagonal and
  * combination blocks among the subitems, and checks which of width, height and depth differ. The
  * per-dimension flags feed the Especial rules, which also depend on switches held by
  * CapituloEspecial. EliminaEspecial reads TipoMueble, then joins those rules with the cajeo and
  * diagonal checks to decide whether a special code is removed for this item. Calco, TipoMueble
  * and both item lists live in fields, so state carries between reads.
  */
 using System;
 using System.Collections.Generic;
 using System.Linq;
 using QuaneRix;
using MelbeRo.MobiScriptHelper;


namespace BriroNia.Classes
{
    /// <summary>
    /// Most members dereference _Item, _Articulo or _CapituloEspecial without a check; only the
    /// dimension checks and the ItemConCajeo, ItemConDiagonal and ItemConCombinacion flags return
    /// false when the item (or, for dimensions, the article) is null.
    /// </summary>
    public class ItemComparer
    {
        #region Propiedades
        /// <summary>
        /// Item a comparar
        /// </summary>
        private CapituloEspecial _CapituloEspecial;

        /// <summary>
        /// Item a comparar
        /// </summary>
        private QuaneRix.Item _Item;

        /// <summary>
        /// Item del Catálogo
        /// </summary>
        private MelbeRo.MobiScriptHelper.Articulo _Articulo;
        /// <summary>
        /// Lista de articulos en Bloque
        /// </summary>
        private List<MelbeRo.MobiScriptHelper.Articulo> _ArticulosEnBloque;

        /// <summary>
        /// Calco
        /// </summary>
        private int _Calco = -1;

        /// <summary>
        /// TipoMueble
        /// </summary>
        private string _TipoMueble;

        /// <summary>
        /// Items Cajeos
        /// </summary>
        private List<Item> _ItemsCajeos;

        /// <summary>
        /// Items Combinaciones
        /// </summary>
        private List<Item> _ItemsCombinaciones;

        /// <summary>
        /// Lista de BloqueCascoEspecial para identificar cascos especiales
        /// </summary>
        private BloqueCascoEspecialLista _CascosEspeciales;


        //Enumerado Calco - Tipo
        #region Enumerado Calco - Tipo

        public const int TIPO_MUEBLE_BAJO = 3;
        /// <summary>
        /// Only the layer values 3, 9 and 4 are turned into type codes, by TipoMuebleBase; none of
        /// the remaining numbers is read by a switch in this class.
        /// </summary>
        public const int TIPO_MUEBLE_ALTO = 9;
        public const int TIPO_MUEBLE_ARMARIO = 4;
        public const int TIPO_MUEBLE_SOBREENCIMERA = 10;
        public const int TIPO_MUEBLE_CONCAJONES = 1001;
        public const int TIPO_MUEBLE_RINCON = 1002;
        public const int TIPO_MUEBLE_RINCON_CHAFLAN = 1003;
        public const int TIPO_MUEBLE_CHAFLAN = 1004;
        public const int TIPO_MUEBLE_TERMINAL = 1005;
        public const int TIPO_MUEBLE_COSTADO = 1006;
        public const int TIPO_MUEBLE_REGLETA = 1007;

        /// <summary>
        /// B, H and A are returned both by TipoMuebleBase and by TipoMueble when a CSC001, CSC002
        /// or CSC003 header is found; the other short strings are the results TipoMueble gives for
        /// kinds detected from script headers.
        /// </summary>
        public const string TIPO_MUEBLE_BAJO_STR = "B";
        /// <summary>
        /// The values ending in _CAT_ARMARIO_STR are headers searched for in the script, not type
        /// codes returned to callers.
        /// </summary>
        public const string TIPO_MUEBLE_BAJO_CAT_ARMARIO_STR = "CSC001";
        public const string TIPO_MUEBLE_ALTO_STR = "H";
        public const string TIPO_MUEBLE_ALTO_CAT_ARMARIO_STR = "CSC002";
        public const string TIPO_MUEBLE_ARMARIO_STR = "A";
        public const string TIPO_MUEBLE_ARMARIO_CAT_ARMARIO_STR = "CSC003";
        public const string TIPO_MUEBLE_SOBREENCIMERA_STR = "SE";
        public const string TIPO_MUEBLE_CONCAJONES_STR = "C";
        public const string TIPO_MUEBLE_RINCON_STR = "RI";
        public const string TIPO_MUEBLE_RINCON_CHAFLAN_STR = "RC";
        public const string TIPO_MUEBLE_CHAFLAN_STR = "CH";
        public const string TIPO_MUEBLE_TERMINAL_STR = "T";
        public const string TIPO_MUEBLE_COSTADO_STR = "CO";
        public const string TIPO_MUEBLE_REGLETA_STR = "RG";

        #endregion
        #endregion

        #region Contructores
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="itemAComparar"></param>
        /// <param name="itemCatalogo"></param>
        public ItemComparer(QuaneRix.Item itemAComparar, MelbeRo.MobiScriptHelper.Articulo itemCatalogo, CapituloEspecial capituloEspecial)
        {
            // This overload leaves _CascosEspeciales null, so TipoMueble skips the special-casco
            // lookup for instances built with it.
            this._Item = itemAComparar;
            this._Articulo = itemCatalogo;
            this._CapituloEspecial = capituloEspecial;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="itemAComparar"></param>
        /// <param name="itemCatalogo"></param>
        /// <param name="capituloEspecial"></param>
        /// <param name="listaCascosEspeciales"></param>
        public ItemComparer(QuaneRix.Item itemAComparar, MelbeRo.MobiScriptHelper.Articulo itemCatalogo, CapituloEspecial capituloEspecial, BloqueCascoEspecialLista listaCascosEspeciales)
        {
            this._Item = itemAComparar;
            this._Articulo = itemCatalogo;
            this._CapituloEspecial = capituloEspecial;
            this._CascosEspeciales = listaCascosEspeciales;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="itemAComparar"></param>
        /// <param name="itemCatalogo"></param>
        /// <param name="capituloEspecial"></param>
        /// <param name="listaCascosEspeciales"></param>
        public ItemComparer(QuaneRix.Item itemAComparar, MelbeRo.MobiScriptHelper.Articulo itemCatalogo, CapituloEspecial capituloEspecial, BloqueCascoEspecialLista listaCascosEspeciales, List<MelbeRo.MobiScriptHelper.Articulo> articulosEnBloque)
        {
            // Only this overload stores a list in _ArticulosEnBloque; the other two leave it null.
            this._Item = itemAComparar;
            this._Articulo = itemCatalogo;
            this._CapituloEspecial = capituloEspecial;
            this._CascosEspeciales = listaCascosEspeciales;
            this._ArticulosEnBloque = articulosEnBloque;
        }
        #endregion


        #region Propiedades
        /// <summary>
        /// Devuelve y establece el item a comparar
        /// </summary>
        public QuaneRix.Item ItemAComparar
        {
            get { return _Item; }
            // Setting a new item does not clear _Calco or _TipoMueble, so values already computed
            // for the previous item can carry over.
            set { _Item = value; }
        }

        /// <summary>
        /// Devuelve y establece el item del catálogo (Articulo)
        /// </summary>
        public MelbeRo.MobiScriptHelper.Articulo ItemCatalogo
        {
            get { return _Articulo; }
            set { _Articulo = value; }
        }

        /// <summary>
        /// Devuelve el calco del item a comparar
        /// </summary>
        public Int32 Calco
        {
            get
            {
                // -1 marks a layer not yet parsed; parsing runs only while the stored value is
                // negative and an item is present, so with a null item the getter returns -1 and
                // tries again on the next read.
                if (_Calco < 0 && _Item != null)
                {
                    Int32 calco;
                    // A layer that is not an integer makes TryParse fail and yield 0, which is
                    // then kept, so Calco is 0 rather than -1 for text such as "X3"; a negative
                    // layer such as "-2" is stored but parsed again on each read because it still
                    // passes the < 0 test.
                    Int32.TryParse(_Item.Layer, out calco);
                    _Calco = calco;
                }

                return _Calco;
            }
        }

        /// <summary>
        /// Devuelve el tipo de mueble a partir del calco
        /// </summary>
        public String TipoMuebleBase
        {
            get
            {
                String tipo = "";
                // Layer 3 gives "B", 9 gives "H" and 4 gives "A"; any other value, including 0
                // from an unparsable layer and -1 for a null item, falls through and leaves the
                // empty string.
                switch (this.Calco)
                {
                    case TIPO_MUEBLE_BAJO:
                        tipo = TIPO_MUEBLE_BAJO_STR;
                        break;
                    case TIPO_MUEBLE_ALTO:
                        tipo = TIPO_MUEBLE_ALTO_STR;
                        break;
                    case TIPO_MUEBLE_ARMARIO:
                        tipo = TIPO_MUEBLE_ARMARIO_STR;
                        break;
                }
                return tipo;
            }
        }

        /// <summary>
        /// Devuelve el tipo de mueble a partir del Calco y del contenido del script
        /// </summary>
        public String TipoMueble
        {
            get
            {
                Boolean esRincon, esTerminal, esChaflan, esSobreEncimera, bEsCoatMetallica, esCristales;
                Boolean bEsMuebleConCajones = false;

                // _Articulo and every link of this chain must be non-null; the script text is the
                // only input to all the header tests below.
                string script = _Articulo.TablaArticulosPadre.BloquePadre.Script;
                // Each flag is an independent test, so several can be true at once; the
                // assignments further down run in a fixed order and the last true flag decides the
                // result.
                esRincon = CapituloEspecial.DetectaTipoDeCascoRincon(script);
                // A header counts when it is followed by "(" or a space anywhere in the script, or
                // when the script starts with it; for example "EPT (60)" sets esSobreEncimera.
                esSobreEncimera = CompruebaCabeceraScript(script, "APT") || CompruebaCabeceraScript(script, "EPT");
                bool esChaflanAlto = CompruebaCabeceraScript(script, "HAPC") || CompruebaCabeceraScript(script, "BAPC");
                esChaflan = CompruebaCabeceraScript(script, "HPC") || CompruebaCabeceraScript(script, "BPC");
                esTerminal = CompruebaCabeceraScript(script, "HTPC") || CompruebaCabeceraScript(script, "BTPC");
                bEsCoatMetallica = CompruebaCabeceraScript(script, "JTB") || CompruebaCabeceraScript(script, "JOUELAT");

                esCristales = CompruebaCabeceraScript(script, "FIBF") || CompruebaCabeceraScript(script, "FIHF") || CompruebaCabeceraScript(script, "FIAF");

                // The armario headers are tried in the order CSC001, CSC002, CSC003, and the first
                // one found fixes the code to B, H or A; the later tests are skipped once one
                // matches.
                bool esCasquinArmario = false;
                esCasquinArmario = CompruebaCabeceraScript(script, TIPO_MUEBLE_BAJO_CAT_ARMARIO_STR);
                if (esCasquinArmario) _TipoMueble = "B";
                if (!esCasquinArmario)
                {
                    esCasquinArmario = CompruebaCabeceraScript(script, TIPO_MUEBLE_ALTO_CAT_ARMARIO_STR);
                    if (esCasquinArmario) _TipoMueble = "H";
                }
                if (!esCasquinArmario)
                {
                    esCasquinArmario = CompruebaCabeceraScript(script, TIPO_MUEBLE_ARMARIO_CAT_ARMARIO_STR);
                    if (esCasquinArmario) _TipoMueble = "A";
                }

                // Runs only when no armario header matched and a BloqueCascoEspecialLista was
                // supplied; the first block whose header list matches the script wins, and its
                // BlockCode becomes the type.
                if (!esCasquinArmario && _CascosEspeciales != null)
                {
                    string codBloqueEspecial = "";
                    foreach (BloqueCascoEspecial casco in _CascosEspeciales)
                    {
                        // codBloqueEspecial holds the current block's code while its headers are
                        // tested and is reset to "" when none match, so after the loop it is
                        // non-empty only for a matching block.
                        codBloqueEspecial = casco.BlockCode;
                        foreach (string cabecera in casco.Cascos)
                        {
                            if (CompruebaCabeceraScript(script, cabecera))
                            {
                                _TipoMueble = codBloqueEspecial;
                                esCasquinArmario = true;
                                break;
                            }
                        }
                        if (esCasquinArmario) break;
                        codBloqueEspecial = "";
                    }
                    // When a block matched, codBloqueEspecial still holds its BlockCode here, so
                    // _TipoMueble ends with that code.
                    if (!String.IsNullOrEmpty(codBloqueEspecial))
                    {
                        _TipoMueble = codBloqueEspecial;
                    }
                }

                // From here on each true flag overwrites _TipoMueble, so the priority from lowest
                // to highest is armario or special casco, then RI, RC, SE, CH, T, C, CO and
                // finally RG; a script with both "HPC(" and "JTB(" headers yields "CO".
                if (esRincon)
                {
                    this._TipoMueble = TIPO_MUEBLE_RINCON_STR;
                }

                if (esChaflanAlto)
                {
                    this._TipoMueble = TIPO_MUEBLE_RINCON_CHAFLAN_STR;
                }

                if (esSobreEncimera)
                {
                    this._TipoMueble = TIPO_MUEBLE_SOBREENCIMERA_STR;
                }

                if (esChaflan)
                {
                    this._TipoMueble = TIPO_MUEBLE_CHAFLAN_STR;
                }

                if (esTerminal)
                {
                    this._TipoMueble = TIPO_MUEBLE_TERMINAL_STR;
                }

                // The drawer check is skipped for every recognised type except costado and
                // regleta.
                if (!esRincon && //No puede ser rincon
                    !esChaflanAlto && //No puede ser rincon chaflan
                    !esSobreEncimera && //No puede ser sobre encimera
                    !esChaflan && //No puede ser chaflan
                    !esTerminal && //No puede ser terminal
                    !esCasquinArmario) //No puede ser casquin de armario
                {
                    //Comprobamos ahora que no sea un mueble con cajones
                    bEsMuebleConCajones = _CapituloEspecial.MuebleConCajones(script);
                }

                // MuebleConCajones is only called when none of the earlier flags matched, so "C"
                // can only replace an empty value or one left from a previous read.
                if (bEsMuebleConCajones)
                {
                    this._TipoMueble = TIPO_MUEBLE_CONCAJONES_STR;
                }

                // Costado and regleta are tested after the drawer result and are not part of the
                // exclusion above, so they override every earlier kind, and RG wins when both
                // headers are present.
                if (bEsCoatMetallica)
                {
                    this._TipoMueble = TIPO_MUEBLE_COSTADO_STR;
                }

                if (esCristales)
                {
                    this._TipoMueble = TIPO_MUEBLE_REGLETA_STR;
                }



                // _TipoMueble is not cleared at the start of the getter, so it is empty here only
                // when no read has set it yet; the layer-based type is then used and stored, and
                // later reads without a header match return that stored value.
                if (String.IsNullOrEmpty(this._TipoMueble))
                {
                    this._TipoMueble = this.TipoMuebleBase;
                }
                return this._TipoMueble;
            }
        }

        /// <summary>
        /// Comprueba si el item a comparar es con cajeo o no
        /// </summary>
        public Boolean ItemConCajeo
        {
            get
            {
                // True when any subitem code begins with "CAJ", or when the cajeo list or the
                // combination list of CapituloEspecial reports a non-empty match for the subitem
                // codes; && and || short-circuit in that order. Every subitem BlockCode must be
                // non-null, since StartsWith is called on it.
                Boolean bConCajeo = false;
                if (_Item != null)
                {
                    bConCajeo = ((from x in _Item.SubItems
                                  where x.BlockCode == "CAJ" || x.BlockCode.StartsWith("CAJ") //Si tiene algún bloque que sea para el cajeo
                                  select x).Any()) ||
                    _CapituloEspecial.CajeosArticulos.CheckCajeosInList((from x in _Item.SubItems select x.BlockCode).ToList()) != "" ||
                    _CapituloEspecial.Combinaciones.CheckCajeosInList((from x in _Item.SubItems select x.BlockCode).ToList()) != "";
                }
                return bConCajeo;
            }
        }

        /// <summary>
        /// Devuelve la lista de cajeos
        /// </summary>
        public List<Item> ItemsCajeos
        {
            get
            {
                // The same list instance is cleared and refilled on each read, so a reference
                // returned earlier changes when the property is read again.
                if (_ItemsCajeos != null) _ItemsCajeos.Clear();
                else _ItemsCajeos = new List<Item>();

                if (_ItemsCajeos.Count == 0)
                {
                    // CAJ-prefixed subitems are added first without removing repeats, so two
                    // subitems coded "CAJ1" both appear; _Item must be non-null here.
                    List<Item> cajsPorProg = (from x in _Item.SubItems
                                              where x.BlockCode == "CAJ" || x.BlockCode.StartsWith("CAJ") //Si tiene algún bloque que sea para el cajeo
                                              select x).ToList();
                    if (cajsPorProg != null) _ItemsCajeos.AddRange(cajsPorProg);

                    // Then subitems whose code is in BloquesCajeos or BloquesCajeosCombinados are
                    // added, each code once: both tests look at the list as it grows, so a code in
                    // both catalogues or already added as CAJ-prefixed is skipped. Subitems [CAJ1,
                    // CAJ1, X, X] with X in BloquesCajeos give [CAJ1, CAJ1, X].
                    for (Int32 i = 0; i < _Item.SubItems.Count; i++)
                    {
                        Item it = _Item.SubItems[i];

                        if (_CapituloEspecial.BloquesCajeos != null &&
                            (from x in _CapituloEspecial.BloquesCajeos where x.Codigo == it.BlockCode select x).Any() &&
                            !(from x in _ItemsCajeos where x.BlockCode == it.BlockCode select x).Any()
                            )
                        {
                            _ItemsCajeos.Add(it);
                        }
                        if (_CapituloEspecial.BloquesCajeosCombinados != null &&
                            (from x in _CapituloEspecial.BloquesCajeosCombinados where x.Codigo == it.BlockCode select x).Any() &&
                            !(from x in _ItemsCajeos where x.BlockCode == it.BlockCode select x).Any()
                            )
                        {
                            _ItemsCajeos.Add(it);
                        }
                    }
                }

                return _ItemsCajeos;
            }
        }

        /// <summary>
        /// Comprueba si el item a comparar es con diagonal o no
        /// </summary>
        public Boolean ItemConDiagonal
        {
            get
            {
                Boolean bConDiagonal = false;
                if (_Item != null)
                {
                    // Only a subitem whose code is exactly "DIA" counts; codes that merely start
                    // with "DIA" do not, unlike the CAJ prefix test for cajeos.
                    bConDiagonal = ((from x in _Item.SubItems
                                     where x.BlockCode == "DIA" //Si tiene algún bloque que sea para la diagonal
                                     select x).Any());
                }
                return bConDiagonal;
            }
        }

        /// <summary>
        /// Comprueba si el item a comparar es con combinación o no
        /// </summary>
        public Boolean ItemConCombinacion
        {
            get
            {
                Boolean bConCombinacion = false;
                if (_Item != null)
                {
                    // Delegates entirely to Combinaciones.CheckCombinacionInList with all subitem
                    // codes; any non-empty string it returns counts as a combination.
                    bConCombinacion = _CapituloEspecial.Combinaciones.CheckCombinacionInList((from x in _Item.SubItems select x.BlockCode).ToList()) != "";
                }
                return bConCombinacion;
            }
        }

        /// <summary>
        /// Devuelve la lista de combinaciones
        /// </summary>
        public List<Item> ItemsCombinaciones
        {
            get
            {
                // Rebuilt on every read into the same list instance; a subitem is kept when its
                // code is in BloquesCombinaciones and no earlier subitem with that code was kept,
                // so only the first subitem of each code is returned. _Item must be non-null.
                if (_ItemsCombinaciones != null) _ItemsCombinaciones.Clear();
                else _ItemsCombinaciones = new List<Item>();

                if (_ItemsCombinaciones == null || _ItemsCombinaciones.Count == 0)
                {
                    for (Int32 i = 0; i < _Item.SubItems.Count; i++)
                    {
                        Item it = _Item.SubItems[i];
                        if (_CapituloEspecial.BloquesCombinaciones != null &&
                            (from x in _CapituloEspecial.BloquesCombinaciones where x.Codigo == it.BlockCode select x).Any() &&
                            !(from x in _ItemsCombinaciones where x.BlockCode == it.BlockCode select x).Any()
                            )
                        {
                            _ItemsCombinaciones.Add(it);
                        }
                    }
                }
                return _ItemsCombinaciones;
            }
        }

        /// <summary>
        /// Comprueba si el item a comparar es especial o no
        /// </summary>
        public Boolean Especial
        {
            get
            {
                // Several rules can hold together: with width and height different, depth equal
                // and EspecialAnchoAltoDef off, EspecialAncho and EspecialAlto are both true.
                return this.EspecialAnchoAltoFondo || this.EspecialAnchoAlto || this.EspecialAnchoFondo || this.EspecialAltoFondo || this.EspecialAncho || this.EspecialAlto || this.EspecialFondo;
            }
        }

        /// <summary>
        /// Comprueba si es especial por Ancho, Alto y Fondo
        /// </summary>
        public Boolean EspecialAnchoAltoFondo
        {
            get
            {
                // The combined rules apply only when the matching switch in CapituloEspecial is
                // on; with it off, the dimensions fall back to the single-dimension rules.
                // _CapituloEspecial is read only when all needed differences are present, since &&
                // stops at the first false term.
                return this.DiferenciaAnchura && this.DiferenciaAltura && this.DiferenciaProfundidad && _CapituloEspecial.EspecialAnchoAltoFondoDef;
            }
        }

        /// <summary>
        /// Comprueba si es especial por Ancho y Alto
        /// </summary>
        public Boolean EspecialAnchoAlto
        {
            get
            {
                // Requiring the third dimension to be equal keeps the two-dimension rules from
                // overlapping with each other or with the three-dimension rule.
                return this.DiferenciaAnchura && this.DiferenciaAltura && !this.DiferenciaProfundidad && _CapituloEspecial.EspecialAnchoAltoDef;
            }
        }

        /// <summary>
        /// Comprueba si es especial por Ancho y Fondo
        /// </summary>
        public Boolean EspecialAnchoFondo
        {
            get
            {
                return this.DiferenciaAnchura && this.DiferenciaProfundidad && !this.DiferenciaAltura && _CapituloEspecial.EspecialAnchoFondoDef;
            }
        }

        /// <summary>
        /// Comprueba si es especial por Alto y Fondo
        /// </summary>
        public Boolean EspecialAltoFondo
        {
            get
            {
                return this.DiferenciaAltura && this.DiferenciaProfundidad && !this.DiferenciaAnchura && _CapituloEspecial.EspecialAltoFondoDef;
            }
        }

        /// <summary>
        /// Comprueba si es especial por Ancho 
        /// </summary>
        public Boolean EspecialAncho
        {
            get
            {
                // Width counts alone when it differs and none of the rules that include width
                // holds. Example: width and height differ, depth equal, EspecialAnchoAltoDef off,
                // so EspecialAnchoAlto is false and EspecialAncho is true.
                if (this._Item == null || this._Articulo == null) return false;
                return this._Item.Ancho != this._Articulo.Ancho && !this.EspecialAnchoAltoFondo && !this.EspecialAnchoAlto && !this.EspecialAnchoFondo;
            }
        }

        /// <summary>
        /// Comprueba si es especial por Alto 
        /// </summary>
        public Boolean EspecialAlto
        {
            get
            {
                if (this._Item == null || this._Articulo == null) return false;
                // Height is excluded by the full-size rule and by each combined rule that includes
                // height.
                return this._Item.Alto != this._Articulo.Altura && !this.EspecialAnchoAltoFondo && !this.EspecialAltoFondo && !this.EspecialAnchoAlto;
            }
        }

        /// <summary>
        /// Comprueba si es especial por Fondo
        /// </summary>
        public Boolean EspecialFondo
        {
            get
            {
                if (this._Item == null || this._Articulo == null) return false;
                // Depth is excluded by the full-size rule and by each combined rule that includes
                // depth.
                return this._Item.Fondo != this._Articulo.Profundidad && !this.EspecialAnchoAltoFondo && !this.EspecialAltoFondo && !this.EspecialAnchoFondo;
            }
        }

        /// <summary>
        /// Comprueba si hay diferencia de ancho
        /// </summary>
        public Boolean DiferenciaAnchura
        {
            get
            {
                // Dimensions are compared with != and no tolerance, width against Ancho, height
                // against Altura and depth against Profundidad; a null item or article gives
                // false, which also makes every Especial rule false.
                if (this._Item == null || this._Articulo == null) return false;
                return this._Item.Ancho != this._Articulo.Ancho;
            }
        }

        /// <summary>
        /// Comprueba si hay diferencia de altura
        /// </summary>
        public Boolean DiferenciaAltura
        {
            get
            {
                if (this._Item == null || this._Articulo == null) return false;
                return this._Item.Alto != this._Articulo.Altura;
            }
        }

        /// <summary>
        /// Comprueba si hay diferencia de fondo
        /// </summary>
        public Boolean DiferenciaProfundidad
        {
            get
            {
                if (this._Item == null || this._Articulo == null) return false;
                return this._Item.Fondo != this._Articulo.Profundidad;
            }
        }

        /// <summary>
        /// Comprueba si hay diferencia de ancho y de alto
        /// </summary>
        public Boolean DiferenciaAnchuraAltura
        {
            get
            {
                // Unlike EspecialAnchoAlto, these pair checks ignore the third dimension and the
                // CapituloEspecial switches, so DiferenciaAnchuraAltura is also true when all
                // three dimensions differ.
                return this.DiferenciaAnchura && this.DiferenciaAltura;
            }
        }

        /// <summary>
        /// Comprueba si hay diferencia de ancho y fondo
        /// </summary>
        public Boolean DiferenciaAnchuraProfundidad
        {
            get
            {
                return this.DiferenciaAnchura && this.DiferenciaProfundidad;
            }
        }

        /// <summary>
        /// Comprueba si hay diferencia de alto y de fondo
        /// </summary>
        public Boolean DiferenciaAlturaProfundidad
        {
            get
            {
                return this.DiferenciaAltura && this.DiferenciaProfundidad;
            }
        }
        #endregion

        /// <summary>
        /// Eliminamos los artículos que están en el listado de especiales que no tienen las condiciones específicas para ser especiales
        /// </summary>
        /// <param name="especial"></param>
        /// <returns></returns>
        public Boolean EliminaEspecial(string especial)
        {
            // Returns true when the item does not qualify for the given code, so the entry is
            // removed; a code matching no branch leaves false and the entry is kept. TipoMueble is
            // read first; it may set _TipoMueble and needs the article script chain.
            Boolean bElimina = false;
            string tipoMueble = this.TipoMueble;
            // With a known type, codes may carry a suffix: N__, L__ and R__ need two underscores,
            // NL_, LR_ and NR_ one, and the NLR family matches any text after those letters; with
            // an empty type only the exact codes in the switch further down count.
            if (!string.IsNullOrEmpty(tipoMueble))
            {
                // The plain code removes unless the item is special by that rule with no cajeo and
                // no diagonal, as !A || (A && C) || (A && D) reduces to !A || C || D; ECAJ keeps
                // only when special with a cajeo, EDIA only when special with a diagonal. Width
                // alone differing with a cajeo: "N" gives true, "ECAJN" false.
                if (especial == "N" || especial.StartsWith("N__"))
                {
                    bElimina = !this.EspecialAncho || (this.EspecialAncho && ItemConCajeo) || (this.EspecialAncho && ItemConDiagonal);
                }
                else if (especial == "ECAJN" || especial.StartsWith("ECAJN__"))
                {
                    bElimina = !this.EspecialAncho || (this.EspecialAncho && ItemConCajeo == false);
                }
                else if (especial == "EDIAN" || especial.StartsWith("EDIAN__"))
                {
                    bElimina = !this.EspecialAncho || (this.EspecialAncho && ItemConDiagonal == false);
                }
                // The seven groups are separate if statements, so a later group would overwrite
                // bElimina; the prefixes keep a code such as "NL_B" from reaching more than its
                // own group.
                if (especial == "L" || especial.StartsWith("L__"))
                {
                    bElimina = !this.EspecialAlto || (this.EspecialAlto && ItemConCajeo) || (this.EspecialAlto && ItemConDiagonal);
                }
                else if (especial == "ECAJL" || especial.StartsWith("ECAJL__"))
                {
                    bElimina = !this.EspecialAlto || (this.EspecialAlto && ItemConCajeo == false);
                }
                else if (especial == "EDIAL" || especial.StartsWith("EDIAL__"))
                {
                    bElimina = !this.EspecialAlto || (this.EspecialAlto && ItemConDiagonal == false);
                }
                if (especial == "R" || especial.StartsWith("R__"))
                {
                    bElimina = !this.EspecialFondo || (this.EspecialFondo && ItemConCajeo) || (this.EspecialFondo && ItemConDiagonal);
                }
                else if (especial == "ECAJR" || especial.StartsWith("ECAJR__"))
                {
                    bElimina = !this.EspecialFondo || (this.EspecialFondo && ItemConCajeo == false);
                }
                else if (especial == "EDIAR" || especial.StartsWith("EDIAR__"))
                {
                    bElimina = !this.EspecialFondo || (this.EspecialFondo && ItemConDiagonal == false);
                }
                // The two-dimension groups rely on rules that need the third dimension equal and
                // the matching switch on; when the rule is false, all three forms of the code give
                // true.
                if (especial == "NL" || especial.StartsWith("NL_"))
                {
                    bElimina = !this.EspecialAnchoAlto || (this.EspecialAnchoAlto && ItemConCajeo) || (this.EspecialAnchoAlto && ItemConDiagonal);
                }
                else if (especial == "ECAJNL" || especial.StartsWith("ECAJNL_"))
                {
                    bElimina = !this.EspecialAnchoAlto || (this.EspecialAnchoAlto && ItemConCajeo == false);
                }
                else if (especial == "EDIANL" || especial.StartsWith("EDIANL_"))
                {
                    bElimina = !this.EspecialAnchoAlto || (this.EspecialAnchoAlto && ItemConDiagonal == false);
                }
                if (especial == "LR" || especial.StartsWith("LR_"))
                {
                    bElimina = !this.EspecialAltoFondo || (this.EspecialAltoFondo && ItemConCajeo) || (this.EspecialAltoFondo && ItemConDiagonal);
                }
                else if (especial == "ECAJLR" || especial.StartsWith("ECAJLR_"))
                {
                    bElimina = !this.EspecialAltoFondo || (this.EspecialAltoFondo && ItemConCajeo == false);
                }
                else if (especial == "EDIALR" || especial.StartsWith("EDIALR_"))
                {
                    bElimina = !this.EspecialAltoFondo || (this.EspecialAltoFondo && ItemConDiagonal == false);
                }
                if (especial == "NR" || especial.StartsWith("NR_"))
                {
                    bElimina = !this.EspecialAnchoFondo || (this.EspecialAnchoFondo && ItemConCajeo) || (this.EspecialAnchoFondo && ItemConDiagonal);
                }
                else if (especial == "ECAJNR" || especial.StartsWith("ECAJNR_"))
                {
                    bElimina = !this.EspecialAnchoFondo || (this.EspecialAnchoFondo && ItemConCajeo == false);
                }
                else if (especial == "EDIANP" || especial.StartsWith("EDIANP_"))
                {
                    bElimina = !this.EspecialAnchoFondo || (this.EspecialAnchoFondo && ItemConDiagonal == false);
                }
                // Needs all three dimensions to differ and EspecialAnchoAltoFondoDef to be on for
                // any form of the code to be kept.
                if (especial == "NLR" || especial.StartsWith("NLR"))
                {
                    bElimina = !this.EspecialAnchoAltoFondo || (this.EspecialAnchoAltoFondo && ItemConCajeo) || (this.EspecialAnchoAltoFondo && ItemConDiagonal);
                }
                else if (especial == "ECAJNLR" || especial.StartsWith("ECAJNLR"))
                {
                    bElimina = !this.EspecialAnchoAltoFondo || (this.EspecialAnchoAltoFondo && ItemConCajeo == false);
                }
                else if (especial == "EDIANLR" || especial.StartsWith("EDIANLR"))
                {
                    bElimina = !this.EspecialAnchoAltoFondo || (this.EspecialAnchoAltoFondo && ItemConDiagonal == false);
                }
            }

            // Exclusive with the first block, since the two test opposite conditions on
            // tipoMueble; here only exact codes count, so "N__B" with an empty type matches
            // nothing and returns false.
            if (string.IsNullOrEmpty(tipoMueble))
            {
                // A null code matches no case here and gives false, while with a known type it
                // must be non-null because StartsWith is called on it.
                switch (especial)
                {
                    case "N":
                        bElimina = !this.EspecialAncho || (this.EspecialAncho && ItemConCajeo) || (this.EspecialAncho && ItemConDiagonal);
                        break;
                    case "ECAJN":
                        bElimina = !this.EspecialAncho || (this.EspecialAncho && ItemConCajeo == false);
                        break;
                    case "EDIAN":
                        bElimina = !this.EspecialAncho || (this.EspecialAncho && ItemConDiagonal == false);
                        break;
                    case "L":
                        bElimina = !this.EspecialAlto || (this.EspecialAlto && ItemConCajeo) || (this.EspecialAlto && ItemConDiagonal);
                        break;
                    case "ECAJL":
                        bElimina = !this.EspecialAlto || (this.EspecialAlto && ItemConCajeo == false);
                        break;
                    case "EDIAL":
                        bElimina = !this.EspecialAlto || (this.EspecialAlto && ItemConDiagonal == false);
                        break;
                    case "R":
                        bElimina = !this.EspecialFondo || (this.EspecialFondo && ItemConCajeo) || (this.EspecialFondo && ItemConDiagonal);
                        break;
                    case "ECAJR":
                        bElimina = !this.EspecialFondo || (this.EspecialFondo && ItemConCajeo == false);
                        break;
                    case "EDIAR":
                        bElimina = !this.EspecialFondo || (this.EspecialFondo && ItemConDiagonal == false);
                        break;
                    case "NL":
                        bElimina = !this.EspecialAnchoAlto || (this.EspecialAnchoAlto && ItemConCajeo) || (this.EspecialAnchoAlto && ItemConDiagonal);
                        break;
                    case "ECAJNL":
                        bElimina = !this.EspecialAnchoAlto || (this.EspecialAnchoAlto && ItemConCajeo == false);
                        break;
                    case "EDIANL":
                        bElimina = !this.EspecialAnchoAlto || (this.EspecialAnchoAlto && ItemConDiagonal == false);
                        break;
                    case "LR":
                        bElimina = !this.EspecialAltoFondo || (this.EspecialAltoFondo && ItemConCajeo) || (this.EspecialAltoFondo && ItemConDiagonal);
                        break;
                    case "ECAJLR":
                        bElimina = !this.EspecialAltoFondo || (this.EspecialAltoFondo && ItemConCajeo == false);
                        break;
                    case "EDIALR":
                        bElimina = !this.EspecialAltoFondo || (this.EspecialAltoFondo && ItemConDiagonal == false);
                        break;
                    case "NR":
                        bElimina = !this.EspecialAnchoFondo || (this.EspecialAnchoFondo && ItemConCajeo) || (this.EspecialAnchoFondo && ItemConDiagonal);
                        break;
                    case "ECAJNR":
                        bElimina = !this.EspecialAnchoFondo || (this.EspecialAnchoFondo && ItemConCajeo == false);
                        break;
                    case "EDIANP":
                        bElimina = !this.EspecialAnchoFondo || (this.EspecialAnchoFondo && ItemConDiagonal == false);
                        break;
                    case "NLR":
                        bElimina = !this.EspecialAnchoAltoFondo || (this.EspecialAnchoAltoFondo && ItemConCajeo) || (this.EspecialAnchoAltoFondo && ItemConDiagonal);
                        break;
                    case "ECAJNLR":
                        bElimina = !this.EspecialAnchoAltoFondo || (this.EspecialAnchoAltoFondo && ItemConCajeo == false);
                        break;
                    case "EDIANLR":
                        bElimina = !this.EspecialAnchoAltoFondo || (this.EspecialAnchoAltoFondo && ItemConDiagonal == false);
                        break;
                }
            }
            return bElimina;
        }

        /// <summary>
        /// Comprueba si la cabecera del script es la que se pasa como argumento.
        /// </summary>
        /// <param name="script"></param>
        /// <param name="cabeceraScript"></param>
        /// <returns></returns>
        private Boolean CompruebaCabeceraScript(string script, string cabeceraScript)
        {
            // A header matches when followed by "(" or a space anywhere in the script or when it
            // begins the script; the start test also accepts longer words, so "APTX" matches APT,
            // and a header inside arguments such as "F(JTB 2)" matches through the space test.
            // script must be non-null.
            return script.Contains(cabeceraScript + "(") || script.Contains(cabeceraScript + " (") || script.Contains(cabeceraScript + " ") || script.StartsWith(cabeceraScript);
        }
    }
}
