namespace Brivelin.PlugIns.PsiTherm.Elements.Boundarys
{
    /// <summary>
    /// One temperature correction factor Fx of the DIN 4108 table 5: Id 0 stands for a constant,
    /// Id -1 for a user defined factor, any other Id for the listed factor Fx.
    /// </summary>
    public class BoundaryFxEntry
    {
        public BoundaryFxEntry(int id, int comboIndex, double fx, string shortName, string longName)
        {
            Id = id;
            ComboIndex = comboIndex;
            Fx = fx;
            ShortName = shortName;
            LongName = longName;
        }

        public int Id { get; private set; }

        /// <summary>
        /// Position of the entry in the selection box.
        /// </summary>
        public int ComboIndex { get; private set; }

        public double Fx { get; private set; }

        public string ShortName { get; private set; }

        public string LongName { get; private set; }
    }
}
