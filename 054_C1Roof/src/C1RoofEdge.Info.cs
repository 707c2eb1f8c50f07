namespace C1Roof
{
    public partial class C1RoofEdge
    {
        /// <summary>
        /// The information on the surface edge that starts at this point (kept in Tag).
        /// </summary>
        public C1RoofEdgeInfo Info
        {
            get { return this.Tag as C1RoofEdgeInfo; }
            set { this.Tag = value; }
        }
    }
}
