/*
 * Places roof windows into roofs interactively. Initialize prepares the shared roof window
 * properties, optionally sizing them from a model file, and builds a template window as
 * cursoringObject with a RoofWindowCursor as cursor. UpdateCursor and UpdateCursor3D use both
 * fields, so Initialize must run first. UpdateCursor shows the template's opening outline or an
 * invalid cursor, depending on the insertion crease and position validity the base tool tracks.
 * TransferPoint places a positioned clone of the template into the crease's parent roof.
 */
using System.Text;
using Brivelin.CyCore.Forms.Events;
using Brivelin.CyCore;
using Brivelin.CyMath;
using Brivelin.CyAEC.Elements;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Private;
using Brivelin.CyMath.Collections;
using Brivelin.CyCore.Geometry;
using System.Windows.Forms;
using Brivelin.CyCore.Tools;
using Brivelin.CyAEC.Elements.Openings;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Collections;
using Brivelin.PlugIns.ConstructionalParts.Wall;
using Brivelin.CyAEC.Elements.Roof;
using Brivelin.PlugIns.ConstructionalParts.Roof;

namespace Brivelin.PlugIns.ConstructionalParts.Openings
{
	public class RoofWindowTool : RoofElementTool, IFileBasedTool
	{
		public RoofWindowTool(Brivelin.CyCore.Document doc, BFoil foil) : base(doc, foil, ResourceHelper.GetString("strRoofWindow"), null, ExclusiveMode.ExclusiveNone, 1)
		{
			
		}

		public void Initialize(string fileName)
		{
			// Gets the shared roof window property list and adds a default entry when it is empty,
			// so the template window always has properties.
			BasePropertiesCollList lstBasePropsWindow = Brivelin.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseRoofWindow), 0);
			if(lstBasePropsWindow.Count == 0)
			{
				lstBasePropsWindow.Add(new BaseRoofWindowProperties());
			}

			// A null or empty file name leaves the existing properties unchanged.
			if(!string.IsNullOrEmpty(fileName))
			{
				BaseRoofWindowProperties props = lstBasePropsWindow.GetTypedObject(typeof (BaseRoofWindowProperties)) as BaseRoofWindowProperties;
				if(props != null) 
				{
					props.ObjectFile = fileName;
					ISceneNode node = SceneManager.LoadSceneNode(fileName);
					if(node != null)
					{
						Vector3 meas = node.GetWorldExtends();
						// The model's world extents give the size: x becomes Width and z becomes
						// Height. If either extent is near zero, the previous size is kept.
						if(meas != null && !Util.NearZero(meas.x) && !Util.NearZero(meas.z))
						{
							props.Width = Util.Round(meas.x, 4);
							props.Height = Util.Round(meas.z, 4);
						}
					}
				}
			}

			BaseRoofWindow roofWindow = new BaseRoofWindow(document, null, null, Vector3.zeroVector, lstBasePropsWindow, true);
			// The template does not validate its crease automatically; the clone inserted in
			// TransferPoint turns this back on.
			roofWindow.AutoValidateRoofCrease = false;
			cursoringObject = roofWindow;

			roofWindow.AddToggleOffsets(toggleOffsets, Modifications.AllModifications);

			RoofWindowCursor cursorAEC = new RoofWindowCursor(this);
			cursorAEC.Cursor3D = roofWindow.GetVisualizationObject();
			cursor = cursorAEC;

			UpdateCursor();
		}

		public override double GetElementWidth()
		{
			BaseRoofWindow roofWindow = cursoringObject as BaseRoofWindow;
			if(roofWindow != null)
			{
				return roofWindow.Width;
			}
			return base.GetElementWidth ();
		}

		protected override void UpdateCursor()
		{
			RoofWindowCursor cursorAEC = cursor as RoofWindowCursor;
			if(cursorAEC == null) return;

			// There are two invalid states. Over a crease at an invalid position, the form cursor
			// becomes No; with no crease at all, it stays Default. Either way the outline lines
			// are cleared.
			if(InsertionRoofCrease == null || !ValidPosition)
			{
				cursorAEC.Lines3DClear();
				cursorAEC.TypeOfCursor = CursorStandard.CursorType.InvalidCursor;
				if(InsertionRoofCrease != null)
				{
					FormCursor = Cursors.No;
				}
				else
				{
					FormCursor = Cursors.Default;
				}

				return;
			}
			
			BaseRoofWindow pRoofWindow = cursoringObject as BaseRoofWindow;
			if(pRoofWindow == null) return;
			FormCursor = Cursors.Default;

			// The opening outline is turned about the origin, first around X by
			// RefNormalRotationXY and then around Z by RefNormalRotationZ. This order matters
			// because the two rotations do not commute.
			Poly3ExList polys = pRoofWindow.GetOpeningPolys();
			if(polys != null)
			{
				polys.Rotate(Vector3.zeroVector, Vector3.unitX, pRoofWindow.RefNormalRotationXY);
				polys.Rotate(Vector3.zeroVector, Vector3.unitZ, pRoofWindow.RefNormalRotationZ);
			}

			cursorAEC.TypeOfCursor = CursorStandard.CursorType.NormalCursor;
			cursorAEC.Lines3DClear();
			if(polys != null)
			{
				cursorAEC.Lines3DAddPolys(polys);
			}
		}

		protected override void UpdateCursor3D()
		{
			cursor.Cursor3D = cursoringObject.GetVisualizationObject();
		}

		protected override Brivelin.CyCore.Tools.Tool.Result TransferPoint(Vector3 point)
		{
			// The base call updates InsertionRoofCrease and ValidPosition, so it must run before
			// they are checked.
			base.TransferPoint(point);

			if(InsertionRoofCrease == null || !ValidPosition)
			{
				return Tool.Result.Success;
			}

			// A clone is inserted so the template stays on the cursor for further placements.
			BaseRoofWindow cursoringRoofWindow = cursoringObject.Clone() as BaseRoofWindow;
			if(cursoringRoofWindow == null)
			{
				return Tool.Result.Error;
			}
			cursoringRoofWindow.SetInsertionParent(null);
			cursoringRoofWindow.AutoValidateRoofCrease = true;

			// The parent roof is taken out of the view manager while it changes. The finally block
			// re-adds it even if insertion throws.
			document.ViewManRemove(InsertionRoofCrease.ParentRoof, true);

			try
			{
				// Only the Z rotation is applied here, after a reset, followed by the move to
				// currentPoint plus ToggleOffset.
				cursoringRoofWindow.Transformation.Reset();
				cursoringRoofWindow.Transformation.RotateZ(cursoringRoofWindow.RefNormalRotationZ);
				cursoringRoofWindow.Transformation.Move(currentPoint + ToggleOffset);
			
				InsertionRoofCrease.ParentRoof.AddChildElement(cursoringRoofWindow, false);
				document.Insert(cursoringRoofWindow, foil, undoText);
			}
			finally
			{
				document.ViewManInsert(InsertionRoofCrease.ParentRoof, true);
			}

			return Result.Success;
		}
	}
}
