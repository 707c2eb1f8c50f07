/*
 * Defines the four-character codes that tag chunks in the Torvolio file formats, plus one check,
 * IsValidChunkID, that tells whether a given code is among the recognized ones. The codes are
 * public static FourCC fields built from four-character strings. The check compares its argument
 * against a fixed subset of those fields with the FourCC == operator and returns true on the first
 * match. Several declared codes are outside that subset, so the check reports them as
 * unrecognized.
 */
namespace Torvolio.PrilaZo.IO
{
    public sealed class TorvolioChunkIDs
    {
        /// <summary>
        /// Private and empty so no instance can be created; every member is static.
        /// </summary>
        private TorvolioChunkIDs()
        {
        }

        /// <summary>
        /// The fields are read each time this runs, so assigning a different FourCC to one of them
        /// changes what this method accepts. The order of the checks never changes the result,
        /// because any match returns true at once.
        /// </summary>
        public static bool IsValidChunkID(FourCC id)
        {
            // The first nine checks cover the fields whose names end in FILEHEAD, apart from
            // CYO_FILEHEAD, which is tested together with OBJECTGROUP further down.
            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_MAT_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_CYP_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_CVP_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_CYS_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_UMDB_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_IMDB_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_PATH_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_MAHA_FILEHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_CONTAINER)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_DOC)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_BFOIL)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_BGROUP)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_BASEOBJECT)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_BASEPROPS)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_IMAGEDB)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_USERMATERIAL)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_GEOHEAD)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_GEODATA)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_LIGHT)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_ANIMATION)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_COMMENT)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_USERDATA)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_FILETAIL)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_2DVIEW)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_SNAPPOINTS)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_PDF)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_OPENING)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_OPENING_ELEMENT)
            {
                return true;
            }

            // CYO_FILEHEAD and OBJECTGROUP are both constructed from the string CYGG, so they
            // share one condition.
            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_CYO_FILEHEAD || id == TorvolioChunkIDs.CYG_CHUNK_ID_OBJECTGROUP)
            {
                return true;
            }

            if (id == TorvolioChunkIDs.CYG_CHUNK_ID_BSUBFOIL)
            {
                return true;
            }

            // Reached when nothing matched, which includes the declared ImCa, RoPa, SyOb, OpCo,
            // BaAr and RaSe codes.
            return false;
        }

        /// <summary>
        /// Every string below has exactly four characters. "Doc " and "Pdf " carry a trailing space
        /// that pads them to that length.
        /// </summary>
        public static FourCC CYG_CHUNK_ID_FILEHEAD = new FourCC("CYGO");
        public static FourCC CYG_CHUNK_ID_MAT_FILEHEAD = new FourCC("CYGM");
        public static FourCC CYG_CHUNK_ID_CYP_FILEHEAD = new FourCC("CYGP");
        public static FourCC CYG_CHUNK_ID_CVP_FILEHEAD = new FourCC("CVPF");
        public static FourCC CYG_CHUNK_ID_CYS_FILEHEAD = new FourCC("CYGS");
        /// <summary>
        /// Built from the same string, CYGG, as CYG_CHUNK_ID_OBJECTGROUP.
        /// </summary>
        public static FourCC CYG_CHUNK_ID_CYO_FILEHEAD = new FourCC("CYGG");
        public static FourCC CYG_CHUNK_ID_UMDB_FILEHEAD = new FourCC("UMDB");
        public static FourCC CYG_CHUNK_ID_IMDB_FILEHEAD = new FourCC("IDBF");
        public static FourCC CYG_CHUNK_ID_PATH_FILEHEAD = new FourCC("PATH");
        public static FourCC CYG_CHUNK_ID_CONTAINER = new FourCC("CONT");
        public static FourCC CYG_CHUNK_ID_MAHA_FILEHEAD = new FourCC("MAHA");
        public static FourCC CYG_CHUNK_ID_DOC = new FourCC("Doc ");
        public static FourCC CYG_CHUNK_ID_BFOIL = new FourCC("BFol");
        public static FourCC CYG_CHUNK_ID_BGROUP = new FourCC("BGrp");
        public static FourCC CYG_CHUNK_ID_BASEOBJECT = new FourCC("BObj");
        public static FourCC CYG_CHUNK_ID_BASEPROPS = new FourCC("BPrp");
        /// <summary>
        /// Not among the codes IsValidChunkID tests, so that method returns false for ImCa.
        /// </summary>
        public static FourCC CYG_CHUNK_ID_IMAGECACHE = new FourCC("ImCa");
        public static FourCC CYG_CHUNK_ID_BSUBFOIL = new FourCC("BSFo");
        public static FourCC CYG_CHUNK_ID_IMAGEDB = new FourCC("IMDB");
        public static FourCC CYG_CHUNK_ID_USERMATERIAL = new FourCC("UMat");
        public static FourCC CYG_CHUNK_ID_GEOHEAD = new FourCC("GeHe");
        public static FourCC CYG_CHUNK_ID_GEODATA = new FourCC("GeDa");
        public static FourCC CYG_CHUNK_ID_LIGHT = new FourCC("Lite");
        public static FourCC CYG_CHUNK_ID_MATERIAL = new FourCC("CMat");
        public static FourCC CYG_CHUNK_ID_TEXTURE = new FourCC("CTex");
        public static FourCC CYG_CHUNK_ID_ANIMATION = new FourCC("Anim");
        public static FourCC CYG_CHUNK_ID_STRINGS = new FourCC("Stri");
        public static FourCC CYG_CHUNK_ID_COMMENT = new FourCC("Comm");
        public static FourCC CYG_CHUNK_ID_USERDATA = new FourCC("User");
        public static FourCC CYG_CHUNK_ID_FILETAIL = new FourCC("FiTa");
        public static FourCC CYG_CHUNK_ID_2DVIEW = new FourCC("2DXF");
        public static FourCC CYG_CHUNK_ID_PREVIEW = new FourCC("PrVi");
        public static FourCC CYG_CHUNK_ID_SNAPPOINTS = new FourCC("SnPt");
        public static FourCC CYG_CHUNK_ID_SYMBOL = new FourCC("CSym");
        /// <summary>
        /// Shares the string CYGG with CYG_CHUNK_ID_CYO_FILEHEAD, and IsValidChunkID tests the two
        /// in one condition.
        /// </summary>
        public static FourCC CYG_CHUNK_ID_OBJECTGROUP = new FourCC("CYGG");
        public static FourCC CYG_CHUNK_ID_PDF = new FourCC("Pdf ");
        public static FourCC CYG_CHUNK_ID_INFO = new FourCC("Info");
        public static FourCC CYG_CHUNK_ID_OPENING = new FourCC("Open");
        public static FourCC CYG_CHUNK_ID_OPENING_ELEMENT = new FourCC("OpEl");
        /// <summary>
        /// This code and the four after it are not tested by IsValidChunkID, so it returns false
        /// for each of them.
        /// </summary>
        public static FourCC CYG_CHUNK_ID_ROOF_PANEL = new FourCC("RoPa");
        public static FourCC CYG_CHUNK_ID_SYSTEM_OBJECT = new FourCC("SyOb");
        public static FourCC CYG_CHUNK_ID_OPENING_CONSTRUCTION = new FourCC("OpCo");
        public static FourCC CYG_CHUNK_ID_BAR_ARRANGEMENT = new FourCC("BaAr");
        public static FourCC CYG_CHUNK_ID_RAILING_SEGMENT = new FourCC("RaSe");
    }
}
