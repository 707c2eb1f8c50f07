using System;

namespace C1Roof
{
    public partial class C1RoofStyle
    {
        /// <summary>
        /// Returns null for an index out of range.
        /// </summary>
        public C1RoofSection GetSection(int sectionIndex)
        {
            if (this.mRoofSections == null || sectionIndex < 0 || sectionIndex >= this.mRoofSections.Count)
            {
                return null;
            }
            return (C1RoofSection) this.mRoofSections[sectionIndex];
        }

        /// <summary>
        /// Releases the roof net, if there is one.
        /// </summary>
        private void ReleaseRoof()
        {
            unsafe
            {
                if (this.mpRoof != null)
                {
                    RoofCalc.CRoofNet.Release(this.mpRoof);
                    this.mpRoof = null;
                }
            }
        }
    }
}
