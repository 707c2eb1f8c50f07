namespace DWGdirectX
{
    /// <summary>
    /// Where an MText sits on its insertion point (the DXF attachment number).
    /// </summary>
    public enum AcAttachmentPoint
    {
        acAttachmentPointTopLeft = 1,
        acAttachmentPointTopCenter = 2,
        acAttachmentPointTopRight = 3,
        acAttachmentPointMiddleLeft = 4,
        acAttachmentPointMiddleCenter = 5,
        acAttachmentPointMiddleRight = 6,
        acAttachmentPointBottomLeft = 7,
        acAttachmentPointBottomCenter = 8,
        acAttachmentPointBottomRight = 9,
    }
}
