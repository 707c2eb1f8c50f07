using Torvolio.CyCore;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Quantities;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;

namespace Torvolio.CaltaRa.Elements
{
	public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider, IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable
	{
		/// <summary>
		/// Sets up the wall's own materials before the wall is built: the top, bottom and lateral
		/// materials (indices 0 to 2, read by the constructors right after) are created when the
		/// properties lack them, and every material after them (the inner segment materials) gets
		/// its own texture transform, a copy of the last one, as CreateMaterialCopyWithNewMaterialIndex
		/// adds one, since the transforms are looked up by material index.
		/// </summary>
		private void SetUpPostWallMaterials()
		{
			BaseWallProperties wallProps = Props;
			if(wallProps == null)
				return;

			if(wallProps.Materials.Count < 3)
				wallProps.CreateDefaultMaterials();

			Transform3DList transforms = wallProps.TextureTransformList;
			while(transforms.Count > 0 && transforms.Count < wallProps.Materials.Count)
				transforms.Add(new Transform3D(transforms[transforms.Count - 1]));
		}

		/// <summary>
		/// Takes the wall values that follow from its layer layout. A wall built from layers (a layout
		/// whose layers have a width) is as thick as its layers together, and when it uses the layout
		/// bearing, its bearing depth is that of the load-bearing layers (when they have one). A basic
		/// wall (no layout or no layers) keeps its own thickness and bearing depth.
		/// </summary>
		private void CalcWallLayerProps()
		{
			BaseWallProperties wallProps = Props;
			BaseLayoutProperties layoutProps = LayoutProps;
			if(wallProps == null || layoutProps == null || layoutProps.Layers.Count == 0)
				return;

			double thickness = layoutProps.Thickness;
			if(thickness > 0)
				wallProps.Thickness = thickness;

			double bearingDepth = layoutProps.BearingDepth;
			if(wallProps.UseLayoutBearing && !Util.NearZero(bearingDepth))
				wallProps.BearingDepth = bearingDepth;
		}

		public void SetPanelingThickness() {
			
			foreach (Wall.WallSegment segment in wallSides[0].Segments) {
				if (!segment.IsInside) {
					segment.PanelingThickness = (double)Props.PanelingThickness[0];
				}
			}
			foreach (Wall.WallSegment segment in wallSides[2].Segments) {
				if (!segment.IsInside) {
					segment.PanelingThickness = (double)Props.PanelingThickness[0];
				}
			}
			
			// Entry 0 of PanelingThickness is for outer segments. Inside segments take entries 1
			// and up, main side first and then the opposite side. Missing entries copy the
			// previous one, and the list is trimmed to exactly pointer entries. For example, 3
			// inside segments leave 4 entries.
			int pointer = 1;
			for (int i = 0; i < 4; i += 2) {
				foreach (Wall.WallSegment segment in wallSides[i].Segments) {
					if (segment.IsInside) {
						if (Props.PanelingThickness.Count == pointer) {
							Props.PanelingThickness.Add(Props.PanelingThickness[pointer - 1]);
						}
						segment.PanelingThickness = (double)Props.PanelingThickness[pointer];
						++pointer;
					}
				}
			}
			while (Props.PanelingThickness.Count > pointer) {
				Props.PanelingThickness.RemoveAt(Props.PanelingThickness.Count -1);
			}
		}
	}
}
