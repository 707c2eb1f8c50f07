using System;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CaltaRa;

namespace Brivelin.PlugIns.SurfaceEditor.GridElements.Elements
{
    /// <summary>
    /// The registration part of the raster element surface properties: the usage and the constructor
    /// the plug-in registers them with. The class's own file (GridElements/Elements) is out of the build.
    /// </summary>
    [Serializable]
    public class ElementSurfaceProperties : BaseSurfaceProperties
    {
        /// <summary>
        /// Saved as an int under "usageType", so the numeric values are part of the stored format.
        /// </summary>
        public enum ElementUsage
        {
            OnElement = 0,
            InElement = 1
        }

        private readonly ElementUsage usage;
        private readonly bool ignoreOpenings;

        public ElementSurfaceProperties(Type type, int subType, ElementUsage usage, bool ignoreOpenings)
            : base(type, subType, AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial"))
        {
            this.usage = usage;
            this.ignoreOpenings = ignoreOpenings;
        }

        public ElementSurfaceProperties(ElementSurfaceProperties source)
            : base(source)
        {
            this.usage = source.usage;
            this.ignoreOpenings = source.ignoreOpenings;
        }

        public override object Clone()
        {
            return new ElementSurfaceProperties(this);
        }
    }
}
