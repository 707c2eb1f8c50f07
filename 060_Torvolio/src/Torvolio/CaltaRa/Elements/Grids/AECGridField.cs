/*
 * Grid field subtype that adds a protected material list for visualization, exposed read-only,
 * while all three constructors pass their arguments unchanged to GridField.
 */
using Torvolio.CyVisu.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using System.Runtime.Serialization;
using Torvolio.CyCore.Grids;

namespace Torvolio.CaltaRa.Elements.Grids
{
    public class AECGridField : GridField
    {
        #region Declarations
        /// <summary>
        /// A list of materials, which can used to visualize the field.
        /// </summary>
        protected MaterialList visualizationMaterials;

        #endregion

        public AECGridField(double width, double height, Vector3 fieldCenter, double[] distanceX, double[] distanceY, int indexX, int indexY) :
            base(width, height, fieldCenter, distanceX, distanceY, indexX, indexY)
        {

        }
        /// <summary>
        /// Deserialization constructor, where only the base state is restored and the material list
        /// is not read from info.
        /// </summary>
        public AECGridField (SerializationInfo info, StreamingContext context) : base (info,context){}
        /// <summary>
        /// Builds from any GridField, so a base field can be turned into this subtype.
        /// </summary>
        public AECGridField(GridField source) : base(source) { }

        public MaterialList VisualizationMaterials { get { return this.visualizationMaterials; } }

    }
}
