using Torvolio.CyCore;
using Torvolio.CyCore.Editing;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyCore.Quantities;
using Torvolio.CySolid;
using Torvolio.CyVisu;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Resources;

namespace Torvolio.CaltaRa.Elements
{
	public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider, IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable {
	}
}
