/*
 * Breaks a script into ScriptElem blocks, a dictionary of @VAR variables and six limit values, and
 * rebuilds script text from the blocks once their parameters change. Inicializa runs from the
 * constructor and from the Script setter: it clears earlier results and reads each @VAR
 * declaration. Then InitBasicElems groups words into blocks and flags the first block not written
 * with @VAR as principal, and InitMaximosMinimos reads each limit as the word after its name.
 * AddParam and the Establece methods edit a block's Params, and ModifiedScript joins the blocks'
 * Script texts with spaces. EstablecerValorVariable and RecuperarValorVariable instead work on raw
 * text, finding a variable name placed after @VAR and before a quote-equals.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MelbeRo.Utils
{
    public class ScriptParser
    {
        /// <summary>
        /// Inicializa upper-cases each word before looking for this marker, so it matches any case
        /// there; every other check compares it exactly as written.
        /// </summary>
        private const string                                VAR = "@VAR";
        private string                                      _Script;
        private string                                      _ModifiedScript;

        private bool                                        _HaveVars;
        private string                                      _Principal;
        private string                                      _BlockPrincipal;
        private string                                      _Items;
        List<ScriptElem>                                    _ScriptElems;
        /// <summary>
        /// Raw text of the six limits LMIN, LMAX, HMIN, HMAX, PMIN and PMAX. A limit whose name is
        /// not a word of the script is stored as empty text.
        /// </summary>
        private Dictionary<string, string>                  _MaximosMinimos;
        private Dictionary<string, ScriptVariable>          _Variables;

        public Dictionary<string, string> MaximosMinimos
        {
            get
            {
                // Created on first read, so callers can add entries before any parse has filled
                // it.
                if ( _MaximosMinimos == null )
                {
                    _MaximosMinimos = new Dictionary<string, string>();
                }
                return _MaximosMinimos;
            }
            set
            {
                _MaximosMinimos = value;
            }
        }

        public Dictionary<string, ScriptVariable> Variables
        {
            get
            {
                if ( _Variables == null )
                {
                    _Variables = new Dictionary<string, ScriptVariable>();
                }
                return _Variables;
            }
            set
            {
                _Variables = value;
            }
        }


        public string Script
        {
            get
            {
                return _Script;
            }
            set
            {
                _Script = value;
                // Setting Script re-parses at once and resets Items to "1", dropping any Items
                // value set before.
                Inicializa( value, "1" );
            }
        }

        public string ModifiedScript
        {
            get
            {
                // Rebuilt from the blocks on every read, so parameter edits made through AddParam
                // or the Establece methods show here.
                return RecuperaScript();
            }
            set
            {
                _ModifiedScript = value;
            }
        }


        public string Principal
        {
            get
            {
                return _Principal;
            }
            set
            {
                _Principal = value;
            }
        }

        /// <summary>
        /// The live list: editing an element's Params changes what ModifiedScript returns next.
        /// </summary>
        public List<ScriptElem> ScriptElems
        {
            get
            {
                return _ScriptElems;
            }
            set
            {
                _ScriptElems = value;
            }
        }

        public string LMIN
        {
            get
            {
                // Before any parse the dictionary may be missing, which gives empty text; after
                // InitMaximosMinimos all six keys exist.
                if ( _MaximosMinimos == null )
                {
                    return "";
                }
                return _MaximosMinimos[ "LMIN" ];
            }
        }

        public string LMAX
        {
            get
            {
                if ( _MaximosMinimos == null )
                {
                    return "";
                }
                return _MaximosMinimos[ "LMAX" ];
            }
        }

        public string PMIN
        {
            get
            {
                if ( _MaximosMinimos == null )
                {
                    return "";
                }
                return _MaximosMinimos[ "PMIN" ];
            }
        }

        public string PMAX
        {
            get
            {
                if ( _MaximosMinimos == null )
                {
                    return "";
                }

                return _MaximosMinimos[ "PMAX" ];
            }
        }

        public string HMIN
        {
            get
            {
                if ( _MaximosMinimos == null )
                {
                    return "";
                }

                return _MaximosMinimos[ "HMIN" ];
            }
        }

        public string HMAX
        {
            get
            {
                if ( _MaximosMinimos == null )
                {
                    return "";
                }
                return _MaximosMinimos[ "HMAX" ];
            }
        }

        public int LMINint
        {
            get
            {
                int int_LMIN;
                // Empty or non-numeric text reads as -1, the same in all six int properties: LMIN
                // "600" gives 600, and an absent LMIN gives -1.
                if (!int.TryParse( LMIN, out int_LMIN ) )
                {
                    return -1;
                }
                return int_LMIN;
            }
        }

        public int LMAXint
        {
            get
            {
                int int_LMAX;
                if ( !int.TryParse( LMAX, out int_LMAX ) )
                {
                    return -1;
                }
                return int_LMAX;
            }
        }

        public int PMINint
        {
            get
            {
                int int_PMIN;
                if ( !int.TryParse( PMIN, out int_PMIN ) )
                {
                    return -1;
                }
                return int_PMIN;
            }
        }

        public int PMAXint
        {
            get
            {
                int int_PMAX;
                if ( !int.TryParse( PMAX, out int_PMAX ) )
                {
                    return -1;
                }
                return int_PMAX;
            }
        }

        public int HMINint
        {
            get
            {
                int int_HMIN;
                if ( !int.TryParse( HMIN, out int_HMIN ) )
                {
                    return -1;
                }
                return int_HMIN;
            }
        }

        public int HMAXint
        {
            get
            {
                int int_HMAX;
                if ( !int.TryParse( HMAX, out int_HMAX ) )
                {
                    return -1;
                }
                return int_HMAX;
            }
        }

        public bool HaveVars
        {
            get
            {
                return _HaveVars;
            }
        }

        public string Items
        {
            get
            {
                return _Items;
            }
            set
            {
                _Items = value;
            }
        }


        public ScriptParser( string script, string items = "1" )
        {
            Inicializa( script, items );
        }

        /// <summary>
        /// Earlier blocks, limits and variables are cleared first, so a second parse through the
        /// Script setter does not mix with the first.
        /// </summary>
        private void Inicializa( string script, string items )
        {
            _Items          = items;
            _Principal      = "";
            _BlockPrincipal = "";

            if ( _ScriptElems == null )
            {
                _ScriptElems = new List<ScriptElem>();
            }
            else
            {
                _ScriptElems.Clear();

                // Needed because InitMaximosMinimos uses Add, which throws on a key already
                // present from the previous parse.
                if ( _MaximosMinimos != null )
                {
                    _MaximosMinimos.Clear();
                }

                if ( _Variables != null )
                {
                    _Variables.Clear();
                }
            }

            _Script = script;

            // Splits on quote, comma, equals and close-paren, so a declaration
            // @VAR"ANCHO"=600,T="Ancho" yields the words @VAR, ANCHO, 600, T and Ancho. An opening
            // parenthesis stays inside its word.
            string[] palabrasScript = script.ExtractWords( "\",=,)" );
            int i = 0;
            string key = "", value = "", text = "";
            bool fVar = false;
            foreach ( string palabra in palabrasScript )
            {
                if ( palabra.ToUpper().Contains( VAR ) )
                {
                    // Name and value are the next two words, ANCHO and 600 in the example. A value
                    // that is not an integer is stored as "0".
                    key = palabrasScript[ i + 1 ].Trim();
                    value = palabrasScript[ i + 2 ].Trim();

                    int valorNumerico;
                    if ( !int.TryParse( value, out valorNumerico ) )
                    {
                        value = "0";
                    }

                    fVar = true;
                }

                // Runs for every word, not only @VAR ones. For a declaration, a T three words
                // after the marker makes the next word its text, Ancho in the example.
                if ( i + 4 < palabrasScript.Count() )
                {
                    if ( palabrasScript[ i + 3 ].Trim().ToUpper() == "T" )
                    {
                        text = palabrasScript[ i + 4 ].Trim();
                    }
                }

                if ( fVar )
                {
                    // Add throws when the same name is declared twice in one script.
                    Variables.Add( key, new ScriptVariable( value, text ) );
                    key = "";
                    value = "";
                    text = "";
                    fVar = false;
                }

                i++;
            }

            _HaveVars = ( Variables.Count > 0 );

            InitBasicElems();
            InitMaximosMinimos();
        }

        /// <summary>
        /// Cuts the script on spaces and line breaks, then rebuilds block texts in three passes
        /// over the same word array, blanking each word it merges into another. Pass one glues a
        /// word like "(A=1)" onto the word before it. Pass two joins a bare block code with the
        /// words up to its closing parenthesis. Pass three turns each remaining word or still-open
        /// group into a ScriptElem and picks the principal.
        /// </summary>
        private void InitBasicElems()
        {
            int varNumPalabras = 0;

            string[] palabrasScript = _Script.ExtractWords( " " + System.Environment.NewLine );
            varNumPalabras = palabrasScript.Count();
            for ( int i = 0; i < varNumPalabras; i++ )
            {
                string varPalabra = palabrasScript[ i ].Trim();
                if ( varPalabra.Contains( "(" ) && varPalabra.Contains( ")" ) && varPalabra.StartsWith( "(" ) )
                {
                    // "SI (A=1)" becomes the words SI and (A=1); here they merge into SI(A=1) and
                    // the second slot is emptied.
                    palabrasScript[ i - 1 ] += palabrasScript[ i ];
                    palabrasScript[ i ] = "";
                }
            }

            for ( int i = 0; i < varNumPalabras; i++ )
            {
                string varPalabra = palabrasScript[ i ].Trim();
                if ( !string.IsNullOrEmpty( varPalabra ) && !varPalabra.Contains( "(" ) && !varPalabra.Contains( ")" ) )
                {
                    if ( i + 1 < varNumPalabras && palabrasScript[ i + 1 ].StartsWith( "(" ) )
                    {
                        // "SI (A=1, B=2)" gives SI, (A=1, and B=2). The words are appended without
                        // spaces up to the one holding ")", giving SI(A=1,B=2).
                        for ( int j = i + 1; j < varNumPalabras; j++ )
                        {
                            string varSiguiente = palabrasScript[ j ];
                            palabrasScript[ i ] += palabrasScript[ j ];
                            palabrasScript[ j ] = "";
                            if ( varSiguiente.Contains( ")" ) )
                            {
                                break;
                            }
                        }
                    }
                }
                else if ( i < varNumPalabras - 1 && palabrasScript[ i ].Contains( "(" ) && !palabrasScript[ i ].Contains( ")" ) && palabrasScript[ i + 1 ].Contains( ")" ) && !palabrasScript[ i + 1 ].Contains( "(" ) )
                {
                    // Covers a block already opened in its first word: "SI(A=1, B=2)" gives
                    // SI(A=1, and B=2), rejoined with a space as SI(A=1, B=2). Only one following
                    // word is taken.
                    palabrasScript[ i ] = palabrasScript[ i ] + " " + palabrasScript[ i + 1 ];
                    palabrasScript[ i + 1 ] = "";
                }
            }

            for ( int i = 0; i < varNumPalabras; i++ )
            {
                string varPalabra = palabrasScript[ i ].Trim();
                if ( !string.IsNullOrEmpty( varPalabra ) )
                {
                    // A balanced word, or one with no parentheses at all, is a block by itself. A
                    // word still open after the earlier passes, such as SI(A=1, followed by B=2,
                    // and C=3), is gathered below into SI(A=1, B=2, C=3).
                    if ( ( varPalabra.Contains( "(" ) && varPalabra.Contains( ")" ) || ( !varPalabra.Contains( "(" ) && !varPalabra.Contains( ")" ) ) ) && !varPalabra.StartsWith( "(" ) )
                    {
                        ScriptElem varElemento = new ScriptElem( varPalabra );
                        _ScriptElems.Add( varElemento );

                        // The first block not written with @VAR becomes the principal one. A word
                        // without "(" has no block code, so _BlockPrincipal is set to null for it.
                        if ( !varPalabra.Contains( VAR ) && string.IsNullOrEmpty( _Principal ) )
                        {
                            _Principal = varPalabra;
                            _BlockPrincipal = varElemento.BlockCode;
                            varElemento.Principal = true;
                        }
                    }
                    else
                    {
                        string varElemento = "";
                        for ( int j = i; j < varNumPalabras; j++ )
                        {
                            // The words keep the spaces between them, as in the script.
                            varElemento += ( j > i ? " " : "" ) + palabrasScript[ j ];
                            if ( palabrasScript[ j ].Contains( ")" ) )
                            {
                                // The loop goes on after the closing word.
                                i = j;
                                break;
                            }
                        }

                        ScriptElem varElementoScript = null;
                        if ( !string.IsNullOrEmpty( varElemento ) )
                        {
                            varElementoScript = new ScriptElem( varElemento );
                            _ScriptElems.Add( varElementoScript );
                        }

                        if ( !varElemento.Contains( VAR ) && string.IsNullOrEmpty( _Principal ) )
                        {
                            _Principal = varElemento;
                            _BlockPrincipal = varElementoScript.BlockCode;
                            varElementoScript.Principal = true;
                        }
                    }
                }
            }
        }

        private void InitMaximosMinimos()
        {
            if ( _MaximosMinimos == null )
            {
                _MaximosMinimos = new Dictionary<string, string>();
            }
            // Each limit is read on its own. One missing from the script is stored as empty text,
            // which the int properties turn into -1.
            MaximosMinimos.Add( "LMIN", ParseParam( "LMIN" ) );
            MaximosMinimos.Add( "LMAX", ParseParam( "LMAX" ) );
            MaximosMinimos.Add( "HMIN", ParseParam( "HMIN" ) );
            MaximosMinimos.Add( "HMAX", ParseParam( "HMAX" ) );
            MaximosMinimos.Add( "PMIN", ParseParam( "PMIN" ) );
            MaximosMinimos.Add( "PMAX", ParseParam( "PMAX" ) );
        }

        /// <summary>
        /// Finds the name as a whole word in any case, then takes the word after its first
        /// exact-case occurrence in the default word split. In "SI(LMIN=600,LMAX=900)" the words
        /// are SI, LMIN, 600, LMAX and 900, so LMIN gives 600.
        /// </summary>
        private string ParseParam( string param )
        {
            string myParam = "";

            if ( _Script.ContainsWord( param ) )
            {
                List<string> varPalabrasScript = _Script.ExtractWords().ToList<string>();
                myParam = varPalabrasScript[ varPalabrasScript.IndexOf( param ) + 1 ];
            }
            return myParam;
        }

        /// <summary>
        /// Builds a copy of the principal block under another block code and inserts it before the
        /// principal text in Script: principal SI(A=1) with S turns SI(A=1) into S(A=1) SI(A=1).
        /// Every occurrence of the principal text is replaced, and First throws if no block matches
        /// it.
        /// </summary>
        public string ScriptConCajaEstiramiento( string script )
        {
            string mod = _ScriptElems.Where( x => x.Elem == _Principal ).First().Caja( script );
            return Script.Replace( _Principal, mod + " " + _Principal );
        }


        public string AddParam( string param, string value = "" )
        {
            // Works on the first block in the list, whatever its Principal flag. An existing
            // parameter is overwritten and a new one appended, then the whole script is rebuilt.
            ScriptElem principal = _ScriptElems.FirstOrDefault();

            if ( principal != null )
            {
                if ( principal.Params.ContainsKey( param ) )
                {
                    principal.Params[ param ] = value;
                }
                else
                {
                    principal.Params.Add( param, value );
                }
            }

            return RecuperaScript();
        }

        public string AddParam( string block, string param, string value = "" )
        {
            // Matches the block code exactly and takes the first such block. With no match nothing
            // changes, but the rebuilt script is still returned.
            ScriptElem principal = _ScriptElems.Where( x => x.BlockCode == block ).FirstOrDefault();

            if ( principal != null )
            {
                if ( principal.Params.ContainsKey( param ) )
                {
                    principal.Params[ param ] = value;
                }
                else
                {
                    principal.Params.Add( param, value );
                }
            }

            return RecuperaScript();
        }

        /// <summary>
        /// Joins each block's Script with single spaces and cuts the last one. Blocks are written
        /// from their Params, so the original spacing inside blocks is not kept.
        /// </summary>
        private string RecuperaScript()
        {
            string scriptRecuperado = "";
            foreach ( ScriptElem varElemento in _ScriptElems )
            {
                scriptRecuperado += varElemento.Script + " ";
            }

            if ( scriptRecuperado.Length > 1 )
            {
                return scriptRecuperado.Substring( 0, scriptRecuperado.Length - 1 );
            }
            return scriptRecuperado;
        }

        public string EstablecerValorVariable( string script, string variable, string valor )
        {
            string[] separatedVar = script.Split( new string[] { variable }, StringSplitOptions.RemoveEmptyEntries );

            string nuevoScript = string.Empty;
            int index = -1;
            string textValor = string.Empty;

            for ( int i = 0; i < separatedVar.Count(); i++ )
            {
                if ( i > 0 )
                {
                    if ( separatedVar[ i ].TrimStart().StartsWith( "\"=" ) && separatedVar[ i - 1 ].TrimStart().Contains( VAR ) )
                    {
                        // Hemos encontrado el elemento a sustituir
                        textValor = ColocaValorVariable( separatedVar[ i ], valor );
                        // Only the last index is kept, so when several pieces match, only the last
                        // one is rewritten.
                        index = i;
                    }
                }
            }

            // Una vez encontrado recomponemos el script con el nuevo valor
            for ( int i = 0; i < separatedVar.Count(); i++ )
            {
                if ( i != index )
                {
                    nuevoScript += separatedVar[ i ];
                }
                else
                {
                    nuevoScript += textValor;
                }

                // The name is put back between pieces, not after the last one, which restores the
                // text around each split point.
                if ( i < separatedVar.Count() - 1 )
                {
                    nuevoScript += variable;
                }
            }

            return nuevoScript;
        }


        public string RecuperarValorVariable( string script, string variable )
        {
            // Uses the same search as EstablecerValorVariable: the last matching piece wins, and
            // with no match the result is empty. @VAR"ANCHO"=600,T with ANCHO gives 600.
            string[] separatedVar = script.Split( new string[] { variable }, StringSplitOptions.RemoveEmptyEntries );

            string newValue     = string.Empty;

            for ( int i = 0; i < separatedVar.Count(); i++ )
            {
                if ( i > 0 )
                {
                    if ( separatedVar[ i ].TrimStart().StartsWith( "\"=" ) && separatedVar[ i - 1 ].TrimStart().Contains( VAR ) )
                    {
                        // Hemos encontrado el elemento
                        newValue = RecuperaValor( separatedVar[ i ] );
                    }
                }
            }

            return newValue;
        }


        public string ColocaValorVariable( string textoValor, string valorSustitucion )
        {
            // The value runs up to the first comma, space or close-paren, or to the end. "\"=5,T"
            // with "9" gives "\"=9,T".
            int posicionEnValor = textoValor.Length;
            for ( int i = 0; i < textoValor.Length; i++ )
            {
                if ( textoValor[ i ] == ',' || textoValor[ i ] == ' ' || textoValor[ i ] == ')' )
                {
                    posicionEnValor = i;
                    break;
                }
            }

            // Whatever follows the old value, such as further parameters, is kept as it was.
            return "\"=" + valorSustitucion + textoValor.Substring( posicionEnValor );
        }


        public string RecuperaValorParametroDePrincipal( string parametro )
        {
            // Uses the block flagged by InitBasicElems, but the value is then read through its
            // BlockCode, so the first block with that code is the one read.
            ScriptElem principal = _ScriptElems.Where( x => x.Principal == true ).FirstOrDefault();
            return RecuperaValorParametroDeElemento( principal.BlockCode, parametro );
        }

        public void EstableceValorParametroDePrincipal( string parametro, string valor )
        {
            ScriptElem principal = _ScriptElems.Where( x => x.Principal == true ).FirstOrDefault();
            // Does nothing when no block is principal.
            if ( principal != null )
            {
                EstableceValorParametroDeElemento( principal.BlockCode, parametro, valor );
            }
        }

        /// <summary>
        /// Returns empty when the block is missing, when the parameter is absent, and when the
        /// parameter has no value.
        /// </summary>
        public string RecuperaValorParametroDeElemento( string elemento, string parametro )
        {
            string valor = "";
            ScriptElem block = _ScriptElems.Where( x => x.BlockCode == elemento ).FirstOrDefault();
            if ( block != null && block.Params.ContainsKey( parametro ) )
            {
                valor = block.Params[ parametro ];
            }
            return valor;
        }

        /// <summary>
        /// Only overwrites a parameter that already exists; unlike AddParam it never adds one.
        /// </summary>
        public void EstableceValorParametroDeElemento( string elemento, string parametro, string valor )
        {
            ScriptElem block = _ScriptElems.Where( x => x.BlockCode == elemento ).FirstOrDefault();
            if ( block != null && block.Params.ContainsKey( parametro ) )
            {
                block.Params[ parametro ] = valor;
            }
        }

        /// <summary>
        /// Skips the leading "\"=": "\"=12,T" gives "12", and with no terminator the value runs to
        /// the end.
        /// </summary>
        public string RecuperaValor( string textoValor )
        {
            int posicionEnValor = textoValor.Length;
            for ( int i = 0; i < textoValor.Length; i++ )
            {
                if ( textoValor[ i ] == ',' || textoValor[ i ] == ' ' || textoValor[ i ] == ')' )
                {
                    posicionEnValor = i;
                    break;
                }
            }

            return textoValor.Substring( 2, posicionEnValor - 2 );
        }
    }

    /// <summary>
    /// Elems son los bloques por defecto de Mobiscript
    /// A modo de ejemplo:
    /// SI(),SJ(),S(),RH()
    /// Params son los parámetros de estos bloques. A modo de ejemplo para SI:
    /// WIDTH,HEIGHT,DEPTH,AXIS,TABLE,KEY
    /// </summary>
    public class ScriptElem
    {
        private string                      _Elem;
        private string                      _BlockCode;
        private string                      _SeparatedBy;
        private bool                        _Principal;

        /// <summary>
        /// Parameter names mapped to values. A name written without "=" maps to empty text, and
        /// Script writes it back as the bare name.
        /// </summary>
        private Dictionary<string, string>  _Params;

        public string Elem
        {
            get
            {
                return _Elem;
            }
            set
            {
                _Elem = value;
            }
        }

        public string BlockCode
        {
            get
            {
                return _BlockCode;
            }
            set
            {
                _BlockCode = value;
            }
        }

        public Dictionary<string, string> Params
        {
            get
            {
                return _Params;
            }
        }

        /// <summary>
        /// Text before the first "(" is the block code; text after it, split on comma and
        /// close-paren and trimmed, gives the parameters. Repeated names keep their first value.
        /// Without "(" the block code stays null.
        /// </summary>
        public ScriptElem( string value )
        {
            _Elem   = value;

            _Params = new Dictionary<string, string>();

            if ( value.Contains( "(" ) )
            {
                string[] splited    = value.Split( new string[] { "(" }, StringSplitOptions.RemoveEmptyEntries );

                _BlockCode          = splited[ 0 ].Trim();

                // Only the text after the first "(" is read: "SI(WIDTH=600, AXIS)" gives WIDTH
                // mapped to 600 and AXIS mapped to empty.
                string[] split2     = splited[ 1 ].ExtractWords( ",)" ).Select( x => x.Trim() ).ToArray();

                foreach ( string varPalabra in split2 )
                {
                    if ( varPalabra.Contains( "=" ) )
                    {
                        // Every "=" splits, and only the piece between the first and second is
                        // kept as the value: A=1=2 stores 1, and A= stores empty text.
                        string[] nombreValor    = varPalabra.Split( new string[] { "=" }, StringSplitOptions.None );
                        if ( !_Params.ContainsKey( nombreValor[ 0 ] ) )
                        {
                            _Params.Add( nombreValor[ 0 ], string.IsNullOrEmpty( nombreValor[ 1 ] ) ? "" : nombreValor[ 1 ] );
                        }
                    }
                    else
                    {
                        if ( !_Params.ContainsKey( varPalabra ) )
                        {
                            _Params.Add( varPalabra, "" );
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilt from block code and parameters: "SI(WIDTH=600, AXIS)" comes back as
        /// SI(WIDTH=600,AXIS). With no parameters the block code alone is returned, so SI() comes
        /// back as SI, and text without "(" comes back unchanged.
        /// </summary>
        public string Script
        {
            get
            {
                string valueProperty    = "";
                if ( _Params.Count > 0 )
                {
                    string valorParametros    = "";
                    foreach ( KeyValuePair<string, string> varKvp in _Params )
                    {
                        if ( !string.IsNullOrEmpty( varKvp.Value ) )
                        {
                            valorParametros    += varKvp.Key + "=" + varKvp.Value + ",";
                        }
                        else
                        {
                            valorParametros    += varKvp.Key + ",";
                        }
                    }
                    // The loop leaves one trailing comma, which is cut here; a Count above 0
                    // guarantees there is one.
                    valorParametros = valorParametros.Substring( 0, valorParametros.Length - 1 );
                    valueProperty = string.Format( "{0}({1})", _BlockCode, valorParametros );
                }
                else
                {
                    valueProperty = _BlockCode ?? _Elem;
                }

                return valueProperty;
            }
        }

        public bool Principal
        {
            get
            {
                return _Principal;
            }
            set
            {
                _Principal = value;
            }
        }

        public string SeparatedBy
        {
            get
            {
                return _SeparatedBy;
            }
            set
            {
                _SeparatedBy = value;
            }
        }

        /// <summary>
        /// Swaps the block code in the original text, keeping parameters as written: SI(A=1) with S
        /// gives S(A=1). Every occurrence of the code followed by "(" is replaced.
        /// </summary>
        public string Caja( string caja )
        {
            return Elem.Replace( BlockCode + "(", caja + "(" );
        }
    }

    public class ScriptVariable
    {
        private string _VarValue;
        private string _VarText;

        public string VarValue
        {
            get
            {
                return _VarValue;
            }
            set
            {
                _VarValue = value;
            }
        }

        public string VarText
        {
            get
            {
                return _VarText;
            }
            set
            {
                _VarText = value;
            }
        }

        public ScriptVariable( string value, string text )
        {
            _VarValue   = value;
            _VarText    = text;
        }
    }
}
