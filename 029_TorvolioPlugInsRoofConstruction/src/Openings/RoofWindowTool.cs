/*
 * Places a roof window on a roof crease by mouse click. Initialize has to run before the tool is
 * used: it ensures the BaseRoofWindow base-properties list has an entry, optionally sizes that
 * entry from a loaded object file, and builds the cursoring object and the RoofWindowCursor that
 * previews it. UpdateCursor redraws the opening outline, or hides it when there is no crease or
 * the position is invalid. TransferPoint clones the cursoring object, positions the clone,
 * attaches it to the crease's parent roof element and inserts it into the document.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.RoofConstruction.Openings
{
	public class RoofWindowTool : RoofElementTool, IFileBasedTool
	{
		#region [Initialization]

		/// <summary>
		/// create a new roof window tool object
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="foil"></param>
		public RoofWindowTool(Document doc, BFoil foil)
			: base( doc, foil, ResourceHelper.GetString("strRoofWindow"), null, ExclusiveMode.SelectRequested, 1)
		{
			this.adjustAtObjectFlags = SnapOnObjectFlags.Openings;
		}

		/// <summary>
		/// accepts calls of <see cref="PlugInMaster" />
		/// </summary>
		/// <param name="fileName"> object file of the roof window, may be empty </param>
		public void Initialize(string fileName)
		{
			BasePropertiesCollList baseProps = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList( typeof(BaseRoofWindow) );
			// A default BaseRoofWindowProperties is added only when the list is empty. An existing
			// entry is reused and is changed in place below, so the new file and size persist in
			// the shared base properties.
			if( baseProps.Count == 0 )
				baseProps.Add( new BaseRoofWindowProperties() );

			if (!string.IsNullOrEmpty(fileName))
			{
				BaseRoofWindowProperties baseProperties = baseProps.GetTypedObject(typeof(BaseRoofWindowProperties)) as BaseRoofWindowProperties;
				if (baseProperties != null)
				{
					baseProperties.ObjectFile = fileName;

					ISceneNode node = SceneManager.LoadSceneNode(fileName);
					if (node != null)
					{
						Vector3 extends = node.GetWorldExtends();
						// Width is taken from the x extent and height from the z extent. If either
						// extent is near zero, the previous sizes stay, although ObjectFile has
						// already been switched to the new file.
						if (extends != null && !Util.NearZero(extends.x) && !Util.NearZero(extends.z))
						{
							baseProperties.Width = Util.Round(extends.x, 4);
							baseProperties.Height = Util.Round(extends.z, 4);
						}
					}
				}
			}

			BaseRoofWindow cursorObj = new BaseRoofWindow( document, null, null, Vector3.zeroVector, baseProps, true );
			// The preview object does not validate against a roof crease. The clone inserted in
			// TransferPoint turns this validation back on.
			cursorObj.AutoValidateRoofCrease = false ;
			this.cursoringObject = cursorObj;
			cursorObj.AddToggleOffsets(this.toggleOffsets, Modifications.Offsets);

            this.cursor = new RoofWindowCursor( this );
			this.cursor.Cursor3D = cursorObj.GetVisualizationObject();

			UpdateCursor(null);
		}
		#endregion


		#region [tool overrides]

		/// <summary>
		/// update depending on current cursor position corresponding graphic cursor sign 
		/// </summary>
		/// <param name="viewMap"></param>
		protected override void UpdateCursor(IViewMapGeo viewMap)
		{
			RoofWindowCursor wc = this.cursor as RoofWindowCursor;
			if (wc == null)
				return;

			// Without a crease the default pointer is shown. With a crease but an invalid position
			// the No pointer appears, matching TransferPoint, which then returns Ok without
			// inserting anything.
			if ((InsertionRoofCrease == null) || !this.ValidPosition)
			{
				wc.Lines3DClear();
				wc.TypeOfCursor = CursorStandard.CursorType.NoDraw;

				if (InsertionRoofCrease != null)
					FormCursor = Cursors.No;
				else
					FormCursor = Cursors.Default;
			}
			else
			{
				BaseRoofWindow opening = this.cursoringObject as BaseRoofWindow;
				if (opening == null)
					return;

				FormCursor = Cursors.Default;

				Poly3ExList oplist = opening.GetOpeningPolys();
				if (oplist != null)
				{
					// The outline is rotated about the origin, first around X by
					// RefNormalRotationXY and then around Z by RefNormalRotationZ. Swapping the
					// two rotations would give a different orientation.
					oplist.Rotate(Vector3.zeroVector, Vector3.unitX, opening.RefNormalRotationXY);
					oplist.Rotate(Vector3.zeroVector, Vector3.unitZ, opening.RefNormalRotationZ);
				}

				wc.TypeOfCursor = CursorStandard.CursorType.Normal;
				wc.Lines3DClear();

				if (oplist != null)
					wc.Lines3DAddPolys(oplist);
			}
		}

		protected override void UpdateCursor3D()
		{
			this.cursor.Cursor3D = this.cursoringObject.GetVisualizationObject();
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			if ((InsertionRoofCrease == null) || !ValidPosition)
				return Result.Ok;

			// View managers are re-enabled in the finally block only if this call is the one that
			// disabled them.
			bool restoreViewMans = document.DisableAllViewMans(ViewManEnableToggleFlags.Opening);
			try
			{
				BaseRoofWindow roofWindow = cursoringObject.Clone() as BaseRoofWindow;
				if (roofWindow == null)
					return Result.Error;

				// no invokation of AECElement.OnInsert is needed, since no new ElementGeometry is created...
				roofWindow.SetInsertionParent(null);
				roofWindow.AutoValidateRoofCrease = true;

				// The parent roof element's view manager is removed while the child is added and
				// is reinserted in the inner finally block, so it comes back even if the insertion
				// throws.
				document.ViewManRemove(InsertionRoofCrease.ParentRoofElement, false);
				try
				{
					// The transformation is rebuilt from scratch in three steps: reset, rotate
					// about Z, then move to the current point plus the toggle offset. Rotating
					// first keeps the rotation centred on the origin before the translation is
					// applied.
					roofWindow.Transformation.Reset();
					roofWindow.Transformation.RotateZ(roofWindow.RefNormalRotationZ);
					roofWindow.Transformation.Move( currentPoint + this.ToggleOffset );

					InsertionRoofCrease.ParentRoofElement.AddChildElement(roofWindow, false);

					document.Insert(roofWindow, InsertionRoofCrease.ParentRoofElement.Foil, undoText);
				}
				finally
				{
					document.ViewManInsert( InsertionRoofCrease.ParentRoofElement, false );
				}
			}
			catch (Exception x)
			{
				// Exceptions are logged here and not rethrown, so the method returns Ok even after
				// a failed insertion.
				Logging.Log(this, x);
			}
			finally
			{
				if (restoreViewMans)
					document.EnableAllViewMans(true);
			}

			return Result.Ok;
		}
		#endregion
	}
}
