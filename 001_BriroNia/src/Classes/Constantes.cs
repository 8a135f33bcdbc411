/*
 * Holds the application's base texts as string constants and, for each one, an integer constant
 * giving its slot, so code can reach a text either by its words or by its number. The 44 texts and
 * the 44 numbers are declared in the same order, and the numbers run from 0 to 43 without gaps.
 * Because both kinds of value are const, they are copied into every caller at compile time, so a
 * change here only reaches code that is rebuilt.
 */
namespace BriroNia.Classes
{
    /// <summary>
    /// Textos base de la aplicación y su posición (_INT) en la tabla de traducciones: el orden en
    /// que Translations.AltaDeTextos los da de alta.
    /// </summary>
    public static class Constantes
    {
        public const string CTRL_LTRADUCIR = "Traducir";
        public const string CTRL_FRMTRANSLATOR = "Traducir la aplicación";
        public const string CTRL_LINSTRUCCTRAD = "Introduce los textos para la traducción";
        public const string CTRL_FRMMEDENC = "Medidas de encastre";
        public const string CTRL_LTITULO = "Colocación de medidas de encastre";
        public const string CTRL_LTIPOCASCO = "Elige el tipo de casco";
        public const string CTRL_LTIPOCAJEO = "Elige el tipo de cajeo";
        /// <summary>
        /// Composite format string with one placeholder: string.Format(CTRL_LREFERENCIA, "A12")
        /// gives "Referencia: A12.", and the trailing dot is part of the text.
        /// </summary>
        public const string CTRL_LREFERENCIA = "Referencia: {0}.";
        public const string CTRL_TTGUARDAR = "Guardar";
        public const string CTRL_TTIMPRIMIR = "Imprimir";
        public const string CTRL_TTSALIR = "Salir";
        /// <summary>
        /// Takes one argument like CTRL_LREFERENCIA: a width of 600 yields "Anchura: 600 mm.".
        /// </summary>
        public const string CTRL_LANCHURAMM = "Anchura: {0} mm.";
        public const string CTRL_LENMM = "en mm";
        public const string CE_CAJEO_DERECHO = "derecho";
        public const string CE_CAJEO_IZQUIERDO = "izquierdo";
        public const string CE_CAJEO_CENTRAL = "central";
        /// <summary>
        /// The labels from here to CE_FONDO open with " - " and end in ": ", so a value can follow
        /// each one directly, as in " - Ancho: 600".
        /// </summary>
        public const string CE_LADODERECHO = " - Lado derecho: ";
        public const string CE_ANCHO = " - Ancho: ";
        public const string CE_LADOIZQUIERDO = " - Lado izquierdo: ";
        public const string CE_FONDO = " - Fondo: ";
        public const string TC_CASCO_NORMAL = "Normal";
        public const string TC_CASCO_RANGULAR = "Rincón angular";
        public const string CTRL_MNU_MODIFICAR_CAJEO = "Modificar medidas de cajeo";
        /// <summary>
        /// MSJ_ERROR1 and MSJ_ERROR2 differ only by the colon, yet each keeps its own slot, 23 and
        /// 25.
        /// </summary>
        public const string MSJ_ERROR1 = "Error";
        public const string MSJ_ERRORGUARDANDO = "Se ha producido un error al guardar los datos.";
        public const string MSJ_ERROR2 = "Error:";
        public const string MSJ_PILADELLAMADAS = "Pila de llamadas:";
        public const string MSJ_ATENCION = "¡¡Atención!!";
        public const string MSJ_CERRARVENTANA = "¿Desea cerrar la ventana sin guardar los cambios?";
        public const string MSJ_DATOSENCASTRE = "Los datos del encastre no son correctos.";
        public const string CTRL_FRMMEDDIA = "Diagonal";
        public const string CTRL_LTITULO_DIAG = "Colocación de valores mueble a falsa escuadra";
        /// <summary>
        /// D_DIAGONAL_LI and D_DIAGONAL_LD repeat the words of CE_LADOIZQUIERDO and CE_LADODERECHO,
        /// but they are separate entries with their own numbers (32 and 33, against 18 and 16).
        /// Editing one pair leaves the other unchanged.
        /// </summary>
        public const string D_DIAGONAL_LI = " - Lado izquierdo: ";
        public const string D_DIAGONAL_LD = " - Lado derecho: ";
        public const string D_DIAGONAL_D = " - Diagonal: ";
        public const string D_DIAGONAL_AG = " - Ángulo: ";
        public const string CTRL_MNU_MODIFICAR_DIAGONAL = "Modificar medidas de diagonal";
        public const string MSJ_DATOSDIAGONAL = "Faltan datos de la diagonal.";
        public const string MSJ_CALCULODIAGONAL = "Los lados no alcanzan la diagonal.";
        public const string MSJ_CALCULODIAGONAL_LILDBIG = "Un lado es mayor o igual que la diagonal.";
        public const string D_DIAGONAL_CI = " - Costado izquierdo: ";
        public const string D_DIAGONAL_CD = " - Costado derecho: ";
        public const string CE_CHAFLAN_DERECHO = "chaflán derecho";
        public const string CE_CHAFLAN_IZQUIERDO = "chaflán izquierdo";

