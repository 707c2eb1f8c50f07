/*
 * Extends GridField with a read-only VisualizationMaterials list. Each constructor only forwards
 * to the base class: one builds a field from size, center, spacing arrays and indices, one copies
 * another GridField, and one is for deserialization.
 */
using Brivelin.CyCore;
using Brivelin.CyCore.Elements3D;
using Brivelin.CyCore.Grids;
using Brivelin.CyCore.V3D;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.Diagram;
using Brivelin.CyVisu.Visualization;
using System.Runtime.Serialization;

namespace Brivelin.CyAEC.Elements.Grids
{
    public class AECGridField : GridField
    {
        /// <summary>
        /// Protected, so subclasses can assign it; outside code can only read it through
        /// VisualizationMaterials.
        /// </summary>
        protected MaterialList visualizationMaterials;

        public AECGridField(double width, double height, Vector3 fieldCenter, double[] distanceX, double[] distanceY, int indexX, int indexY) : base(width, height, fieldCenter, distanceX, distanceY, indexX, indexY)
        {
        }

        public AECGridField(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        /// <summary>
        /// Accepts any GridField, not only another AECGridField, so a plain grid field can be
        /// turned into this type.
        /// </summary>
        public AECGridField(GridField source) : base(source)
        {

        }

        public MaterialList VisualizationMaterials
        {
            get { return visualizationMaterials; }
        }

    }
}
