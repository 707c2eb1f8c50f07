// Stand-in for the DWG/DXF COM server: a DIMENSION read from a DXF file; its style values are the drawing's dimension
// variables ($DIMTXT, $DIMASZ, $DIMBLK, $DIMDLE, $DIMEXE, $DIMEXO, $DIMSE1, $DIMSE2).
using TeighaX;

namespace TeighaXServer
{
    public abstract class AcadDimensionEntity : AcadEntityBase, IAcadDimension
    {
        internal AcadDimensionEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        /// <summary>
        /// Each style value is taken only from the drawing's header variables, with the fallbacks
        /// given here; the entity's own dimension style and per-object overrides are ignored,
        /// unlike the real server, whose dimension properties follow them.
        /// </summary>
        public double TextHeight { get { return document.HeaderDouble("$DIMTXT", 0.18); } }

        public double ArrowheadSize { get { return document.HeaderDouble("$DIMASZ", 0.18); } }

        public double DimensionLineExtend { get { return document.HeaderDouble("$DIMDLE", 0.0); } }

        public double ExtensionLineExtend { get { return document.HeaderDouble("$DIMEXE", 0.18); } }

        public double ExtensionLineOffset { get { return document.HeaderDouble("$DIMEXO", 0.0625); } }

        public bool ExtLine1Suppress { get { return document.HeaderDouble("$DIMSE1", 0.0) != 0.0; } }

        public bool ExtLine2Suppress { get { return document.HeaderDouble("$DIMSE2", 0.0) != 0.0; } }

        /// <summary>
        /// From the arrow block name; none means the closed filled arrow.
        /// </summary>
        public AcDimArrowheadType Arrowhead1Type
        {
            get
            {
                string name = document.HeaderString("$DIMBLK", string.Empty).TrimStart('_').ToUpperInvariant();
                switch (name)
                {
                case "": return AcDimArrowheadType.acArrowDefault;
                case "CLOSEDBLANK": return AcDimArrowheadType.acArrowClosedBlank;
                case "CLOSED": return AcDimArrowheadType.acArrowClosed;
                case "DOT": return AcDimArrowheadType.acArrowDot;
                case "ARCHTICK": return AcDimArrowheadType.acArrowArchTick;
                case "OBLIQUE": return AcDimArrowheadType.acArrowOblique;
                case "ORIGIN": return AcDimArrowheadType.acArrowOrigin;
                case "ORIGIN2": return AcDimArrowheadType.acArrowOrigin2;
                case "DOTSMALL": return AcDimArrowheadType.acArrowDotSmall;
                case "DOTBLANK": return AcDimArrowheadType.acArrowDotBlank;
                case "BOXBLANK": return AcDimArrowheadType.acArrowBoxBlank;
                case "BOXFILLED": return AcDimArrowheadType.acArrowBoxFilled;
                case "DATUMBLANK": return AcDimArrowheadType.acArrowDatumBlank;
                case "DATUMFILLED": return AcDimArrowheadType.acArrowDatumFilled;
                case "INTEGRAL": return AcDimArrowheadType.acArrowIntegral;
                case "NONE": return AcDimArrowheadType.acArrowNone;
                default: return AcDimArrowheadType.acArrowUserDefined;
                }
            }
        }
    }
}
