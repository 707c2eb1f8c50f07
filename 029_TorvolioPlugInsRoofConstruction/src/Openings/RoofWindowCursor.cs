/*
 * Draws a roof window preview in 3D views by fitting one visualization object to the tool's
 * cursoring roof window. It draws only when a visualization object exists, the view is a 3D view
 * and the tool has an insertion roof crease. The transform is then reset and built in a fixed
 * order: scale, rotate about X, rotate about Z, move. Finally the object is added to the view.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.RoofConstruction.Openings
{
	/// <summary>
	/// General roof window specific cursor class.
	/// </summary>
	public class RoofWindowCursor : CursorStandard
	{
		/// <summary>
		/// Starts with the "not possible" cursor type.
		/// </summary>
		public RoofWindowCursor(Tool Tool) : base(Tool, CursorType.eNotPossible)
		{
		}
	
        /// <summary>
		/// Draw cursor in 3D-Views
		/// </summary>
		/// <param name="viewMap">Visualization object of the cursor</param>
		/// <param name="point">Position point of the cursor in the world coordinates</param>
		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
		    if (visuObject == null)
			{
				return;
			}
			
			var roofElementTool = tool as RoofElementTool;
			var viewMap3D = viewMap as ViewMap3D;
			BaseRoofWindow roofWindow = null;
			BaseRoofWindowProperties props = null;
			if (roofElementTool.CursoringObject != null)
			{
			    roofWindow = roofElementTool.CursoringObject as BaseRoofWindow;
			    if (roofWindow != null)
			    {
			        props = roofWindow.RoofWindowProps;
			    }
			}
			
			if (viewMap3D != null && roofElementTool.InsertionRoofCrease != null)
			{
				// apply current transformation
				visuObject.TransformControl.Reset();
				
				// Scales the model's own extents to the entered size. For example, a model 0.5
				// wide shown for a 1.0 wide window is scaled by 2 in x. The y axis stays at 1, and
				// z is the height divided by the model's z extent.
				if (props != null && roofWindow.ObjectSize != null)
				{
				    visuObject.TransformControl.ScaleBy(props.Width / roofWindow.ObjectSize.x, 1.0, 
                        props.Height / roofWindow.ObjectSize.z);
				}
				
				if (roofWindow != null)
				{
                    // The rotations come after the scale, so the scale acts on the unrotated model
                    // axes. They come before the move, so they turn about the local origin.
                    visuObject.TransformControl.RotateX(roofWindow.RefNormalRotationXY);
                    visuObject.TransformControl.RotateZ(roofWindow.RefNormalRotationZ);
				}
				
				// Shifts the preview from the picked point by the tool's current toggle offset.
				visuObject.TransformControl.MoveTo(point + tool.ToggleOffset);

				viewMap3D.AddVisuObject(visuObject);
			}
		}
	}
}
