namespace TeighaX
{
    /// <summary>
    /// Arrowhead of a dimension line; acArrowDefault is the closed filled arrow.
    /// </summary>
    public enum AcDimArrowheadType
    {
        acArrowDefault = 0,
        acArrowClosedBlank = 1,
        acArrowClosed = 2,
        acArrowDot = 3,
        acArrowArchTick = 4,
        acArrowOblique = 5,
        acArrowOrigin = 6,
        acArrowOrigin2 = 7,
        acArrowDotSmall = 8,
        acArrowDotBlank = 9,
        acArrowBoxBlank = 10,
        acArrowBoxFilled = 11,
        acArrowDatumBlank = 12,
        acArrowDatumFilled = 13,
        acArrowIntegral = 14,
        acArrowNone = 15,
        acArrowUserDefined = 16,
    }
}
