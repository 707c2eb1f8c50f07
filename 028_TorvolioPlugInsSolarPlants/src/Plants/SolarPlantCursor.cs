/*
 * Places the 3D preview of a solar plant's PV modules under a roof tool's cursor. Each call resets
 * the visual object's transform. When the tool is over a solar plant, the object is shifted along
 * that plant's reference normal, rotated by the plant's two reference rotations and moved to the
 * cursor point. This keeps the preview aligned with the existing plant.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PlugIns.SolarPlants.Tools;

using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
	public class SolarPlantCursor : CursorStandard
	{
		public SolarPlantCursor(Torvolio.CyCore.Tools.Tool tool) : base(tool, CursorType.User)
		{
		}

		/// <summary>
		/// Create the 3D cursor.
		/// </summary>
		public override void Draw3D(IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
		{
			if (visuObject == null)
				return;

			Torvolio.CaltaRa.Elements.Roof.RoofElementTool roofTool = this.tool as Torvolio.CaltaRa.Elements.Roof.RoofElementTool;
			Torvolio.CyCore.ViewMap3D viewMap3D = viewMap as Torvolio.CyCore.ViewMap3D;

			Torvolio.CaltaRa.Elements.BaseSolarPlant cursoredSolarPlant = null;

			if ((roofTool != null) && (roofTool.CursoringObject != null))
			{	
				// check if cursor object is a solar plant
				cursoredSolarPlant = roofTool.CursoringObject as Torvolio.CaltaRa.Elements.BaseSolarPlant;
			}

			// The cursor shows the PV modules of the plant.
			Torvolio.CyMath.Vector3 offsetVec = new Torvolio.CyMath.Vector3();
			// Nothing is added unless the view is 3D and the roof tool has an insertion roof
			// crease. When the tool is not over a solar plant, the object is added with only a
			// reset transform.
			if (viewMap3D != null && roofTool != null &&
				roofTool.InsertionRoofCrease != null)
			{
				visuObject.TransformControl.Reset();

				if (cursoredSolarPlant != null)
				{
					// Holds the translation left after moving to offsetVec and applying the
					// plant's two rotations; it is added to the final position.
					Torvolio.CyMath.Vector3 cursorOffset = new Torvolio.CyMath.Vector3();
					Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPanelProperties panelProperties = cursoredSolarPlant.PanelProps;
					BaseRoofSolarPlantProperties extendedProps = cursoredSolarPlant.ExtendedProps as BaseRoofSolarPlantProperties;

					if (extendedProps != null)
					{
						extendedProps.CursorOffset = offsetVec;

						Torvolio.CaltaRa.Elements.RoofPanels.BaseRoofPanelProperties panelProps = panelProperties as Torvolio.CaltaRa.Elements.RoofPanels.BaseRoofPanelProperties;
						if(panelProps != null)
						{
							// Depth is half the panel depth plus OffsetZ, plus the parent depth
							// offset for on-roof panels, plus DepthOffset. For an on-roof panel
							// with depth 0.04, OffsetZ 0.1, parent offset 0.05 and DepthOffset 0,
							// this is 0.02 + 0.1 + 0.05 = 0.17.
							double depth = 0.5 * panelProps.Depth;
							depth += extendedProps.OffsetZ;
							if ((panelProps.PositionType) == BaseRoofPanelProperties.RoofPanelPositionType.OnRoof)
								depth += cursoredSolarPlant.ParentDepthOffset;
							depth += panelProps.DepthOffset;
							
							visuObject.TransformControl.MoveTo(offsetVec);
							visuObject.TransformControl.RotateX(cursoredSolarPlant.RefNormalRotationXY);
							visuObject.TransformControl.RotateZ(cursoredSolarPlant.RefNormalRotationZ);
							cursorOffset = visuObject.TransformControl.ExtractTranslate();

							// The reset drops the move and rotations used to find cursorOffset, so
							// only the shift along the reference normal remains before the final
							// rotations and move.
							visuObject.TransformControl.Reset();

							// offset along the reference normal
							Torvolio.CyMath.Vector3 offsetMounted = cursoredSolarPlant.RefNormal * depth;
							visuObject.TransformControl.MoveBy(offsetMounted);
						}
					}

					visuObject.TransformControl.RotateX(cursoredSolarPlant.RefNormalRotationXY);
					visuObject.TransformControl.RotateZ(cursoredSolarPlant.RefNormalRotationZ);
					visuObject.TransformControl.MoveTo(point + tool.ToggleOffset + cursorOffset);
				}

				viewMap3D.AddVisuObject(visuObject);
			}

		}
	}

}
