// Stand-in for the CAD host's SDK: the enumerations and constants that the project's files use.
// Names that stand for one table or one object field share one number.
namespace KD.SDK
{
    public static class CatalogEnum
    {
        public enum TableId
        {
            // Secciones
            eTId_Files = 1, T_GROUPS = 1, table_layers = 1, TId_Chapter = 1,
            // Bloques
            eTId_Blocs = 2, Block = 2, TId_Block = 2, TABLE_ITEMS = 2,
            // Artículos
            eTId_Arts = 3, Article = 3, T_ARTICLES = 3,
            // Referencias de los artículos
            T_DOORS = 4,
            // Precios
            TUNOPRECIO = 5, TId_ElementData = 5,
            TId_Accessory = 6,
            Resources = 7,
            MODELO = 10, MODELO_FAMILIA = 11, MODELO_ACABADO = 12, MATERIAL = 12, MODELO_REFERENCIA = 13,
            TIPOACABADO = 14, PERFIL = 15, ACABADO = 16, GLOBAL = 17, FORJA = 18,
            Familias = 20, TypeIdFamilia = 20,
            FamiliasAcabados = 21, FAMILIA_ACABADO = 21,
            BLOQUE_ACABADO = 22,
            FAMILIA_TIPO_ACABADO = 23,
            TableIdEntity2d = 30,
            TableIdEntity3d = 31, T_3DENTITIES = 31,
            T_3DCODES = 32, TPRIMITIVA = 32,
            Textures = 40, T_TEXTURES = 40, table_materials = 40
        }

        public enum AutocabinetsTableIds
        {
            eFamiliasAcabados = TableId.FamiliasAcabados,
            eRelBloqueAcabado = TableId.FAMILIA_TIPO_ACABADO
        }

        public enum InfoId
        {
            CATALOG_PATH, eCId_File, nonAppFileName, CATALOG_NAME, eCId_DfLanguage, FILE_3D,
            info_temporary_directory, ObjectCatalogFileName
        }
    }

    public static class SceneEnum
    {
        public enum ObjectInfo
        {
            Reference = 1, OI_REF = 1,
            OI_REFCODE = 2, OI_CAT_REF = 2, OI_KEYREF = 2,
            OI_CODE = 3,
            BlockCode = 4, OI_BLOCKCODE = 4, OI_CAT_RI = 4,
            Width = 5, OI_DIMWIDTH_U = 5,
            Depth = 6,
            Height = 7,
            OI_LAYER = 8,
            objectCatalogName = 9,
            ObjectChapterOfParam = 10,
            ObjectToLink = 11,
            MasterCatalogPositionId = 13,
            OI_CUSTOM1 = 21, OI_CUSTOM2 = 22, OI_CUSTOM3 = 23,
            OI_CUSTOM_INFO4 = 24, OI_CST_INT8_4 = 24,
            OI_CUSTOM_INTEGER15 = 25,
            OI_CST_INT32_3 = 26,
            OI_CST_STR_7 = 27,
            OI_CUSTOM_STRING10 = 49, OI_CST_STR_9 = 49, SIObjExtra7 = 49
        }

        public enum SceneInfo
        {
            InfoBoundingVolHeight
        }

        public enum SpecialObject
        {
            objectLast = -2
        }
    }

    public static class AppliEnum
    {
        public enum Info
        {
            appliTempFolder
        }
    }

    public static class Defines
    {
        public static class MasterCatalogPositionInfo
        {
            public const int Code = 0;
        }
    }
}

namespace KD.SDK.Constants
{
    internal static class Marcador
    {
    }
}
