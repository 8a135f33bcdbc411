/*
 * Records, per scene object, which child components are locked by program along with one cajeo
 * note, and runs catalog-driven special operations that adjust prices and a count on a marked
 * child. SceneCustomInfoState builds a text state of the form "id@ref--block--childId-#-...@note"
 * from children whose OI_CST_INT8_4 is "1". It stores that text in scene custom info under
 * "vESP10_" plus the object id, then reads it back to relock children, list, delete or look up
 * entries. SpecialOperationInvoke maps a reference to an entry of a caller-supplied dictionary and
 * calls the named public method of SpecialOperationMethods by reflection, putting its static
 * AppliKD and CurrentObj in front of the stored arguments, so both must be set first. The price
 * methods write the new OI_CST_STR_7 text plus a "SOI_"-keyed copy that CheckAndRestoreInfoPrice
 * later writes back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using BriroNia.Classes;
using BriroNia.Utils;
using KD.SDK;
using static KD.SDK.CatalogEnum;
using static KD.SDK.SceneEnum;

namespace BriroNia.Classes
{
    /// <summary>
    /// Saves and restores the lock state of an object's children as one string in scene custom
    /// info. The two lists are also rebuilt from that string on request.
    /// </summary>
    public class SceneCustomInfoState
    {
        private Appli _Appli;
        /// <summary>
        /// Cached from the Appli at construction, so every read and write in this class goes to
        /// that one scene.
        /// </summary>
        private KD.SDK.Scene _Scene;
        /// <summary>
        /// Optional; when null, only the "CAJ" and "ECAJ..." block code rules decide which child
        /// carries the cajeo note.
        /// </summary>
        private CapituloEspecial _Ce;

        /// <summary>
        /// Shared with _ListaReferencias: both are cleared and refilled by ConstruyeListas on every
        /// ListaBloques or ListaReferencias call.
        /// </summary>
        private List<string> _ListaBloques;

        private List<string> _ListaReferencias;

        public SceneCustomInfoState(Appli appli, CapituloEspecial ce = null)
        {
            _Appli = appli;
            _Scene = _Appli.Scene;
            _Ce = ce;
        }        

        /// <summary>
        /// Separates entries inside the middle part of the state, while STRING_COMPINFO_SEP
        /// separates the ref, block code and child id inside one entry.
        /// </summary>
        public const string STRING_STATE_SEP = "-#-";
        public const string STRING_COMPINFO_SEP = "--";
        /// <summary>
        /// Overwrites any earlier stored state for the object with the current locked children, so
        /// calling it after unlocking a child drops that child's entry.
        /// </summary>
        public void SaveObjectState(int idObject)
        {
            SaveObjectStateStr(idObject, BuildObjectState(idObject));
        }

        /// <summary>
        /// Relocks children listed in the stored state and copies the stored note back into
        /// OI_CST_STR_9 of cajeo children. Children not listed are left as they are, so this never
        /// unlocks anything.
        /// </summary>
        public void RestoreObjectState(int idObject)
        {
            // Empty pieces are dropped, so [0] is the object id, [1] the entries and [2] the note
            // when present.
            var statePlusInfoCajeo = GetObjectStateInCustomInfo(idObject).Split(new string[] { "@" }, StringSplitOptions.RemoveEmptyEntries);
            // A state saved with no locked children and no note splits to just the id, so nothing
            // is restored.
            if (statePlusInfoCajeo.Count() > 1)
            {
                var state = statePlusInfoCajeo[1].Split(new string[] { STRING_STATE_SEP }, StringSplitOptions.RemoveEmptyEntries).ToList();
                // Children are walked recursively (true), matching how BuildObjectState collected
                // them, and every child is compared against every entry.
                for (int i = 0; i < _Scene.ObjectGetChildrenNb(idObject, true); i++)
                {
                    int idSubObj = _Scene.ObjectGetChildId(idObject, i, true);
                    var refCode = _Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CAT_REF);
                    foreach (string s in state)
                    {
                        // An entry with no field separators is a bare reference and relocks every
                        // child with that ref, not a single child.
                        if (s == refCode)
                        {
                            _Scene.ObjectSetInfo(idSubObj, "1", ObjectInfo.OI_CST_INT8_4); // bloqueo por programación
                            var blockcode = _Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CAT_RI);
                            // Here the note is written unconditionally, unlike the three-field
                            // branch below, which first checks whether it is already present.
                            if ((blockcode == "CAJ" || blockcode.StartsWith("CAJ")) && statePlusInfoCajeo.Count() > 2)
                            {
                                _Scene.ObjectSetInfo(idSubObj, statePlusInfoCajeo[2], ObjectInfo.OI_CST_STR_9);
                            }
                        }
                        else
                        {
                            // Entries written by BuildObjectState split into ref, block code and
                            // child id.
                            var refyobjyBloque = s.Split(new string[] { STRING_COMPINFO_SEP }, StringSplitOptions.RemoveEmptyEntries).ToList();
                            if (refyobjyBloque.Count >= 3)
                            {
                                int codBloque;
                                // An unparsable third field leaves codBloque at 0.
                                int.TryParse(refyobjyBloque[2], out codBloque);
                                // Both the ref and the child id must match, so an entry relocks
                                // only the child it was saved from. Another child with the same
                                // ref stays unlocked.
                                if (refyobjyBloque[0] == refCode && idSubObj == codBloque)
                                {
                                    _Scene.ObjectSetInfo(idSubObj, "1", ObjectInfo.OI_CST_INT8_4); // bloqueo por programación
                                    var blockcode = _Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CAT_RI);
                                    // With _Ce set, a block listed in BloquesCajeos also gets the
                                    // note. BloquesCajeosCombinados is not checked here, although
                                    // BuildObjectState checks it.
                                    if (((blockcode == "CAJ" || blockcode.StartsWith("CAJ")) ||
                                        (_Ce != null && _Ce.BloquesCajeos != null && _Ce.BloquesCajeos.Where(x => x.Codigo == blockcode).Any())) && statePlusInfoCajeo.Count() > 2)
                                    {
                                        var infoCajeoObra = statePlusInfoCajeo[2];
                                        // Skips the write when the current note already contains
                                        // the saved one, so a longer note that includes it is
                                        // kept.
                                        if (!_Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CST_STR_9).Contains(infoCajeoObra))
                                        {
                                            _Scene.ObjectSetInfo(idSubObj, statePlusInfoCajeo[2], ObjectInfo.OI_CST_STR_9);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// True when anything is stored under the object's key, even a state with no entries.
        /// </summary>
        public bool ObjectStateSaved(int idObject)
        {
            return !string.IsNullOrEmpty(GetObjectStateInCustomInfo(idObject));
        }

        /// <summary>
        /// The key depends only on the object id, so each object has exactly one stored state and a
        /// new save replaces it.
        /// </summary>
        public string GetObjectStateInCustomInfo(int idObject)
        {
            var custInfoKey = "vESP10_" + idObject;
            return _Scene.SceneGetCustomInfo(custInfoKey);
        }

        /// <summary>
        /// Gives the string SaveObjectState would store now, for comparison with
        /// GetObjectStateInCustomInfo without saving.
        /// </summary>
        public string GetCurrentObjectState(int idObject)
        {
            return BuildObjectState(idObject);
        }

        /// <summary>
        /// Returns the stored note, minus everything up to and including its first
        /// Environment.NewLine. For a note "A" + NewLine + "B" the result is "B"; without a note it
        /// is "".
        /// </summary>
        public string ObjectStateDescriptionCajeo(int idObject)
        {
            string infoCajeo = "";
            var statePlusInfoCajeo = GetObjectStateInCustomInfo(idObject).Split(new string[] { "@" }, StringSplitOptions.RemoveEmptyEntries);
            if (statePlusInfoCajeo.Count() > 2)
            {
                // Takes the last piece, which is the note when exactly three pieces exist. If the
                // note itself contained "@", only its tail after the last "@" is used.
                infoCajeo = statePlusInfoCajeo[statePlusInfoCajeo.Count() - 1];
            }
            if (infoCajeo.Contains(Environment.NewLine))
            {
                int nlIndx = infoCajeo.IndexOf(Environment.NewLine);
                infoCajeo = infoCajeo.Substring(nlIndx + Environment.NewLine.Length);
            }

            return infoCajeo;
        }

        /// <summary>
        /// Collects every child locked by program (OI_CST_INT8_4 == "1") into "ref--block--childId"
        /// entries joined by "-#-", and picks up one cajeo note.
        /// </summary>
        private string BuildObjectState(int idObject)
        {
            string state = "";
            string infoCajeoObra = "";
            int childNb = _Scene.ObjectGetChildrenNb(idObject, true);
            for (int i = 0; i < childNb; i++)
            {
                int idSubObj = _Scene.ObjectGetChildId(idObject, i, true);
                var childLockPrg = _Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CST_INT8_4);
                if (childLockPrg == "1")
                {
                    var refCode = _Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CAT_REF);
                    var blockCode = _Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CAT_RI);
                    // Each matching child overwrites infoCajeoObra, so the last cajeo child found
                    // supplies the note, even an empty one.
                    if (blockCode == "CAJ" || blockCode.StartsWith("CAJ") || 
                        (blockCode.Contains("ECAJL") || blockCode.Contains("ECAJLR") || blockCode.Contains("ECAJN") || blockCode.Contains("ECAJNL") || blockCode.Contains("ECAJNLR") || blockCode.Contains("ECAJNR") || blockCode.Contains("ECAJR")))
                    {
                        infoCajeoObra = _Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CST_STR_9);
                    }
                    if (_Ce != null)
                    {
                        // The _Ce lists are consulted only while no note has been found, so a note
                        // from a prefixed block code is not replaced by one from these lists.
                        if (string.IsNullOrEmpty(infoCajeoObra))
                        {
                            if ((_Ce.BloquesCajeos != null && _Ce.BloquesCajeos.Where(x => x.Codigo == blockCode).Any())
                                || (_Ce.BloquesCajeosCombinados != null && _Ce.BloquesCajeosCombinados.Where(x => x.Codigo == blockCode).Any()))
                            {
                                infoCajeoObra = _Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CST_STR_9);
                            }
                        }
                    }
                    // Example: ref "R1", block "CAJ60", child 57 add "R1--CAJ60--57-#-".
                    state += refCode + STRING_COMPINFO_SEP + blockCode + STRING_COMPINFO_SEP + idSubObj.ToString() + STRING_STATE_SEP;
                }
            }
            // Removes the trailing separator left by the last entry.
            if (state.EndsWith(STRING_STATE_SEP))
            {
                state = state.Substring(0, state.Length - (STRING_STATE_SEP.Length));
            }
            if (!string.IsNullOrEmpty(infoCajeoObra))
            {
                state = state + "@" + infoCajeoObra;
            }
            // Example result for object 12: "12@R1--CAJ60--57@note", or "12@R1--CAJ60--57" when no
            // note was found.
            return idObject + "@" + state;
        }

        /// <summary>
        /// Removes the first entry whose ref (first field), or whole text for a bare entry, equals
        /// referencia, then saves the result.
        /// </summary>
        public bool DeleteComponentFromState(int idObject, string referencia)
        {
            bool result = false;
            string state = GetObjectStateInCustomInfo(idObject);
            // Only the entries of "id@entries@note" are searched; the id and the note are written
            // back around them.
            string[] partes = state.Split(new string[] { "@" }, StringSplitOptions.None);
            int iEntradas = partes.Length > 1 ? 1 : 0;
            string[] components = partes[iEntradas].Split(new string[] { STRING_STATE_SEP }, StringSplitOptions.None);
            int rank = 0;
            bool found = false;
            // Only the first field is compared here, unlike CheckExistsComponenteByRefCode, which
            // also accepts a match on the block code.
            foreach (string c in components)
            {
                if (!c.Contains(STRING_COMPINFO_SEP))
                {
                    if (c == referencia)
                    {
                        found = true;
                        break;
                    }
                }
                else
                {
                    string[] compInfo = c.Split(new string[] { STRING_COMPINFO_SEP }, StringSplitOptions.None);
                    if (compInfo.Length > 1 && compInfo[0] == referencia)
                    {
                        found = true;
                        break;
                    }
                }
                // Counts entries passed, so after the loop rank is the index of the match in
                // components.
                rank++;
            }
            if (found)
            {
                if (rank >= 0)
                {
                    int i = 0;
                    state = "";
                    // Rebuilds the entry list without the matched index, keeping empty entries
                    // because the split used StringSplitOptions.None.
                    foreach (string c in components)
                    {
                        if (i != rank)
                        {
                            state += c + STRING_STATE_SEP;
                        }
                        i++;
                    }
                    if (state.EndsWith(STRING_STATE_SEP))
                    {
                        state = state.Substring(0, state.Length - (STRING_STATE_SEP.Length));
                    }
                    // Puts the shortened entries back between the id and the note, so the id and
                    // note survive unchanged.
                    partes[iEntradas] = state;
                    state = string.Join("@", partes);
                }
            }
            // Runs whether or not a match was found; with no match the text read at the start is
            // written back as it was.
            SaveObjectStateStr(idObject, state);
            return result;
        }
        private void SaveObjectStateStr(int idObject, string state)
        {
            var custInfoKey = "vESP10_" + idObject;
            _Scene.SceneSetCustomInfo(state, custInfoKey);
        }

        /// <summary>
        /// True when any stored entry matches referencia on its ref or its block code.
        /// </summary>
        public bool ExistsComponentByRefCode(int idObject, string referencia)
        {
            var indxComp = CheckExistsComponenteByRefCode(idObject, referencia);
            return indxComp >= 0;
        }

        /// <summary>
        /// Returns the index of the first matching entry in the stored entries, or -1. Uses the
        /// same part selection as DeleteComponentFromState, so an index from here points at the
        /// entry that method would remove only when the match was on the ref.
        /// </summary>
        private int CheckExistsComponenteByRefCode(int idObject, string referencia)
        {
            string[] partes = GetObjectStateInCustomInfo(idObject).Split(new string[] { "@" }, StringSplitOptions.None);
            string state = partes[partes.Length > 1 ? 1 : 0];
            string[] components = state.Split(new string[] { STRING_STATE_SEP }, StringSplitOptions.None);
            int rank = 0;
            bool found = false;
            foreach (string c in components)
            {
                if (!c.Contains(STRING_COMPINFO_SEP))
                {
                    if (c == referencia)
                    {
                        found = true;
                        break;
                    }
                }
                else
                {
                    string[] compInfo = c.Split(new string[] { STRING_COMPINFO_SEP }, StringSplitOptions.None);
                    if (compInfo.Length > 1)
                    {
                        // Matching on either field lets a block code such as "CAJ60" be looked up
                        // as well as a catalog ref.
                        if (compInfo[0] == referencia || compInfo[1] == referencia)
                        {
                            found = true;
                            break;
                        }
                    }
                }
                rank++;
            }
            int indxComp = -1;
            if (found)
            {
                indxComp = rank;
            }            
            return indxComp;
        }

        /// <summary>
        /// Looks for idComp as the child-id field of any entry in objState, a string in
        /// BuildObjectState format passed in by the caller, not read from the scene. Null gives
        /// false.
        /// </summary>
        public bool ComponenteColocado(int idObject, int idComp, string objState)
        {
            bool colocado = false;
            if (objState != null)
            {
                // Splitting on both "@" and "-#-" yields the id, each entry and the note as
                // separate pieces.
                var listComps = objState.Split(new string[] { "@", STRING_STATE_SEP }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string s in listComps)
                {
                    var idStr = s.Split(new string[] { STRING_COMPINFO_SEP }, StringSplitOptions.RemoveEmptyEntries);
                    int idStrParsed;
                    // Only pieces with at least three fields and a numeric third field count, so
                    // the leading object id and a plain note are skipped. Example: "R1--CAJ60--57"
                    // matches idComp 57.
                    if (idStr.Count() > 2 && int.TryParse(idStr[2], out idStrParsed))
                    {
                        colocado |= idComp == idStrParsed;
                    }
                }
            }
            return colocado;
        }

        /// <summary>
        /// Returns the shared list instance, so a later ListaBloques or ListaReferencias call
        /// clears and refills what an earlier caller holds.
        /// </summary>
        public List<string> ListaBloques(int idObj)
        {
            ConstruyeListas(idObj);
            return _ListaBloques;
        }

        public List<string> ListaReferencias(int idObj)
        {
            ConstruyeListas(idObj);
            return _ListaReferencias;
        }

        /// <summary>
        /// Refills both lists from the stored entries. Bare entries add only a reference, so the
        /// two lists can differ in length and do not line up by index.
        /// </summary>
        private void ConstruyeListas(int idObject)
        {
            if (_ListaBloques == null)
                _ListaBloques = new List<string>();
            _ListaBloques.Clear();
            if (_ListaReferencias == null)
                _ListaReferencias = new List<string>();
            _ListaReferencias.Clear();
            string[] partes = GetObjectStateInCustomInfo(idObject).Split(new string[] { "@" }, StringSplitOptions.None);
            // Uses the middle part when an "@" exists, otherwise the whole text. An empty stored
            // text yields one empty reference entry.
            string state = partes[partes.Length > 1 ? 1 : 0];
            var lista = state.Split(new string[] { SceneCustomInfoState.STRING_STATE_SEP }, StringSplitOptions.None);
            foreach (string st in lista)
            {
                if (!st.Contains(SceneCustomInfoState.STRING_COMPINFO_SEP))
                {
                    _ListaReferencias.Add(st);
                }
                else
                {
                    string[] compInfo = st.Split(new string[] { SceneCustomInfoState.STRING_COMPINFO_SEP }, StringSplitOptions.None);
                    if (compInfo.Length > 1)
                    {
                        _ListaReferencias.Add(compInfo[0]);
                        _ListaBloques.Add(compInfo[1]);
                    }
                }
            }
        }

    }

    /// <summary>
    /// Dispatches special operations by name and restores saved prices. It uses static state that
    /// callers set before invoking.
    /// </summary>
    public class SpecialOperationInvoke
    {
        /// <summary>
        /// Key under which EstablecerCortePuertaStosa stores the current special reference on an
        /// object through GuardarVariable.
        /// </summary>
        public const string SOR = "SOR_";
        /// <summary>
        /// Must be set before RecuperaYEjecutaOperacionEspecial and CheckAndRestoreInfoPrice are
        /// used: the first passes it as the first argument, and the second returns false while it
        /// is null.
        /// </summary>
        public static KD.SDK.Appli AppliKD = null;
        public static int CurrentObj = 0;
        /// <summary>
        /// Set by RecuperaYEjecutaOperacionEspecial before any lookup; EstablecerCortePuertaStosa
        /// reads it and may clear it.
        /// </summary>
        public static string CurrentSpecialRef;

        /// <summary>
        /// Creates a fresh T and calls its public method funcname with the given arguments. The
        /// invoked method's own return value is discarded, so the result is true whenever no
        /// exception is thrown.
        /// </summary>
        public static bool Exec<T>(string funcname, List<object> parameters) where T : new()
        {
            T instance = new T();
            // GetMethod returns null for an unknown name, which fails here with
            // NullReferenceException. Overloaded names throw AmbiguousMatchException, and
            // arguments must already have the parameter types because Invoke does not convert
            // strings.
            typeof(T).GetMethod(funcname).Invoke(instance, parameters.ToArray());
            return true;
        }
        
        /// <summary>
        /// Returns false when the reference maps to no operation key or the key is missing from
        /// operacionesEspeciales. Otherwise it returns the Exec result or throws.
        /// </summary>
        public static bool RecuperaYEjecutaOperacionEspecial(string referencia, 
                                                             Dictionary<string, List<object>> operacionesEspeciales,
                                                             bool requiereAppli = false,
                                                             bool requiereIdObj = false)
        {
            bool result = false;
            CurrentSpecialRef = referencia;
            // Turns the catalog reference into the key used in operacionesEspeciales; an empty
            // result skips everything.
            var refSrp = CapituloEspecial.RecuperaOperacionDeReferencia(referencia);
            if (!string.IsNullOrEmpty(refSrp))
            {
                List<object> invokeParams = new List<object>();
                if (operacionesEspeciales.ContainsKey(refSrp))
                {
                    // Copies the stored list so that the RemoveAt and Insert calls below do not
                    // alter the caller's dictionary entry.
                    invokeParams.AddRange(operacionesEspeciales[refSrp]);
                    // The first stored element is the method name; the rest are that method's
                    // trailing arguments. Example: ["CalculoEspecialAfar", "30"] calls
                    // CalculoEspecialAfar(AppliKD, CurrentObj, "30").
                    string funcname = invokeParams[0].ToString();
                    invokeParams.RemoveAt(0);
                    invokeParams.Insert(0, CurrentObj);
                    // Inserting at 0 twice leaves AppliKD first and CurrentObj second, matching
                    // the (Appli, int, ...) start of every SpecialOperationMethods method.
                    invokeParams.Insert(0, AppliKD);
                    try
                    {
                        result = SpecialOperationInvoke.Exec<SpecialOperationMethods>(funcname, invokeParams);
                    }
                    catch (Exception ex)
                    {
                        result = false;
                        // Errors from the invoked method arrive as TargetInvocationException from
                        // reflection. The new exception keeps that as its inner exception and its
                        // message.
                        throw new SpecialOperationInvokeException(ex);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Writes back the price copy saved by CalculoEspecialAfar or CalculoEspecialInko under the
        /// key "SOI_" plus the numeric value of OI_CST_STR_7.
        /// </summary>
        public static bool CheckAndRestoreInfoPrice(int idObject)
        {
            var key = string.Format("SOI_{0}", (int)ObjectInfo.OI_CST_STR_7);
            return CheckAndRestoreInfo(idObject, key);
        }

        /// <summary>
        /// The key names the info field to restore: the number after the first "_" is parsed and
        /// cast back to ObjectInfo. Returns false when AppliKD is null or nothing is saved under
        /// the key.
        /// </summary>
        private static bool CheckAndRestoreInfo(int idObject, string variable)
        {
            bool res = false;
            if (AppliKD != null)
            {
                var restoreinfo = AppliKD.Scene.ObjectGetCustomInfo(idObject, variable);
                if (!string.IsNullOrEmpty(restoreinfo))
                {
                    var idinfoarr = variable.Split(new string[] { "_" }, StringSplitOptions.RemoveEmptyEntries);
                    int idinfo;
                    // A key without a numeric part leaves idinfo at 0, and that value is cast and
                    // written to.
                    int.TryParse(idinfoarr[1], out idinfo);
                    var infoid = (ObjectInfo)idinfo;
                    res = AppliKD.Scene.ObjectSetInfo(idObject, restoreinfo, infoid);
                }
            }
            return res;
        }
    }


    /// <summary>
    /// Operations invoked by name through SpecialOperationInvoke.Exec. Each public method takes the
    /// Appli and the current object id first, followed by strings from the dictionary entry.
    /// </summary>
    public class SpecialOperationMethods
    {
        /// <summary>
        /// Marker appended to an object's script once the special cut has been applied. It is also
        /// the block code that SetQuantity looks for among the children.
        /// </summary>
        const string _STOSAREC = "_STOSAREC";
        const string _FRENTES = "_1PR,_1PRH,_1PRABI,_1PEV,_1PEO,_1PRP,_1PRPH,_1PH,_1PH_COL,_1PHV,_1PH90,_2PH,_2PHV,_2PH90,_1PHRC,_1PHRA,_1PB,_2PB,_1PBRC,_1PBRA,_1PA,_2PA,_1PRCHAI,_1PRCHAS,_1PH_PCD,_1PH_PCI";
        
        public SpecialOperationMethods()
        {
        }

        public bool EstablecerPrecioEspecialDoble(KD.SDK.Appli appli, int idObjet, string rankRelativo)
        {
            bool result = false;

            int rankColumn = 0;
            int.TryParse(rankRelativo, out rankColumn);

            string price = "";
            double priceObj = 0;
            if (double.TryParse(price, out priceObj) && idObjet > 0 && priceObj > 0)
            {
                result = appli.Scene.ObjectSetInfo(idObjet, price, ObjectInfo.OI_CST_STR_7);
            }

            return result;
        }

        /// <summary>
        /// Sets the object's price to a percentage of the price read from object -2 plus the
        /// special item's catalog price. It also saves a copy for CheckAndRestoreInfoPrice.
        /// </summary>
        public bool CalculoEspecialAfar(KD.SDK.Appli appli, int idObjet, string porcentaje)
        {
            bool result = false;
            double porc;
            double.TryParse(porcentaje, out porc);
            // porcentaje is given in percent: "30" becomes 0.3. An unparsable value gives 0,
            // leaving only the catalog price.
            porc = porc / 100;
            double newPrice = this.CalculoPrecioPorcentajeMasPuntos(appli, -2, idObjet, porc);
            if (newPrice > 0)
            {
                result = appli.Scene.ObjectSetInfo(idObjet, newPrice.ToString(), ObjectInfo.OI_CST_STR_7);
                // The copy is written only when a positive price was computed. newPrice.ToString()
                // uses the current culture, as do the TryParse calls that read prices back.
                appli.Scene.ObjectSetCustomInfo(idObjet, newPrice.ToString(), string.Format("SOI_{0}", (int)ObjectInfo.OI_CST_STR_7));
            }
            return result;
        }

        /// <summary>
        /// Marks the parent object with _STOSAREC and sets a front and drawer count on its
        /// _STOSAREC child when the positioned and faced values are not both authorised. It unmarks
        /// the parent once both are authorised.
        /// </summary>
        public bool EstablecerCortePuertaStosa(KD.SDK.Appli appli, int idObject)
        {
            bool result = false;
            List<string> frentes = _FRENTES.Split(new char[] { ',' }).ToList();
            List<string> frentesBase = CargarFrentesBase(appli, "@CAJONES CACEROLEROS");
            frentesBase.AddRange(CargarFrentesBase(appli, "@CAJONES CACEROLEROS GOLA"));
            // Catalog-defined fronts replace the built-in _FRENTES list entirely when any are
            // found, while base drawer codes always come from the two "@CAJONES CACEROLEROS"
            // chapters.
            var frentesAMano = CargarFrentes(appli);
            if (frentesAMano.Count > 0)
            {
                frentes.Clear();
                frentes.AddRange(frentesAMano);
            }
            if (idObject > 0)
            {
                List<string> refsFrente = new List<string>();
                List<string> refsBase = new List<string>();
                // The work is done on the parent of the given object; a negative parent id means
                // the object is used itself.
                int idObjeto = appli.Scene.ObjectGetParentId(idObject);
                if (idObjeto < 0)
                    idObjeto = idObject;
                string script = appli.Scene.ObjectGetScript(idObjeto);
                // Whether the marker is already in the script selects between the first-time
                // branch and the update or removal branch below.
                bool stos = script.Contains(_STOSAREC);

                var refComp = appli.Scene.ObjectGetInfo(idObjeto, ObjectInfo.OI_CAT_REF);
                var posicionada = appli.Scene.ObjectGetInfo(idObjeto, (ObjectInfo)12);
                var enfrentado = appli.Scene.ObjectGetInfo(idObjeto, (ObjectInfo)14);

                int rankElem = appli.Catalog.TableGetLineRankFromName(TableId.TId_Accessory, -1, 0, refComp, false);
                // When the full ref is not in the accessory table, its last "_" segment is dropped
                // and the lookup retried once. Example: "ABC_60_X" is retried as "ABC_60".
                if (rankElem < 0)
                {
                    var parts = refComp.Split(new char[] { '_' }, StringSplitOptions.RemoveEmptyEntries);
                    if (parts.Count() > 1)
                    {
                        var newPartsRef = parts.ToList();
                        newPartsRef.RemoveAt(newPartsRef.Count - 1);
                        refComp = string.Join("_", newPartsRef);
                        rankElem = appli.Catalog.TableGetLineRankFromName(TableId.TId_Accessory, -1, 0, refComp, false);
                    }
                }
                var clusterAccessory = appli.Catalog.TableGetClusterRankFromLineRank(TableId.TId_Accessory, rankElem);
                var firstLine = appli.Catalog.TableGetFirstLineRankFromClusterRank(TableId.TId_Accessory, clusterAccessory);
                int linesNb = appli.Catalog.TableGetLinesNb(TableId.TId_Accessory, clusterAccessory);
                // Every line of the accessory's cluster adds one allowed value for posicionada
                // (column 2) and one for enfrentado (column 4).
                for (int rankLine = 0; rankLine < linesNb; rankLine++)
                {
                    string codeRefLine = appli.Catalog.TableGetLineInfo(TableId.TId_Accessory, clusterAccessory, rankLine, 2);
                    var codeRefLineRG = appli.Catalog.TableGetLineInfo(TableId.TId_Accessory, clusterAccessory, rankLine, 4);
                    refsFrente.Add(codeRefLine);
                    refsBase.Add(codeRefLineRG);
                }

                // True only when both values are unlisted. It is passed as alturaYAnchura, which
                // makes SetQuantity count each front twice.
                bool noAuthRef = !refsFrente.Contains(posicionada) && !refsBase.Contains(enfrentado);
                if (!stos)
                {
                    // Nothing is marked when both values are listed.
                    if (!refsFrente.Contains(posicionada) || !refsBase.Contains(enfrentado))
                    {
                        int frentesReferencia = GetQuantity(appli,
                                                        frentes,
                                                        idObjeto,
                                                        noAuthRef);
                        int cajonesbaseReferencia = GetQuantity(appli,
                                                                    frentesBase,
                                                                    idObjeto,
                                                                    noAuthRef,
                                                                    true);
                        if (frentesReferencia > 0 || cajonesbaseReferencia > 0)
                        {
                            // The marker is added only when some front or base drawer code was
                            // found in the script; result reflects this script write alone.
                            script += " &" + _STOSAREC;
                            result = appli.Scene.ObjectSetScript(idObjeto, script);
                            // Base drawers are counted once per code found and then capped at 1,
                            // however many base codes are present.
                            if (cajonesbaseReferencia > 0)
                                cajonesbaseReferencia = 1;
                            // The three branches pass the same counts, since each zero passed
                            // equals the count tested false.
                            if (cajonesbaseReferencia > 0 && frentesReferencia > 0)
                            {
                                SetQuantity(appli,
                                                frentes,
                                                idObjeto,
                                                frentesReferencia,
                                                noAuthRef,
                                                cajonesbaseReferencia);
                            }
                            else if (cajonesbaseReferencia > 0)
                            {
                                SetQuantity(appli,
                                                frentes,
                                                idObjeto,
                                                0,
                                                noAuthRef,
                                                cajonesbaseReferencia);
                            }
                            else if (frentesReferencia > 0)
                            {
                                SetQuantity(appli,
                                                frentes,
                                                idObjeto,
                                                frentesReferencia,
                                                noAuthRef,
                                                0);
                            }
                            var contentSubObj = appli.Scene.ObjectGetInfo(idObject, ObjectInfo.OI_CAT_REF);
                            // Stores the reference that triggered this call under the SOR key, so
                            // the object records which special operation marked it.
                            appli.Scene.GuardarVariable(idObjeto, SpecialOperationInvoke.CurrentSpecialRef, SpecialOperationInvoke.SOR);
                        }
                    }
                }
                else
                {
                    // Both values are now authorised, so the marker, the stored reference and the
                    // static CurrentSpecialRef are cleared.
                    if ((refsFrente.Contains(posicionada) && refsBase.Contains(enfrentado)))
                    {
                        script = script.Replace(" &" + _STOSAREC, "");
                        result = appli.Scene.ObjectSetScript(idObjeto, script);
                        var contentSubObj = appli.Scene.ObjectGetInfo(idObject, ObjectInfo.OI_CAT_REF);
                        appli.Scene.GuardarVariable(idObjeto, "", SpecialOperationInvoke.SOR);
                        SpecialOperationInvoke.CurrentSpecialRef = "";
                    }
                    else
                    {
                        // Still not authorised: only the count on the _STOSAREC child is
                        // refreshed; the script stays as it is, so result remains false here.
                        int frentesReferencia = GetQuantity(appli,
                                                frentes,
                                                idObjeto,
                                                 noAuthRef);
                        int cajonesbaseReferencia = GetQuantity(appli,
                                                                    frentesBase,
                                                                    idObjeto,
                                                                    noAuthRef,
                                                                    true);
                        if (cajonesbaseReferencia > 0)
                            cajonesbaseReferencia = 1;
                        if (frentesReferencia > 0 || cajonesbaseReferencia > 0)
                        {
                            if (cajonesbaseReferencia > 0 && frentesReferencia > 0)
                            {
                                SetQuantity(appli,
                                                frentes,
                                                idObjeto,
                                                frentesReferencia,
                                                noAuthRef,
                                                cajonesbaseReferencia);
                            }
                            else if (cajonesbaseReferencia > 0)
                            {
                                SetQuantity(appli,
                                                frentes,
                                                idObjeto,
                                                 0,
                                                noAuthRef,
                                                cajonesbaseReferencia);
                            }
                            else if (frentesReferencia > 0)
                            {
                                SetQuantity(appli,
                                                frentes,
                                                idObjeto,
                                                frentesReferencia,
                                                noAuthRef,
                                                0);
                            }
                            var contentSubObj = appli.Scene.ObjectGetInfo(idObject, ObjectInfo.OI_CAT_REF);
                            appli.Scene.GuardarVariable(idObjeto, SpecialOperationInvoke.CurrentSpecialRef, SpecialOperationInvoke.SOR);
                        }
                    }
                }
            }
            return result;
        }

        private List<string> CargarFrentes(KD.SDK.Appli appli)
        {
            List<string> frentes = new List<string>();
            frentes.AddRange(CargarFrentesBase(appli, "@COMPOSICION FRENTES"));
            frentes.AddRange(CargarFrentesBase(appli, "@COMPOSICION FRENTES GOLA"));
            return frentes;
        }

        /// <summary>
        /// Returns the non-empty column-0 codes of every block line under the named chapter, or an
        /// empty list when the chapter is not found.
        /// </summary>
        private List<string> CargarFrentesBase(KD.SDK.Appli appli, string capitulo)
        {
            List<string> frentes = new List<string>();
            var rankElem = appli.Catalog.TableGetLineRankFromName(TableId.TId_Chapter, -1, 0, capitulo, false);
            if (rankElem >= 0)
            {
                var linesNb2 = appli.Catalog.TableGetLinesNb(TableId.TId_Block, rankElem);
                for (var rankLine = 0; rankLine < linesNb2; rankLine++)
                {
                    string codeRefLine = appli.Catalog.TableGetLineInfo(TableId.TId_Block, rankElem, rankLine, 0);
                    if (!string.IsNullOrEmpty(codeRefLine))
                    {
                        frentes.Add(codeRefLine);
                    }
                }
            }
            return frentes;
        }

        /// <summary>
        /// Counts how often the given codes appear in the object's script as a whole token followed
        /// by a space or "(". alturaYAnchura is accepted but not read here.
        /// </summary>
        private int GetQuantity(KD.SDK.Appli appli,
                                                                                    List<string> frentes,
                                                                                    int idObject,
                                                                                    bool alturaYAnchura = false,
                                                                                    bool unCorte = false)
        {
            int result = 0;
            var subNb = appli.Scene.ObjectGetChildrenNb(idObject, false);
            var scriptObj = appli.Scene.ObjectGetScript(idObject);            
            for (int i = 0; i < frentes.Count; i++)
            {
                // Requiring a trailing space or "(" keeps "_1PH" from matching inside "_1PH_COL".
                if (scriptObj.Contains(frentes[i] + " ") || scriptObj.Contains(frentes[i] + "("))
                {                    
                    var scriptSplitAmb = scriptObj.Split(new string[] { frentes[i] + " ", frentes[i] + "(" }, StringSplitOptions.None);
                    if (scriptSplitAmb.Count() > 1)
                    {
                        var scriptSplitFr = scriptSplitAmb.Count() - 1;
                        // Pieces minus one is the number of occurrences. Example: "_2PH " twice
                        // adds 2 × 2 = 4; with unCorte the code adds 1 however often it appears.
                        result += unCorte ? 1 : scriptSplitFr * ExtractQuantityFromFront(frentes[i]);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Writes the count into OI_CST_INT32_3 of the first direct child whose block code is
        /// _STOSAREC. Example: quantity 4 with 1 drawer gives 9 when alturaYAnchura is true, and 5
        /// otherwise.
        /// </summary>
        private void SetQuantity(KD.SDK.Appli appli,
                                                                                    List<string> frentes,
                                                                                    int idObject,
                                                                                    int quantity,
                                                                                    bool alturaYAnchura = false,
                                                                                    int quantityCajones = 0)
        {
            var subNb = appli.Scene.ObjectGetChildrenNb(idObject, false);
            var scriptObj = appli.Scene.ObjectGetScript(idObject);

            int idSubObjStosar = 0;
            // Only direct children are searched (false), unlike the recursive walk in
            // SceneCustomInfoState.
            for (int i = 0; i < subNb; i++)
            {
                int idSubObj = appli.Scene.ObjectGetChildId(idObject, i, false);
                var script = appli.Scene.ObjectGetInfo(idSubObj, ObjectInfo.OI_CAT_RI);
                if (script == _STOSAREC)
                {
                    idSubObjStosar = idSubObj;
                    break;
                }
            }
            if (alturaYAnchura)
            {
                if (quantityCajones == 0)
                {
                    appli.Scene.ObjectSetInfo(idSubObjStosar, (quantity * 2).ToString(), ObjectInfo.OI_CST_INT32_3);
                }
                else
                {
                    appli.Scene.ObjectSetInfo(idSubObjStosar, ((quantity * 2) + quantityCajones).ToString(), ObjectInfo.OI_CST_INT32_3);
                }
            }
            else
            {
                appli.Scene.ObjectSetInfo(idSubObjStosar, (quantity + quantityCajones).ToString(), ObjectInfo.OI_CST_INT32_3);
            }
        }

        /// <summary>
        /// Reads the digit after the leading underscore: "_1PR" gives 1, "_2PA" gives 2, and a
        /// non-digit gives 1. Codes shorter than two characters throw IndexOutOfRangeException.
        /// </summary>
        private int ExtractQuantityFromFront(string front)
        {
            int result = 0;
            if(!int.TryParse(front[1].ToString(), out result))
            {
                result = 1;
            }
            return result;
        }

        /// <summary>
        /// Sets the price to a percentage of the price read from object -2 and saves the same
        /// "SOI_" copy as CalculoEspecialAfar. Nothing is written when CalculoPorcentaje returns 0.
        /// </summary>
        public bool CalculoEspecialInko(KD.SDK.Appli appli, int idObjet, string porcentaje, string force)
        {
            bool result = false;
            double porc;
            double.TryParse(porcentaje, out porc);
            bool f;
            // bool.TryParse accepts "true" in any letter case; anything else leaves f false.
            bool.TryParse(force, out f);
            porc = porc / 100;
            double newPrice = this.CalculoPorcentaje(appli, -2, idObjet, porc, f);
            if (newPrice > 0)
            {
                result = appli.Scene.ObjectSetInfo(idObjet, newPrice.ToString(), ObjectInfo.OI_CST_STR_7);
                appli.Scene.ObjectSetCustomInfo(idObjet, newPrice.ToString(), string.Format("SOI_{0}", (int)ObjectInfo.OI_CST_STR_7));
            }
            return result;
        }

        /// <summary>
        /// Returns 0 when the parent price text is not a number or the special object id is not
        /// positive. An unknown or unpriced catalog ref adds 0.
        /// </summary>
        public double CalculoPrecioPorcentajeMasPuntos(KD.SDK.Appli appli, int idObjetoPadre, int idObjetoEspecial, double porcentaje)
        {
            string p = appli.Scene.ObjectGetInfo(idObjetoPadre, ObjectInfo.OI_CST_STR_7);
            double priceP;
            double.TryParse(p, out priceP);
            var refSpe = appli.Scene.ObjectGetInfo(idObjetoEspecial, ObjectInfo.OI_CAT_REF);
            // The special object's ref is looked up in the element data table, and column 2 of
            // that line is read as its price.
            var idSpe = appli.Catalog.TableGetLineRankFromName(TableId.TId_ElementData, -1, 0, refSpe, false);
            double priceSpe;
            double.TryParse(appli.Catalog.TableGetLineInfo(TableId.TId_ElementData, -1, idSpe, 2), out priceSpe);

            double priceNewPadre;

            if (!double.TryParse(p, out priceNewPadre) || idObjetoEspecial <= 0)
                return 0;

            // Example: parent price 200, porcentaje 0.3 and catalog price 15 give 60 + 15 = 75.
            return (priceP * porcentaje) + priceSpe;
        }

        /// <summary>
        /// Gives pricePadre × porcentaje when the special object has no positive price of its own
        /// or force is true, otherwise 0. Example: parent 200 and 0.1 give 20.
        /// </summary>
        public double CalculoPorcentaje(KD.SDK.Appli appli, int idObjetoPadre, int idObjetoEspecial, double porcentaje, bool force = false)
        {
            double result = 0;
            double pricePadre;
            double.TryParse(appli.Scene.ObjectGetInfo(idObjetoPadre, ObjectInfo.OI_CST_STR_7), out pricePadre);
            double priceEsp;
            double.TryParse(appli.Scene.ObjectGetInfo(idObjetoEspecial, ObjectInfo.OI_CST_STR_7), out priceEsp);
            if (priceEsp <= 0 || force)
                result = pricePadre * porcentaje;
            return result;
        }
    }

    /// <summary>
    /// Wraps any failure raised while running a special operation, reusing the inner exception's
    /// message and keeping the exception itself as InnerException.
    /// </summary>
    public class SpecialOperationInvokeException : System.Exception
    {
        public SpecialOperationInvokeException(System.Exception ex) : base(ex.Message, ex)
        { }
    }
}
