namespace FenviVan.MelvaTix.Elements.Beams
{
    /// <summary>
    /// One piece of a beam axis between two neighbouring cut points (sp1 at the start, sp2 at the
    /// end, in ascending lambda).
    /// </summary>
    class CutSpan
    {
        public cutPlaneInfo sp1;
        public cutPlaneInfo sp2;

        public CutSpan(cutPlaneInfo sp1, cutPlaneInfo sp2)
        {
            this.sp1 = sp1;
            this.sp2 = sp2;
        }
    }
}
