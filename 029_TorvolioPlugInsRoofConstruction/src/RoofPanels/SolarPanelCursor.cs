/*
 * Draws a placement preview of a solar panel at the pointer in a 3D view while a roof element tool
 * is inserting onto a roof crease. Draw3D resets the preview object's transform and scales the
 * model to the panel's property dimensions. It then rotates the model to the panel's reference
 * normal and moves it to the pointer plus the tool's toggle offset. Finally it pushes the model
 * back along that normal by the depth offset and adds it to the view.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.RoofConstruction.RoofPanels
{
	public class SolarPanelCursor : CursorStandard
	{
		// ======= construction =======

		public SolarPanelCursor(CyCore.Tools.Tool tool) : base(tool, CursorType.Standard)
		{
		}
		
		
		// ======= operations =======
		
		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			if (visuObject == null)
				return;
			
			RoofElementTool roofElementTool = tool as RoofElementTool;
			ViewMap3D viewMap3d = viewMap as ViewMap3D;
			BaseSolarPanel solarPanel = null;
			BaseSolarPanelProperties solarPanelProps = null;
			if (roofElementTool != null && roofElementTool.CursoringObject != null)
			{
				solarPanel = roofElementTool.CursoringObject as BaseSolarPanel;
				if (solarPanel != null)
					solarPanelProps = solarPanel.SolarPanelProps;
			}
			
			if (viewMap3d != null && roofElementTool != null && roofElementTool.InsertionRoofCrease != null)
			{
				// Cleared first so the relative ScaleBy, rotations and MoveBy calls below start
				// from a fresh transform.
				visuObject.TransformControl.Reset();
				// The scale is the target size divided by the model's own size per axis. For
				// example, Width 1.6 over ObjectSize.x 0.8 gives an x factor of 2.
				if (solarPanelProps != null && solarPanel.ObjectSize != null)
					visuObject.TransformControl.ScaleBy(solarPanelProps.Width / solarPanel.ObjectSize.x, 
						solarPanelProps.Height / solarPanel.ObjectSize.y, solarPanelProps.Depth / solarPanel.ObjectSize.z);
				if (solarPanel != null)
				{
					visuObject.TransformControl.RotateX(solarPanel.RefNormalRotationXY);
					visuObject.TransformControl.RotateZ(solarPanel.RefNormalRotationZ);
				}
				visuObject.TransformControl.MoveTo(point + tool.ToggleOffset);
				if (solarPanelProps != null)
				{
					// Total shift is half the depth, plus ParentDepthOffset only for OnRoof, plus
					// DepthOffset. For example, Depth 0.04 and DepthOffset 0.01 with another
					// position type gives 0.03. solarPanel is non-null here because the properties
					// came from it.
					double depthOffset = solarPanelProps.Depth * 0.5;
					if (solarPanelProps.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.OnRoof)
						depthOffset += solarPanel.ParentDepthOffset;
					depthOffset += solarPanelProps.DepthOffset;
					Vector3 moveVector = solarPanel.RefNormal * -depthOffset;
					visuObject.TransformControl.MoveBy(moveVector);
				}
				viewMap3d.AddVisuObject(visuObject);
			}
		}
	}
}
