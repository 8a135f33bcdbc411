/*
 * Adds and removes special blocks on host scene objects by editing each object's script, where a
 * placed special is the token " &code", and switches related child blocks on or off through
 * OI_CUSTOM_INTEGER15. Processing starts from an XML export of the scene. Each item of this
 * instance's catalogue goes through exclusion, removal of specials that no longer apply, placement
 * of the chapter's specials, operation runs, a state restore and a deferred operation. The
 * _IdObject field is shared by the instance methods and is what LaunchSpecialOperationInvoke hands
 * to SpecialOperationInvoke. Static helpers write cajeo, beam and diagonal measures as
 * newline-separated label lines in a block description and parse them back.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using BriroNia.Utils;
using QuaneRix;
using MelbeRo;
using KD.SDK;
using Articulo = MelbeRo.MobiScriptHelper.Articulo;
using Bloque = MelbeRo.MobiScriptHelper.Bloque;

using BriroNia.Classes;


namespace BriroNia.Classes
{
    /// <summary>
    /// Each instance is bound to one catalogue file and key, both given to the constructor. The
    /// side words kept in the static fields are shared with every other instance and with the
    /// static description helpers below.
    /// </summary>
    public class CalculoEspecial
    {
        /// <summary>
        /// Leading space and ampersand: the script token for a special block. It is looked for as a
        /// whole word to avoid adding the same block twice.
        /// </summary>
        private const string PLANTILLA_COLOCA_ESPECIAL = " &{0}";

        /// <summary>
        /// Removes the token from the script as a whole word, so a longer code that starts with the
        /// same text stays.
        /// </summary>
        private static string QuitaCodigo(string script, string token)
        {
            // The lookahead (?!\S) accepts a match only when whitespace or the end of the script
            // follows it. Example: with script "X &E1 &E10" and token " &E1", the first occurrence
            // is removed, giving "X &E10". " &E10" is kept because a "0" follows its " &E1"
            // prefix. Regex.Escape makes codes that hold regex characters match literally.
            return Regex.Replace(script, Regex.Escape(token) + @"(?!\S)", "");
        }

        #region MIEMBROS PRIVADOS
        /// <summary>
        /// Target of every scene XML export. Each processing call writes the file again and reloads
        /// it into a QuaneRix.Scene, so each pass reads the scene as it is at that call.
        /// </summary>
        private string _PathXml;
        private Appli _Appli;
        /// <summary>
        /// Path of the catalogue this instance serves. ProcesarObjetosYColocarEspeciales compares
        /// only its file name, ignoring case, with each item's CatalogFileName.
        /// </summary>
        private string _FicheroCatalogo;
        /// <summary>
        /// Current object for the instance methods. The public entry points set it, it is switched
        /// to child block ids before their special operations run, and
        /// LaunchSpecialOperationInvoke, ColocarEspecial and ResetearMedidasOriginales read it.
        /// After a call it may still point to a block rather than to the object that was passed in.
        /// </summary>
        private int _IdObject;
        /// <summary>
        /// Source of this catalogue's special definitions: the special articles, the block lists
        /// for specials, combined cajeos and combinations, the operations, the exclusion test and
        /// the comparator.
        /// </summary>
        private CapituloEspecial _CapituloEspecial;
        /// <summary>
        /// Translation table with base language ESP, read from Config.PathTranslation. It localises
        /// the side words and the error dialog texts.
        /// </summary>
        private Translations _Translations;

        #endregion
        #region MIEMBROS PUBLICOS ESTATICOS
        /// <summary>
        /// Side words that ObtenerDescripcionCajeo and ObtenerDescripcionDiagonal look for and
        /// append in descriptions. They start as Spanish literals and TraduceLados overwrites them
        /// at every construction. A description written under one set of words is therefore only
        /// recognised while the same words are in force.
        /// </summary>
        public static string ADD_CAJEO_DERECHO = "derecho";
        public static string ADD_CAJEO_IZQUIERDO = "izquierdo";
        public static string ADD_CAJEO_CENTRAL = "central";
        public static string ADD_CHAFLAN_DERECHO = "chaflán derecho";
        public static string ADD_CHAFLAN_IZQUIERDO = "chaflán izquierdo";
        #endregion
        #region CONSTRUCTOR
        /// <summary>
        /// The catalogue is loaded into the host with the key first, and CapituloEspecial then
        /// receives the same file and key. The static side words are retranslated last, which
        /// affects every instance and the static helpers.
        /// </summary>
        public CalculoEspecial(Appli appli, String catalogo, string clave = "")
        {
            _Appli = appli;
            _FicheroCatalogo = catalogo;
            _Appli.Catalog.FileLoad(_FicheroCatalogo, clave);
            _PathXml = Config.PathSceneXml;
            _CapituloEspecial = new CapituloEspecial(_Appli, catalogo, clave);
            _Translations = new Translations("ESP", null, Config.PathTranslation);
            TraduceLados(_Appli, _Translations);
        }

        /// <summary>
        /// Las palabras de los lados de cajeo y chaflán en el idioma del anfitrión; las usan el
        /// cálculo y los diálogos de medidas.
        /// </summary>
        public static void TraduceLados(Appli _Appli, Translations _Translations)
        {
            // Each word is looked up in ValoresBase by its constant index and then rendered in the
            // language that GetLanguage returns at the time of the call.
            ADD_CAJEO_DERECHO = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CAJEO_DERECHO_INT], _Appli.GetLanguage());
            ADD_CAJEO_IZQUIERDO = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CAJEO_IZQUIERDO_INT], _Appli.GetLanguage());
            ADD_CAJEO_CENTRAL = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CAJEO_CENTRAL_INT], _Appli.GetLanguage());
            ADD_CHAFLAN_DERECHO = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CHAFLAN_DERECHO_INT], _Appli.GetLanguage());
            ADD_CHAFLAN_IZQUIERDO = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.CE_CHAFLAN_IZQUIERDO_INT], _Appli.GetLanguage());
        }
        #endregion
        #region PROPIEDADES PRIVADAS
        /// <summary>
        /// Gates all processing in ProcesaObjetoYColocaEspecial(Item). The value is read from the
        /// chapter on each access and is not cached here.
        /// </summary>
        private bool _EspecialesDefinidos
        {
            get
            {
                return _CapituloEspecial.EspecialesDefinidos;
            }
        }
        #endregion
        #region MÉTODOS PUBLICOS
        /// <summary>
        /// Runs the placement pass over each item of the exported scene that belongs to this
        /// instance's catalogue, one item at a time, through the private overload.
        /// </summary>
        public void ProcesarObjetosYColocarEspeciales()
        {
            // Exporting first makes the XML reflect the scene as it stands now, including changes
            // made by earlier calls.
            _Appli.Scene.FileExportXML(_PathXml, true);
            QuaneRix.Scene escenaAProcesar = new QuaneRix.Scene(0, _PathXml);
            foreach (Item art in escenaAProcesar.Articulos)
            {
                // _IdObject must be set before the private overload runs, because that overload
                // takes the id from the field. An ItemId that is not an integer leaves 0. The
                // assignment comes before the catalogue test, so skipped items also overwrite the
                // field.
                int.TryParse(art.ItemId, out _IdObject);
                // Items of another catalogue (their heading's) are left alone.
                if (string.Equals(art.CatalogFileName, System.IO.Path.GetFileName(_FicheroCatalogo), StringComparison.OrdinalIgnoreCase))
                    ProcesaObjetoYColocaEspecial(art);
            }
        }

        /// <summary>
        /// Entry point for a single object. It first looks for the object's item in a fresh XML
        /// export by id. Failing that, it takes the first item with the same width, height, depth
        /// and reference code read from the scene, or builds a new Item from those values. It then
        /// runs the private overload on the result.
        /// </summary>
        public void ProcesaObjetoYColocaEspecial(int idObject)
        {
            _IdObject = idObject;
            _Appli.Scene.FileExportXML(_PathXml, true);
            QuaneRix.Scene escenaAprocesar = new QuaneRix.Scene(0, _PathXml);
            // ItemId is a string in the export, so the id is compared in its decimal text form.
            Item itemAModificar = escenaAprocesar.Articulos.Where(
                x => x.ItemId == idObject.ToString()
                ).FirstOrDefault();

            if (itemAModificar == null)
            {
                // The fallback data comes straight from the scene object. OI_CUSTOM1, OI_CUSTOM2
                // and OI_CUSTOM3 hold width, depth and height, the same slots
                // ResetearMedidasOriginales writes. A measure that does not parse stays 0.0.
                string claveReferencia = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_REFCODE);
                string referencia = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_REF);
                string anchoStr = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM1);
                string fondoStr = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM2);
                string altoStr = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM3);
                string layer = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_LAYER);
                double anchodbl = 0.0, altodbl = 0.0, fondodbl = 0.0;
                double.TryParse(anchoStr, out anchodbl);
                double.TryParse(altoStr, out altodbl);
                double.TryParse(fondoStr, out fondodbl);

                // Matches on exact double equality plus the reference code, and the first hit
                // wins. Example: object 57 is absent from the export, but an item with the same
                // 600, 720 and 560 measures and the same reference code is present. That item is
                // processed with its ItemId rewritten to "57".
                itemAModificar = escenaAprocesar.Articulos.Where(
                x => x.Ancho == anchodbl
                                  && x.Alto == altodbl
                                  && x.Fondo == fondodbl
                                  && x.ReferenciaClave == claveReferencia
                ).FirstOrDefault();

                if (itemAModificar == null)
                {
                    // The new Item exists only for this call and is not added to the exported
                    // scene's item list.
                    itemAModificar = new Item()
                    {
                        ReferenciaClave = claveReferencia,
                        Referencia = referencia,
                        Ancho = anchodbl,
                        Fondo = fondodbl,
                        Alto = altodbl,
                        Layer = layer,
                        ItemId = idObject.ToString()
                    };
                }
                else
                {
                    itemAModificar.ItemId = idObject.ToString();
                }
            }

            if (itemAModificar != null)
            {
                ProcesaObjetoYColocaEspecial(itemAModificar);
            }
        }
        #endregion  // #region MÉTODOS PUBLICOS

        #region MÉTODOS PRIVADOS
        /// <summary>
        /// Core pass for one item, with the id taken from _IdObject. When specials are defined and
        /// the object is not excluded, it saves the object state and removes special tokens that no
        /// longer apply. It then appends the chapter's specials, scans the children for placed
        /// special components, and may reset measures and run one operation. Finally it restores
        /// the saved state if anything was removed or placed, and runs any deferred operation
        /// stored on the object.
        /// </summary>
        private void ProcesaObjetoYColocaEspecial(Item articulo)
        {
            // Local copy of the object id. _IdObject is switched to a child block before that
            // block's operation runs, but the state restore and the deferred operation must still
            // target the object.
            int idObject = _IdObject;
            bool exclusion =
                _CapituloEspecial.ElementoExclusion(idObject);

            // Without defined specials, or for an excluded object, nothing is changed, not even
            // the deferred operation.
            if (_EspecialesDefinidos && !exclusion)
            {
                // The comparator decides which placed specials must go (EliminaEspecial) and
                // whether the item counts as special. It also carries the catalogue measures used
                // by ResetearMedidasOriginales.
                ItemComparer comparer =
                    _CapituloEspecial.GeneraComparador(articulo);


                SceneCustomInfoState SCIS = new SceneCustomInfoState(_Appli, _CapituloEspecial);
                // The state is saved before any script edit so it can be put back after removals
                // and placements.
                SCIS.SaveObjectState(idObject);


                bool especialComprobado =
                    _CapituloEspecial.CompruebaEspecial(comparer);
                bool coloca = false;


                // The deferred operation reference is read from the SOR scene variable now, before
                // the removal step edits the script, and runs at the end. Removal comes before
                // placement, so a code removed there that is among the special articles is
                // appended again when CompruebaEspecial passes.
                string especialdiferido = _Appli.Scene.RecuperarVariable(_IdObject, SpecialOperationInvoke.SOR);
                #region COMPRUEBA ESPECIALES

                //Comprobamos para quitar especiales
                bool aplicadotambienespeciales = CompruebaEstadoEspecialesActual(idObject, comparer);

                #region JESTION para aplicar especiales
                // Placement runs only when the chapter's check on the comparator passes.
                // ColocarEspecial then returns true whenever the special article list is not null,
                // even if that list is empty.
                if (especialComprobado)
                {
                    coloca =
                           ColocarEspecial(articulo, _CapituloEspecial.ArticuloEspecial);
                }

                #endregion //JESTION para aplicar especiales
                #endregion //Comprueba especiales

                #region PROCESA OBJETO

                // The child scan runs only when the comparator marks the item as special and
                // placement took place. Both operands are plain booleans, so the non-short-circuit
                // & behaves like &&.
                if (comparer.Especial & coloca)
                {
                    //Obtenemos los datos de la plantilla especial            
                    bool existenteComponenteEspecialColocado = false;
                    bool existenOperacionesEspeciales = false;
                    List<string> refoperacionesEspeciales = new List<string>();
                    List<int> idsConOperacionesEspeciales = new List<int>();
                    string refText = "";

                    int nBloques = _Appli.Scene.ObjectGetChildrenNb(_IdObject, true);
                    // Stays -1 when no child matches a special article; otherwise it ends as the
                    // last matching child.
                    int idEspecialColocado = -1;

                    #region ACCIONES SOBREPOR RESPECIALES 2DES

                    // A child counts as a placed special when its block code equals a special
                    // article's parent block code or appears in that block's script. A child can
                    // match several articles, and each match is processed.
                    for (int i = 0; i < nBloques; i++)
                    {

                        int bloqueId = _Appli.Scene.ObjectGetChildId(_IdObject, i, true);
                        string blockCode = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_BLOCKCODE);
                        refText = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_REFCODE);

                        foreach (Articulo especial in _CapituloEspecial.ArticuloEspecial)
                        {
                            if (especial != null && CheckComponenteEspecialColocado(especial, blockCode))
                            {
                                // OI_CUSTOM_INFO4 equal to "1" marks a component that runs
                                // operations. If no matching child has it, the object's measures
                                // are reset after the scan.
                                string scriptBloque = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_CUSTOM_INFO4);

                                idEspecialColocado = bloqueId;
                                //Segun el modo de ejecución de las operaciones 
                                if (scriptBloque == "1")
                                {
                                    //Ejecutar operaciones de este bloque
                                    existenteComponenteEspecialColocado = true;
                                }

                                // Only the first matching child whose reference has an operation
                                // is recorded. The two lists therefore hold at most one entry, and
                                // the loop below launches at most one operation.
                                if (!existenOperacionesEspeciales)
                                {
                                    //Sólo sería un único componente el que ejecuta operaciones especiales.    
                                    existenOperacionesEspeciales = !string.IsNullOrEmpty(CapituloEspecial.RecuperaOperacionDeReferencia(refText));
                                    if (existenOperacionesEspeciales)
                                    {
                                        refoperacionesEspeciales.Add(refText);
                                        idsConOperacionesEspeciales.Add(bloqueId);
                                    }
                                }
                            }
                        }
                    }

                    #endregion


                    // When no operating component is placed, the object gets back its catalogue
                    // width, height and depth, and its special children are switched off.
                    if (!existenteComponenteEspecialColocado)
                    {
                        ResetearMedidasOriginales(comparer, idEspecialColocado);
                    }

                    int iLoop = 0;
                    if (existenOperacionesEspeciales && _CapituloEspecial.ExistenOperacionesEspeciales)
                    {
                        foreach (string refOp in refoperacionesEspeciales)
                        {
                            // Both the child's reference and the chapter must report operations.
                            // _IdObject is switched to the recorded child so the operation runs on
                            // that block, and it is not switched back here.
                            _IdObject = idsConOperacionesEspeciales[iLoop++];
                            this.LaunchSpecialOperationInvoke(refOp);
                        }
                    }
                }

                // The state saved at the start is restored only when a special was removed or
                // placed.
                if (aplicadotambienespeciales || coloca)
                {
                    SCIS.RestoreObjectState(idObject);
                }

                bool diagonal = comparer.ItemConDiagonal;
                
                // A deferred reference recorded on the object before this pass runs after
                // everything else.
                if (!String.IsNullOrEmpty(especialdiferido))
                {
                    // Runs against the object itself, whose deferred marker is then cleared.
                    _IdObject = idObject;
                    LaunchSpecialOperationInvoke(especialdiferido);                    
                    // Clearing the SOR marker after the run keeps the same deferred operation from
                    // running again on the next pass.
                    _Appli.Scene.ObjectSetCustomInfo(_IdObject, "", SpecialOperationInvoke.SOR);  
                }

                #endregion
            }
        }

        /// <summary>
        /// Runs one special operation by reference. SpecialOperationInvoke takes its host and
        /// current object from static members, so the caller must set _IdObject first. A
        /// SpecialOperationInvokeException is shown in a localised stop dialog with its stack
        /// trace, after which processing continues; any other exception goes up to the caller.
        /// </summary>
        private void LaunchSpecialOperationInvoke(string refOp)
        {
            SpecialOperationInvoke.AppliKD = _Appli;
            SpecialOperationInvoke.CurrentObj = _IdObject;
            try
            {
                SpecialOperationInvoke.RecuperaYEjecutaOperacionEspecial(refOp, _CapituloEspecial.OperacionesEspeciales, false, false);
            }
            catch (SpecialOperationInvokeException ex)
            {
                string Mensaje1 = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_PILADELLAMADAS_INT], _Appli.GetLanguage());
                string Error = _Translations.RecuperaTexto(_Translations.ValoresBase[Constantes.MSJ_ERROR1_INT], _Appli.GetLanguage());
                MessageBox.Show(ex.Message + Environment.NewLine + Mensaje1 + Environment.NewLine + ex.StackTrace, Error, MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// Runs the operations of newly placed components. It checks each child flagged with
        /// OI_CUSTOM_INFO4 "1", skipping any for which ComponenteColocado reports true against
        /// objStateAnterior. If the child's reference code has an operation, that operation runs
        /// with _IdObject set to the child, and _IdObject goes back to the object afterwards.
        /// </summary>
        public void ProcesaObjetoEjecutaOperacionesEspeciales(int idObject, string objStateAnterior)
        {
            _IdObject = idObject;
            int nBloques = _Appli.Scene.ObjectGetChildrenNb(_IdObject, true);
            SceneCustomInfoState SceneCustomInfoStateCalc =
                new SceneCustomInfoState(_Appli, _CapituloEspecial);
            for (int i = 0; i < nBloques; i++)
            {
                int bloqueId = _Appli.Scene.ObjectGetChildId(_IdObject, i, true);
                string blockCode = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_BLOCKCODE);

                string scriptBloque = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_CUSTOM_INFO4);
                if (scriptBloque == "1" &&
                    !SceneCustomInfoStateCalc.ComponenteColocado(idObject, bloqueId, objStateAnterior))
                {
                    string refText = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_REFCODE);
                    if (!string.IsNullOrEmpty(CapituloEspecial.RecuperaOperacionDeReferencia(refText)))
                    {
                        // La operación se ejecuta sobre su bloque, como al colocar el especial.
                        _IdObject = bloqueId;
                        this.LaunchSpecialOperationInvoke(refText);
                        _IdObject = idObject;
                    }
                }
            }
        }

        /// <summary>
        /// Merges two active child blocks into a combination block. It looks for the first ordered
        /// pair of different children where the first has OI_CUSTOM_INTEGER15 "1" and the second
        /// either has it too or is in the object state by block code. The pair's codes, joined as
        /// "first second", must equal a combination's Script. Both codes are then removed from the
        /// object script and the combination code, or a longer one chosen below, is appended. At
        /// most one combination is applied per call.
        /// </summary>
        public void Combinaciones(int idObject = -1)
        {
            bool existeCombinacion = false;
            _IdObject = idObject;
            int nBloques = _Appli.Scene.ObjectGetChildrenNb(_IdObject, true);

            SceneCustomInfoState SceneCustomInfoStateCalc =
                    new SceneCustomInfoState(_Appli, _CapituloEspecial);  
            // The state is restored before it is read. stateObjeto is captured once and is not
            // refreshed after the changes below.
            SceneCustomInfoStateCalc.RestoreObjectState(_IdObject);
            string stateObjeto = SceneCustomInfoStateCalc.GetObjectStateInCustomInfo(_IdObject);

            for (int i = 0; i < nBloques; i++)
            {
                int bloqueId = _Appli.Scene.ObjectGetChildId(_IdObject, i, true);
                string blockCode = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_BLOCKCODE);

                // OI_CUSTOM_INTEGER15 "1" marks a block as active; only active blocks can start a
                // pair.
                string colocar = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);

                if (colocar == "1")
                {
                    for (int j = 0; j < nBloques; j++)
                    {
                        int bloqueId2 = _Appli.Scene.ObjectGetChildId(_IdObject, j, true);
                        string blockCode2 = _Appli.Scene.ObjectGetInfo(bloqueId2, SceneEnum.ObjectInfo.OI_BLOCKCODE);
                        string refCode2 = _Appli.Scene.ObjectGetInfo(bloqueId2, SceneEnum.ObjectInfo.OI_REFCODE);

                        string deshacerCombinacion = _Appli.Scene.ObjectGetInfo(bloqueId2, SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);

                        // The inner loop walks all children again, including the outer one, which
                        // the id check below skips.
                        if (deshacerCombinacion == "1" || SceneCustomInfoStateCalc.ExistsComponentByRefCode(_IdObject, blockCode2))
                        {
                            if (bloqueId != bloqueId2 && _CapituloEspecial.BloquesCombinaciones != null)
                            {
                                //comprobar que los bloques están en el padre y se puede mirar combinación
                                string scriptBloque = string.Format("{0} {1}", blockCode, blockCode2);
                                Bloque blo = _CapituloEspecial.BloquesCombinaciones.Where(x => x.Script == scriptBloque).FirstOrDefault();
                                if (blo != null)
                                {
                                    Bloque blocoDiferenteDelAnterior =  null;
                                    //comprobar si hay varias combinaciones con los mismos bloques y comprobar los bloques del padre para ver si se puede colocar la combinación
                                    List<Bloque> listaBloquesPotencialesCombinaciones
                                        = _CapituloEspecial.BloquesCombinaciones.Where(x => x.Script.Contains(scriptBloque + " ")).ToList();

                                    // For each block code in the parent's list that is itself a
                                    // combination block, a longer candidate is taken when that
                                    // block's Script contains the candidate's remainder, and the
                                    // last hit wins. Example: candidate "A B C" has the remainder
                                    // "C", so it is chosen when some listed combination block's
                                    // Script contains "C".
                                    List<string> bloquesTablaPadre = SceneCustomInfoStateCalc.ListaBloques(_IdObject);

                                    foreach (string bloqueEnLista in bloquesTablaPadre)
                                    {
                                        Bloque bloqueCombinado = 
                                    _CapituloEspecial.BloquesCombinaciones.Where(x => x.Codigo == bloqueEnLista).FirstOrDefault();

                                        if (bloqueCombinado != null)
                                        {
                                            foreach (Bloque combinacionCandidata in listaBloquesPotencialesCombinaciones)
	                                        {
                                                string scriptCombinacionAComparar = 
                                                    combinacionCandidata.Script.Replace(scriptBloque + " ", "");                                                

                                                if (bloqueCombinado.Script.Contains(scriptCombinacionAComparar))
                                                {
                                                    blocoDiferenteDelAnterior = combinacionCandidata;
                                                }
	                                        }                                                                                                                                    
                                        }                                        
                                    }

                                    // The reference and measures are read before the script is
                                    // rewritten, so SpecialSetScript can write them back
                                    // unchanged.
                                    string script = this._Appli.Scene.ObjectGetScript(idObject);
                                    string referencia2 = this._Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_REFCODE);
                                    string dimx2 = this._Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM1);
                                    string dimy2 = this._Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM2);
                                    string dimz2 = this._Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM3);
                                    
                                    // Removing the codes without their leading space leaves a
                                    // stray space in the script; the combination is then appended,
                                    // with its own space, only if missing.
                                    script = QuitaCodigo(QuitaCodigo(script, "&" + blockCode), "&" + blockCode2);

                                    // The exact-pair combination gives the default code; a longer
                                    // candidate found above replaces it.
                                    string codigoCombinacionNuevaColocada = blo.Codigo;

                                    if (blocoDiferenteDelAnterior != null)
                                    {
                                        codigoCombinacionNuevaColocada = blocoDiferenteDelAnterior.Codigo;
                                    }

                                    // Appending is skipped when the script already contains the
                                    // chosen code, so repeated calls do not add it a second time.
                                    if (!script.Contains("&" + codigoCombinacionNuevaColocada))
                                    {
                                        script = script + string.Format(PLANTILLA_COLOCA_ESPECIAL, codigoCombinacionNuevaColocada);
                                    }

                                    SpecialSetScript(idObject, script, referencia2, dimx2, dimy2, dimz2);
                                    //en caso de cajeo debe modificar el cajeo no solo la combinación
                                    if (stateObjeto.Contains(blockCode2))
                                    {
                                        // When the second block is in the state, the object's
                                        // cajeo description is appended to every active child
                                        // whose block code is not in the state.
                                        string descripcionCajeo = SceneCustomInfoStateCalc.ObjectStateDescriptionCajeo(this._IdObject);
                                        if (!string.IsNullOrEmpty(descripcionCajeo))
                                        {
                                            for (int k = 0; k < nBloques; k++)
                                            {
                                                int bloqueId3 = _Appli.Scene.ObjectGetChildId(_IdObject, k, true);
                                                string blockCodeTemp = _Appli.Scene.ObjectGetInfo(bloqueId3, SceneEnum.ObjectInfo.OI_BLOCKCODE);
                                                string descripcionBloque = _Appli.Scene.ObjectGetInfo(bloqueId3, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
                                                string colocado = _Appli.Scene.ObjectGetInfo(bloqueId3, SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);

                                                if (!stateObjeto.Contains(blockCodeTemp) && colocado == "1")
                                                {
                                                    _Appli.Scene.ObjectSetInfo(bloqueId3, descripcionBloque + Environment.NewLine + descripcionCajeo, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
                                                }
                                            }
                                        }

                                        //desactivamos el segundo bloque de la combinación y se elimina del state
                                        _Appli.Scene.ObjectSetInfo(bloqueId2, "0", SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);
                                        // The second block of the pair is switched off, and its
                                        // reference is removed from the state.
                                        SceneCustomInfoStateCalc.DeleteComponentFromState(_IdObject, refCode2);
                                    }

                                    existeCombinacion = true;
                                    // Ends the inner loop, and the two checks below end the outer
                                    // one, so the first combination found is the only one applied.
                                    break;
                                }
                            }
                        }
                    }
                    if (existeCombinacion)
                    {
                        break;
                    }
                }
                if (existeCombinacion)
                {
                    break;
                }
            }

            //Restauramos las combinaciones leídas en el objState

            if (existeCombinacion)
            {
                // The state is restored again only after a combination, once the flags and state
                // entries above have been changed.
                SceneCustomInfoStateCalc.RestoreObjectState(_IdObject);
            }
        }

        /// <summary>
        /// Writes the script first, then the reference code and the three measures passed in.
        /// Callers read those values before editing the script, so they are put back as they were
        /// after the script change.
        /// </summary>
        private void SpecialSetScript(int idObject, string script, string referencia, string dimx, string dimy, string dimz)
        {
            _Appli.Scene.ObjectSetScript(idObject, script);
            _Appli.Scene.ObjectSetInfo(idObject, referencia, SceneEnum.ObjectInfo.OI_REFCODE);
            _Appli.Scene.ObjectSetInfo(idObject, dimx, SceneEnum.ObjectInfo.OI_CUSTOM1);
            _Appli.Scene.ObjectSetInfo(idObject, dimy, SceneEnum.ObjectInfo.OI_CUSTOM2);
            _Appli.Scene.ObjectSetInfo(idObject, dimz, SceneEnum.ObjectInfo.OI_CUSTOM3);

        }

        /// <summary>
        /// True when the child's block code equals the article's parent block code or occurs
        /// anywhere in that block's script. Contains is a substring test, so for script "E12 E2"
        /// both "E2" and "E1" match. The empty checks are needed because any script contains the
        /// empty string.
        /// </summary>
        private bool CheckComponenteEspecialColocado(Articulo especial, string blockCode)
        {
            return (blockCode == especial.TablaArticulosPadre.BloquePadre.Codigo && !string.IsNullOrEmpty(blockCode))
                || (especial.TablaArticulosPadre.BloquePadre.Script.Contains(blockCode) && !string.IsNullOrEmpty(blockCode));
        
        }

        /// <summary>
        /// Appends the token of each non-null special article to the item's script when it is not
        /// already there as a whole word, then writes the script back with its reference and
        /// measures. For articles whose block is a combined cajeo, it also calls ActivarCajeo with
        /// activar false. It returns true whenever the list is not null, even when the list is
        /// empty.
        /// </summary>
        private bool ColocarEspecial(Item itemAModificar, List<Articulo> articulos)
        {
            bool colocado = false;
            Articulo art;
            SceneCustomInfoState SCIS = new SceneCustomInfoState(_Appli, _CapituloEspecial);
            string descripcionCajeo = SCIS.GetCurrentObjectState(_IdObject);

            if (articulos != null)
            {
                for (int j = 0; j < articulos.Count; j++)
                {
                    art = articulos[j];

                    if (art != null)
                    {
                        int idObject = -1;
                        // The scene id comes from the item's ItemId. When that text does not
                        // parse, TryParse leaves 0 rather than the -1 set above.
                        int.TryParse(itemAModificar.ItemId, out idObject);
                        // Script, reference and measures are reread for each article, so each
                        // append builds on the script written for the previous article.
                        string script = _Appli.Scene.ObjectGetScript(idObject);
                        string referencia = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_REFCODE);
                        string dimx = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM1);
                        string dimy = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM2);
                        string dimz = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM3);
                        string plantilla = string.Format(PLANTILLA_COLOCA_ESPECIAL, art.TablaArticulosPadre.BloquePadre.Codigo);

                        //Comprobamos que no está ya colocado
                        if (!Regex.IsMatch(script, Regex.Escape(plantilla) + @"(?!\S)"))
                        {
                            script = script + string.Format(PLANTILLA_COLOCA_ESPECIAL, art.TablaArticulosPadre.BloquePadre.Codigo);
                        }

                        SpecialSetScript(idObject, script, referencia, dimx, dimy, dimz);

                        //Colocarmos puerta o cajeo para el especial
                        if (_CapituloEspecial.BloquesCajeosCombinados.Where(x => x.Codigo == art.TablaArticulosPadre.BloquePadre.Codigo).Any())
                        {
                            ActivarCajeo(false, idObject, art.TablaArticulosPadre.BloquePadre.Codigo);                           
                        }
                    }

                }
                colocado = true;
            }

            return colocado;
        }

        /// <summary>
        /// Removes placed special tokens that no longer apply and returns true if it removed any. A
        /// token goes when EliminaEspecial says so. Failing that, it also goes when its block is a
        /// combined cajeo or a combination, since those are removed in any case. A removed combined
        /// cajeo switches its cajeo blocks back on in either branch. ActivarCombinacion runs only
        /// in the combination branch.
        /// </summary>
        private bool CompruebaEstadoEspecialesActual(int idObject, ItemComparer comparer)
        {
            bool result = false;
            string script = _Appli.Scene.ObjectGetScript(idObject);
            string referencia = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_REFCODE);
            string dimx = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM1);
            string dimy = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM2);
            string dimz = _Appli.Scene.ObjectGetInfo(idObject, SceneEnum.ObjectInfo.OI_CUSTOM3);
            
            string[] operaciones =
                script.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);

            foreach (Bloque bloque in _CapituloEspecial.BloquesEspeciales)
            {
                // Example: block code E1 gives " &E1", which is compared trimmed as "&E1" with
                // each space-separated word of the script, so "&E10" does not count as E1.
                string codigoBloque = string.Format(PLANTILLA_COLOCA_ESPECIAL, bloque.Codigo);
                foreach(string operacion in operaciones)
                {
                    //Si contiene el codigo en el script -> Comprobar que tiene que eliminarlo                    
                    if (codigoBloque.Trim() == operacion.Trim())
                    {
                        //Comprobar  en la lista del comparador
                        if (comparer.EliminaEspecial(bloque.Codigo))
                        {
                            // The working script is edited and written after each removal, so
                            // later removals build on the earlier ones.
                            script = QuitaCodigo(script, codigoBloque);
                            SpecialSetScript(idObject, script, referencia, dimx, dimy, dimz);
                            //Colocarmos puerta o cajeo para el especial
                            if (_CapituloEspecial.BloquesCajeosCombinados.Where(x => x.Codigo == bloque.Codigo).Any())
                            {
                                ActivarCajeo(true, idObject, bloque.Codigo);
                            }
                            result = true;
                        }
                        else if (_CapituloEspecial.BloquesCajeosCombinados.Where(x => x.Codigo == bloque.Codigo).Any())
                        {                            
                            script = QuitaCodigo(script, codigoBloque);

                            string plantillaScript = bloque.Script;

                            SpecialSetScript(idObject, script, referencia, dimx, dimy, dimz);
                            ActivarCajeo(true, idObject, bloque.Codigo);
                            result = true;
                        }
                        else if (_CapituloEspecial.BloquesCombinaciones.Where(x => x.Codigo == bloque.Codigo).Any())
                        {
                            script = QuitaCodigo(script, codigoBloque);
                            SpecialSetScript(idObject, script, referencia, dimx, dimy, dimz);
                            ActivarCombinacion(true, idObject, bloque.Codigo);
                            result = true;
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Writes the comparator's catalogue width to OI_CUSTOM1, height to OI_CUSTOM3 and depth to
        /// OI_CUSTOM2 of _IdObject. It then sets OI_CUSTOM_INTEGER15 to "0" on every child whose
        /// block code is a special block.
        /// </summary>
        private void ResetearMedidasOriginales(ItemComparer comparer, int idComponenteEspecial)
        {

            _Appli.Scene.ObjectSetInfo(_IdObject, comparer.ItemCatalogo.Ancho.ToString(), SceneEnum.ObjectInfo.OI_CUSTOM1);
            _Appli.Scene.ObjectSetInfo(_IdObject, comparer.ItemCatalogo.Altura.ToString(), SceneEnum.ObjectInfo.OI_CUSTOM3);
            _Appli.Scene.ObjectSetInfo(_IdObject, comparer.ItemCatalogo.Profundidad.ToString(), SceneEnum.ObjectInfo.OI_CUSTOM2);
            int nBloques = _Appli.Scene.ObjectGetChildrenNb(_IdObject, true);

            for (int i = 0; i < nBloques; i++)
            {
                int bloqueId = _Appli.Scene.ObjectGetChildId(_IdObject, i, true);
                string blockCode = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_BLOCKCODE);

                if (_CapituloEspecial.BloquesEspeciales.Where(x => x.Codigo == blockCode).Any())
                {
                    _Appli.Scene.ObjectSetInfo(bloqueId, "0", SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);
                }

            }
        }

        /// <summary>
        /// Switches one part of a combination. It sets OI_CUSTOM_INTEGER15 on the first child, read
        /// with the false flag, whose code is among the combination's script codes and whose
        /// OI_CUSTOM_INFO4 is "1". When switching off, it also removes that child's reference from
        /// the state. Only that first matching child is changed.
        /// </summary>
        private string ActivarCombinacion(bool activar, int idObject, string codigoCajeo)
        {
            string activado = activar ? "1" : "0";
            string descripcionBloque = "";
            Bloque bloqueCajeo = _CapituloEspecial.BloquesCombinaciones.Where(x => x.Codigo == codigoCajeo).FirstOrDefault();

            if (bloqueCajeo != null)
            {

                SceneCustomInfoState SceneCustomInfoStateCalc =
                        new SceneCustomInfoState(_Appli, _CapituloEspecial);

                string state = SceneCustomInfoStateCalc.ObjectStateDescriptionCajeo(idObject);

                int nBloques = _Appli.Scene.ObjectGetChildrenNb(idObject, false);
                int bloqueId = -1;
                List<string> listaBloques = _CapituloEspecial.Combinaciones.BloquesEnScript(bloqueCajeo.Codigo);
                bool activada = false;
                for (int i = 0; i < nBloques; i++)
                {
                    bloqueId = _Appli.Scene.ObjectGetChildId(idObject, i, false);

                    string codeComp = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_BLOCKCODE);
                    string refCode = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_REFCODE);
                    string colocar = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_CUSTOM_INFO4);

                    foreach (string codBloqueInstruccion in listaBloques)
                    {
                        if (codeComp == codBloqueInstruccion && colocar == "1")
                        {
                            _Appli.Scene.ObjectSetInfo(bloqueId, activado, SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);
                            activada = true;
                            if (activado != "0")
                            {
                                break;
                            }
                            else
                            {
                                SceneCustomInfoStateCalc.DeleteComponentFromState(idObject, refCode);
                                break;
                            }
                        }
                    }
                    if (activada)
                    {
                        break;
                    }
                }
            }

            return descripcionBloque;
        }

        /// <summary>
        /// Switches the cajeo blocks tied to a combined cajeo code and moves the cajeo description.
        /// Children whose code starts with "CAJ", and the child whose code is the cajeo block of
        /// codigoCajeo's combination, get OI_CUSTOM_INTEGER15 set to the requested value. They are
        /// removed from the state when set to "0". The child whose code is codigoCajeo is
        /// remembered as the modified block.
        /// </summary>
        private string ActivarCajeo(bool activar, int idObject, string codigoCajeo)
        {
            string activado = activar ? "1" : "0";
            string descripcionBloque = "";

            int idPuerta = -1;


            if (_CapituloEspecial.BloquesCajeosCombinados.Where(x => x.Codigo == codigoCajeo).Any())
            {


                SceneCustomInfoState SceneCustomInfoStateCalc =
                        new SceneCustomInfoState(_Appli, _CapituloEspecial);

                // Both reads take the object's cajeo description before any flag changes.
                // stateInicial feeds the switch-off branch, and desCajeoOrigi feeds the switch-on
                // branch and the empty test.
                string stateInicial = SceneCustomInfoStateCalc.ObjectStateDescriptionCajeo(idObject);

                //Colocar puerta
                int nBloques = _Appli.Scene.ObjectGetChildrenNb(idObject, false);
                int bloqueId = -1;
                int idBloqueModificado = -1;
                string desCajeoOrigi = SceneCustomInfoStateCalc.ObjectStateDescriptionCajeo(idObject);

                for (int i = 0; i < nBloques; i++)
                {
                    bloqueId = _Appli.Scene.ObjectGetChildId(idObject, i, false);

                    string codeComp = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_BLOCKCODE);
                    string refCode = _Appli.Scene.ObjectGetInfo(bloqueId, SceneEnum.ObjectInfo.OI_REFCODE);

                    // The prefix test covers codes such as CAJ and CAJ01.
                    if (codeComp == "CAJ" || codeComp.StartsWith("CAJ"))
                    {
                        // With no cajeo description the value is forced to "0". Since activado is
                        // not reset, every later match in this call is switched off too, even when
                        // activar is true.
                        if (string.IsNullOrEmpty(desCajeoOrigi))
                        {
                            activado = "0";
                        }
                        _Appli.Scene.ObjectSetInfo(bloqueId, activado, SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);
                        idPuerta = bloqueId;
                        if (activado == "0")
                        {
                            SceneCustomInfoStateCalc.DeleteComponentFromState(idObject, refCode);
                        }
                    }
                    else if (codeComp == codigoCajeo)
                    {
                        idBloqueModificado = bloqueId;

                    }
                    else if (codeComp == _CapituloEspecial.Combinaciones.RecuperarBloqueCajeoDeCombinacion(codigoCajeo)
                        && codeComp != string.Empty)
                    {
                        if (string.IsNullOrEmpty(desCajeoOrigi))
                        {
                            activado = "0";
                        }
                        _Appli.Scene.ObjectSetInfo(bloqueId, activado, SceneEnum.ObjectInfo.OI_CUSTOM_INTEGER15);
                        idPuerta = bloqueId;                       
                        if (activado == "0")
                        {
                            SceneCustomInfoStateCalc.DeleteComponentFromState(idObject, refCode);
                        }
                    }

                    // An id above 0 means that block was found. The door id is the last matching
                    // cajeo child seen before the scan stops.
                    if (idPuerta > 0 && idBloqueModificado > 0)
                    {
                        break;
                    }
                }


                // Switching off appends the initial cajeo description to the modified block's
                // description. Switching on appends it to the cajeo child's description instead.
                if (!activar)
                {
                    if (idBloqueModificado > 0)
                    {
                        descripcionBloque = _Appli.Scene.ObjectGetInfo(idBloqueModificado, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10)
                            + Environment.NewLine + stateInicial;
                        _Appli.Scene.ObjectSetInfo(idBloqueModificado, descripcionBloque, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
                    }
                }
                else
                {
                    stateInicial = _Appli.Scene.ObjectGetInfo(idPuerta, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
                    descripcionBloque = stateInicial + Environment.NewLine + desCajeoOrigi;
                    _Appli.Scene.ObjectSetInfo(idPuerta, descripcionBloque, SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
                }

            }
            // Returns the description that was written, or the initial empty text when nothing was
            // written.
            return descripcionBloque;
        }

        /// <summary>
        /// Rebuilds a cajeo block's description from its catalogue text and the four measures, then
        /// stores it in OI_CUSTOM_STRING10, where ObtenerMedidasDesdeDescripcionCajeo reads it
        /// back.
        /// </summary>
        public static void EstablecerDescripcionCajeo(KD.SDK.Appli appli,
               int idComp
              , int LDER, int LENC, int LIZQ, int PENC, BriroNia.Utils.Translations trans = null,
              bool tipoCasco = false, string tipoCajeo = "")
        {
            string descripcion = ObtenerDescripcionCajeo(idComp, LDER, LENC, LIZQ, PENC, appli, trans, tipoCasco, tipoCajeo);
            appli.Scene.ObjectSetInfo(idComp, descripcion,
                    KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
        }

        /// <summary>
        /// Reads the four cajeo measures back from OI_CUSTOM_STRING10. A label that is not found
        /// gives -1. A value that parses only as a double is rounded by Convert.ToInt32, so 599.6
        /// gives 600. Text that parses as neither gives 0.
        /// </summary>
        public static void ObtenerMedidasDesdeDescripcionCajeo(KD.SDK.Appli appli,
               int idComp
              , out int LDER, out int LENC, out int LIZQ, out int PENC, BriroNia.Utils.Translations trans = null)
        {
            LDER = -1; LENC = -1; LIZQ = -1; PENC = -1;

            string descripcion = appli.Scene.ObjectGetInfo(idComp, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);

            // The default labels equal those ObtenerDescripcionCajeo writes without a translation
            // table. The caller must pass the same trans used when writing, or the labels will not
            // be found.
            string ladoDer = " - Lado derecho: ";
            string ladoEnc = " - Ancho: ";
            string ladoIzq = " - Lado izquierdo: ";
            string fondoEnc = " - Fondo: ";

            if (trans != null)
            {
                ladoDer = trans.RecuperaTexto(trans.ValoresBase[Constantes.CE_LADODERECHO_INT], appli.GetLanguage());
                ladoEnc = trans.RecuperaTexto(trans.ValoresBase[Constantes.CE_ANCHO_INT], appli.GetLanguage());
                ladoIzq = trans.RecuperaTexto(trans.ValoresBase[Constantes.CE_LADOIZQUIERDO_INT], appli.GetLanguage());
                fondoEnc = trans.RecuperaTexto(trans.ValoresBase[Constantes.CE_FONDO_INT], appli.GetLanguage());
            }

            LDER = System.Convert.ToInt32(ObtenerDimension(descripcion, ladoDer));
            LENC = System.Convert.ToInt32(ObtenerDimension(descripcion, ladoEnc));
            LIZQ = System.Convert.ToInt32(ObtenerDimension(descripcion, ladoIzq));
            PENC = System.Convert.ToInt32(ObtenerDimension(descripcion, fondoEnc));
        }

        /// <summary>
        /// Guarda las medidas de la viga en la descripción del bloque, tras su descripción de
        /// catálogo: alto y fondo, y la distancia cuando la viga es central (posición 1).
        /// </summary>
        public static void EstablecerDescripcionViga(KD.SDK.Appli appli, int idComp, int l, int p, int dt, int posicion)
        {
            // The description is restored before it is read, so each call starts from the
            // catalogue text the summary mentions instead of stacking on earlier measure lines.
            appli.Scene.ObjectRestoreDescription(idComp);
            string descripcion = appli.Scene.ObjectGetInfo(idComp, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10)
                + Environment.NewLine + EtiquetaViga(" - Alto: ") + l + Environment.NewLine + EtiquetaViga(" - Fondo: ") + p;
            if (posicion == 1)
            {
                descripcion += Environment.NewLine + EtiquetaViga(" - Distancia: ") + dt;
            }
            appli.Scene.ObjectSetInfo(idComp, descripcion, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
        }

        /// <summary>
        /// Lee las medidas que guarda EstablecerDescripcionViga; 0 las que faltan, y la distancia
        /// solo para la posición central.
        /// </summary>
        public static void ObtenerMedidasDesdeDescripcionViga(KD.SDK.Appli appli, int idComp, out int l, out int p, out int dt, int posicion)
        {
            string descripcion = appli.Scene.ObjectGetInfo(idComp, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
            // A missing label gives -1 from ObtenerDimension; Math.Max turns it, and any other
            // negative value, into 0.
            l = Math.Max(0, System.Convert.ToInt32(ObtenerDimension(descripcion, EtiquetaViga(" - Alto: "))));
            p = Math.Max(0, System.Convert.ToInt32(ObtenerDimension(descripcion, EtiquetaViga(" - Fondo: "))));
            dt = posicion == 1 ? Math.Max(0, System.Convert.ToInt32(ObtenerDimension(descripcion, EtiquetaViga(" - Distancia: ")))) : 0;
        }

        /// <summary>
        /// Writer and reader both pass their labels through here, so the labels agree as long as
        /// Plugin.Traduce is the same on both sides. With no translator, the Spanish label is used.
        /// </summary>
        private static string EtiquetaViga(string etiqueta)
        {
            return Plugin.Traduce == null ? etiqueta : Plugin.Traduce.TraduceText(etiqueta);
        }

        /// <summary>
        /// Rebuilds a chamfer block's description with ObtenerDescripcionDiagonal and stores it in
        /// OI_CUSTOM_STRING10.
        /// </summary>
        public static void EstablecerDescripcionDiagonal(KD.SDK.Appli appli, int idComp
            , int li, int ld, int d, double ag, BriroNia.Utils.Translations trans = null)
        {
            string descripcion = ObtenerDescripcionDiagonal(idComp, li, ld, d, ag, appli, trans);
            appli.Scene.ObjectSetInfo(idComp, descripcion, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
        }

        /// <summary>
        /// Reads a chamfer description back, with each value going through its text form. A missing
        /// label gives -1, while a non-integer side such as 12.5 fails int.TryParse and gives 0.
        /// When neither side is positive, the costado labels are read instead; those are the labels
        /// written when d is 0 or less.
        /// </summary>
        public static void ObtenerMedidasDesdeDescripcionDiagonal(KD.SDK.Appli appli, int idComp
            , out int li, out int ld, out int d, out double ag, BriroNia.Utils.Translations trans = null,
            bool tipoCasco = false, string tipoChaflan = "")
        {
            li = -1; ld = -1; d = -1; ag = -1;

            string descripcion = appli.Scene.ObjectGetInfo(idComp, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);

            string ai = " - Lado izquierdo: ";
            string ad = " - Lado derecho: ";
            string dl = " - Costado izquierdo: ";
            string cd = " - Costado derecho: ";
            string di = " - Diagonal: ";
            string an = " - Ángulo: ";

            if (trans != null)
            {
                ai = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_LI_INT], appli.GetLanguage());
                ad = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_LD_INT], appli.GetLanguage());
                dl = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_CI_INT], appli.GetLanguage());
                cd = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_CD_INT], appli.GetLanguage());
                di = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_D_INT], appli.GetLanguage());
                an = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_AG_INT], appli.GetLanguage());
            }

            int.TryParse(ObtenerDimension(descripcion, ai).ToString(), out li);
            int.TryParse(ObtenerDimension(descripcion, ad).ToString(), out ld);
            int.TryParse(ObtenerDimension(descripcion, di).ToString(), out d);
            double.TryParse(ObtenerDimension(descripcion, an).ToString(), out ag);

            if (li <= 0 && ld <= 0)
            {
                int.TryParse(ObtenerDimension(descripcion, dl).ToString(), out li);
                int.TryParse(ObtenerDimension(descripcion, cd).ToString(), out ld);

            }



        }
        #endregion  //// #region MÉTODOS PRIVADOS

        #region METODOS PRIVADOS ESTATICOS
        /// <summary>
        /// Finds NewLine plus the label and takes the text after it up to the next NewLine,
        /// returning an int when that text parses as one and a double otherwise. Example: for lines
        /// "Base", " - Ancho: 600" and " - Fondo: 450", the label " - Ancho: " yields "600" and the
        /// int 600. A label that is not found gives the double -1. A found value that parses as
        /// neither gives 0.0, because a failed double.TryParse overwrites the -1.
        /// </summary>
        private static object ObtenerDimension(string descripcion, string dimension)
        {
            int posicionDimen;
            int valor = -1;
            double valor2 = -1;
            bool isInt = false;
            string dimenabusar = "";
            int posicionDelta = -1;
            string separadorentreparametros = System.Environment.NewLine;
            string claveEnArray = separadorentreparametros + dimension;

            posicionDimen = descripcion.IndexOf(claveEnArray);
            // A match at position 0 is ignored, so a label line counts only after some leading
            // text, such as the catalogue description.
            if (posicionDimen > 0)
            {

                dimenabusar =
                    descripcion.Substring(posicionDimen + claveEnArray.Length);
                // When no NewLine follows, the value runs to the end of the description.
                posicionDelta = dimenabusar.IndexOf(separadorentreparametros);
                //Comprobar si hay parámetros detrás en la cadena de descripción
                //y substraer la parte que interesa
                if (posicionDelta > 0)
                {
                    dimenabusar = dimenabusar.Substring(0, posicionDelta);
                }
                isInt = int.TryParse(dimenabusar, out valor);
                double.TryParse(dimenabusar, out valor2);
            }
            return isInt ? valor : (object)valor2;
        }
        /// <summary>
        /// Compone la descripción del cajeo con cada uno de sus parámetros
        /// </summary>
        private static string ObtenerDescripcionCajeo(int idObject, int LDER, int LENC, int LIZQ, int PENC, KD.SDK.Appli appli
            , BriroNia.Utils.Translations trans = null, bool tipoCasco = false, string tipoCajeo = "")
        {
            KD.SDK.Scene escena = appli.Scene;
            KD.SDK.Catalog catalogo = appli.Catalog;

            // The text read after ObjectRestoreDescription is the base to which the side words and
            // measure lines below are added.
            escena.ObjectRestoreDescription(idObject);
            string nuevaDescripcion =
                escena.ObjectGetInfo(idObject, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
            string clave = escena.ObjectGetInfo(idObject, KD.SDK.SceneEnum.ObjectInfo.OI_BLOCKCODE);
            catalogo.TableGetLineRankFromCode(KD.SDK.CatalogEnum.TableId.TABLE_ITEMS, 0, 0, clave, true);


            // Without an explicit tipoCajeo, the side word comes from the measures, where a
            // negative side means that side is absent. Example: the description already names the
            // left side, LDER is 0 and LIZQ is 150. The swap makes LDER 150 and LIZQ -1, no word
            // is added, and only Ancho, Fondo and "Lado derecho: 150" follow. With LDER 300 and
            // LIZQ 200 on a plain description, the central word is added.
            if (string.IsNullOrEmpty(tipoCajeo))
            {
                if (nuevaDescripcion.Contains(ADD_CAJEO_IZQUIERDO))
                {
                    if (LDER <= 0 || LIZQ <= 0)
                    {
                        LDER = LIZQ;
                        LIZQ = -1;
                    }
                }
                // A missing right side appends the right word. For example, LDER -1 with LIZQ 200
                // gives the right word and only the "Lado izquierdo: 200" side line.
                if (LDER < 0 && !nuevaDescripcion.Contains(ADD_CAJEO_DERECHO))
                {
                    nuevaDescripcion +=
                       " " + ADD_CAJEO_DERECHO;
                }

                // A missing left side appends the left word, or the central word when tipoCasco is
                // set.
                if (LIZQ < 0)
                {
                    if (!tipoCasco)
                    {
                        if (!nuevaDescripcion.Contains(ADD_CAJEO_IZQUIERDO))
                        {
                            nuevaDescripcion +=
                              " " + ADD_CAJEO_IZQUIERDO;
                        }
                    }
                    else
                    {
                        if (!nuevaDescripcion.Contains(ADD_CAJEO_CENTRAL))
                        {
                            nuevaDescripcion +=
                              " " + ADD_CAJEO_CENTRAL;
                        }
                    }
                }

                if (LIZQ > 0 && LDER > 0 && !nuevaDescripcion.Contains(ADD_CAJEO_CENTRAL))
                {
                    nuevaDescripcion +=
                       " " + ADD_CAJEO_CENTRAL;
                }

                // Last resort when no side word is present yet: the side with a positive measure
                // selects the opposite word. For example, LDER 0 and LIZQ 150 on a plain
                // description append the right word.
                if (!nuevaDescripcion.ToLower().Contains(ADD_CAJEO_CENTRAL) &&
                    !nuevaDescripcion.ToLower().Contains(ADD_CAJEO_IZQUIERDO) &&
                    !nuevaDescripcion.ToLower().Contains(ADD_CAJEO_DERECHO)
                    )
                {
                    if (LIZQ > 0 && !nuevaDescripcion.Contains(ADD_CAJEO_DERECHO))
                    {
                        nuevaDescripcion +=
                          " " + ADD_CAJEO_DERECHO;
                    }
                    if (LDER > 0 && !nuevaDescripcion.Contains(ADD_CAJEO_IZQUIERDO))
                    {
                        nuevaDescripcion +=
                          " " + ADD_CAJEO_IZQUIERDO;
                    }
                }

            }
            else
            {
                // An explicit tipoCajeo replaces the whole choice and is appended once.
                if (!nuevaDescripcion.Contains(tipoCajeo))
                {
                    nuevaDescripcion +=
                        " " + tipoCajeo;
                }
            }

            string ladoenc = " - Ancho: ";
            string fondoenc = " - Fondo: ";
            string ladoizq = " - Lado izquierdo: ";
            string ladoder = " - Lado derecho: ";
            if (trans != null)
            {
                ladoder = trans.RecuperaTexto(trans.ValoresBase[Constantes.CE_LADODERECHO_INT], appli.GetLanguage());
                ladoenc = trans.RecuperaTexto(trans.ValoresBase[Constantes.CE_ANCHO_INT], appli.GetLanguage());
                ladoizq = trans.RecuperaTexto(trans.ValoresBase[Constantes.CE_LADOIZQUIERDO_INT], appli.GetLanguage());
                fondoenc = trans.RecuperaTexto(trans.ValoresBase[Constantes.CE_FONDO_INT], appli.GetLanguage());
            }
            // The Ancho and Fondo lines are written on every call. A side line is written only
            // when its measure is 0 or more, so a reader gets -1 for an absent side.
            nuevaDescripcion +=
                Environment.NewLine + string.Format(ladoenc + "{0}", LENC);
            nuevaDescripcion +=
                Environment.NewLine + string.Format(fondoenc + "{0}", PENC.ToString());
            if (LIZQ >= 0)
            {
                nuevaDescripcion += Environment.NewLine + string.Format(ladoizq + "{0}", LIZQ.ToString());
            }
            if (LDER >= 0)
            {
                nuevaDescripcion += Environment.NewLine + string.Format(ladoder + "{0}", LDER.ToString());
            }
            return nuevaDescripcion;
        }

        /// <summary>
        /// Builds a chamfer description from the restored text. With no diagonal (d of 0 or less),
        /// the shorter side picks the word: right chamfer when ld &lt; li, left when ld &gt; li,
        /// none when they are equal. The angle line appears only for ag &gt; 0. With d &gt; 0, the
        /// Lado labels and a Diagonal line are used; otherwise the Costado labels are used.
        /// Example: li 400, ld 250, d 0 and ag 45 give the right chamfer word, "Ángulo: 45",
        /// "Costado izquierdo: 400" and "Costado derecho: 250".
        /// </summary>
        private static string ObtenerDescripcionDiagonal(int idObject, int li, int ld, int d, double ag, KD.SDK.Appli appli
            , BriroNia.Utils.Translations trans = null, bool tipoCasco = false, string tipoCajeo = "")
        {
            KD.SDK.Scene escena = appli.Scene;
            KD.SDK.Catalog catalogo = appli.Catalog;

            escena.ObjectRestoreDescription(idObject);
            string nuevaDescripcion =
                escena.ObjectGetInfo(idObject, KD.SDK.SceneEnum.ObjectInfo.OI_CUSTOM_STRING10);
            string clave = escena.ObjectGetInfo(idObject, KD.SDK.SceneEnum.ObjectInfo.OI_BLOCKCODE);
            catalogo.TableGetLineRankFromCode(KD.SDK.CatalogEnum.TableId.TABLE_ITEMS, 0, 0, clave, true);

            if (d <= 0 && ld < li)
            {
                if (!nuevaDescripcion.Contains(ADD_CHAFLAN_DERECHO))
                {
                    nuevaDescripcion +=
                  " " + ADD_CHAFLAN_DERECHO;
                }
            }
            if (d <= 0 && ld > li)
            {
                if (!nuevaDescripcion.Contains(ADD_CHAFLAN_IZQUIERDO))
                {
                    nuevaDescripcion +=
                  " " + ADD_CHAFLAN_IZQUIERDO;
                }
            }

            // Here ladoenc and fondoenc carry the left and right side labels that
            // ObtenerMedidasDesdeDiagonal reads as ai and ad.
            string ladoenc = " - Lado izquierdo: ";
            string fondoenc = " - Lado derecho: ";
            string ladosdiagonal = " - Diagonal: ";
            string angulodiagonal = " - Ángulo: ";
            string ladoizq = " - Costado izquierdo: ";
            string ladoder = " - Costado derecho: ";

            if (trans != null)
            {
                ladoenc = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_LI_INT], appli.GetLanguage());
                fondoenc = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_LD_INT], appli.GetLanguage());
                ladosdiagonal = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_D_INT], appli.GetLanguage());
                angulodiagonal = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_AG_INT], appli.GetLanguage());

                ladoizq = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_CI_INT], appli.GetLanguage());
                ladoder = trans.RecuperaTexto(trans.ValoresBase[Constantes.D_DIAGONAL_CD_INT], appli.GetLanguage());
            }

            if (ag > 0)
            {
                nuevaDescripcion +=
                    Environment.NewLine + string.Format(angulodiagonal + "{0}", ag.ToString());
            }


            if (d > 0)
            {
                nuevaDescripcion +=
                Environment.NewLine + string.Format(ladoenc + "{0}", li.ToString());
                nuevaDescripcion +=
                    Environment.NewLine + string.Format(fondoenc + "{0}", ld.ToString());
                nuevaDescripcion += Environment.NewLine + string.Format(ladosdiagonal + "{0}", d.ToString());

            }
            if (d <= 0)
            {
                nuevaDescripcion += Environment.NewLine + string.Format(ladoizq + "{0}", li.ToString());
                nuevaDescripcion += Environment.NewLine + string.Format(ladoder + "{0}", ld.ToString());
            }


            return nuevaDescripcion;
        }
        #endregion //// #region METODOS PRIVADOS ESTATICOS
    }
}