        /// <summary>
        /// Each _INT matches the text of the same name without the suffix, in the same sequence as
        /// above. A new text goes after CE_CHAFLAN_IZQUIERDO with the number 44, so every number
        /// already in use keeps pointing at the same text.
        /// </summary>
        public const int CTRL_LTRADUCIR_INT = 0;
        public const int CTRL_FRMTRANSLATOR_INT = 1;
        public const int CTRL_LINSTRUCCTRAD_INT = 2;
        public const int CTRL_FRMMEDENC_INT = 3;
        public const int CTRL_LTITULO_INT = 4;
        public const int CTRL_LTIPOCASCO_INT = 5;
        public const int CTRL_LTIPOCAJEO_INT = 6;
        public const int CTRL_LREFERENCIA_INT = 7;
        public const int CTRL_TTGUARDAR_INT = 8;
        public const int CTRL_TTIMPRIMIR_INT = 9;
        public const int CTRL_TTSALIR_INT = 10;
        public const int CTRL_LANCHURAMM_INT = 11;
        public const int CTRL_LENMM_INT = 12;
        public const int CE_CAJEO_DERECHO_INT = 13;
        public const int CE_CAJEO_IZQUIERDO_INT = 14;
        public const int CE_CAJEO_CENTRAL_INT = 15;
        public const int CE_LADODERECHO_INT = 16;
        public const int CE_ANCHO_INT = 17;
        public const int CE_LADOIZQUIERDO_INT = 18;
        public const int CE_FONDO_INT = 19;
        public const int TC_CASCO_NORMAL_INT = 20;
        public const int TC_CASCO_RANGULAR_INT = 21;
        public const int CTRL_MNU_MODIFICAR_CAJEO_INT = 22;
        public const int MSJ_ERROR1_INT = 23;
        public const int MSJ_ERRORGUARDANDO_INT = 24;
        public const int MSJ_ERROR2_INT = 25;
        public const int MSJ_PILADELLAMADAS_INT = 26;
        public const int MSJ_ATENCION_INT = 27;
        public const int MSJ_CERRARVENTANA_INT = 28;
        public const int MSJ_DATOSENCASTRE_INT = 29;
        public const int CTRL_FRMMEDDIA_INT = 30;
        public const int CTRL_LTITULO_DIAG_INT = 31;
        public const int D_DIAGONAL_LI_INT = 32;
        public const int D_DIAGONAL_LD_INT = 33;
        public const int D_DIAGONAL_D_INT = 34;
        public const int D_DIAGONAL_AG_INT = 35;
        public const int CTRL_MNU_MODIFICAR_DIAGONAL_INT = 36;
        public const int MSJ_DATOSDIAGONAL_INT = 37;
        public const int MSJ_CALCULODIAGONAL_INT = 38;
        public const int MSJ_CALCULODIAGONAL_LILDBIG_INT = 39;
        public const int D_DIAGONAL_CI_INT = 40;
        public const int D_DIAGONAL_CD_INT = 41;
        public const int CE_CHAFLAN_DERECHO_INT = 42;
        public const int CE_CHAFLAN_IZQUIERDO_INT = 43;
    }
}
