using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using System.Collections.Generic;
using Torvolio.CyGUI;
using Application = Torvolio.CyCore.Application;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Tool for holes in walls
	/// </summary>
	public class HoleWallTool : WallElementTool
	{
		/// <summary>
		/// Val. Constructor
		/// </summary>
		public HoleWallTool(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode, 1, InsertionDirection.BothSides)
		{
			// Clearing a single selection that shows measure lines removes their clones before the
			// cursor object is built.
			if (document.SelectedObjects.Count == 1 && document.SelectedObjects[0] is IShowMeasureLinesProvider)
			{
				document.SelectObjects(null , true);//required for disappearing measure lines clones!
			}
			// Looked up with 0 as the hole type index; if nothing is registered a wall default is
			// added.
			BasePropertiesCollList pcl = Application.BaseProps.FindBasePropertiesList(typeof(BaseHole), 0);
			if (pcl.Count == 0)
			{
				pcl.Add(new BaseHoleProperties(HoleType.Wall));
			}
			// The cursor hole has no parent yet; it is cloned for each insertion.
			this.cursoringObject = new CaltaRa.Elements.BaseHole(doc, null, (CaltaRa.Elements.BaseOpeningElementContour)null, null, Vector3.zeroVector, pcl, HoleType.Wall, true);
			UpdateToggleOffsets();
			HoleCursor windowCursor = new HoleCursor(this);
			windowCursor.Cursor3D = SceneManager.CreateGroupNode();
			windowCursor.Cursor3D.AddChild((this.cursoringObject as BaseHole).OpeningSolid.VisualizationObject(null));
			if (arrowObject != null)
			{
				windowCursor.Cursor3D.AddChild(arrowObject);
			}
			this.cursor = windowCursor;
		}
		/// <summary>
		/// Returns the Width of the cursing object. Can be used by cursor class'es [e.g. WindowCursor]
		/// </summary>
		public override double ElementWidth
		{
			get
			{
				BaseHole hole = this.cursoringObject as BaseHole;
				if (hole != null)
				{
					return hole.Width;
				}
				else
				{
					return base.ElementWidth;
				}
			}
			set
			{
				BaseHole hole = this.cursoringObject as BaseHole;
				if (hole != null)
				{
					hole.Width = value;
				}
			}
		}
		/// <summary>
		/// Get levels of tool's BaseHole element
		/// </summary>
		public override double GetInsertionLevel()
		{
			BaseHole hole = this.cursoringObject as BaseHole;
			if (hole != null)
			{
				// Insertion level is the hole's vertical center: plane z plus level plus half the
				// height, e.g. 0 + 0.9 + 0.5 * 1.2 = 1.5.
				return this.foil.WorkingPlane.PlanePoint.z + hole.Level + 0.5 * hole.Height;
			}
			else
			{
				return base.GetInsertionLevel();
			}
		}

		/// <summary>
		/// Draw visible lines of window, and set form cursors acording to insertion wall
		/// </summary>
		protected override void UpdateCursor()
		{
			HoleCursor windowCursor = cursor as HoleCursor;
			if (windowCursor == null)
			{
				return;
			}

			// Over nothing a normal pointer is shown; over a wall at an invalid position, the "No"
			// pointer.
			if (this.InsertionWall == null || !this.ValidPosition)
			{
				windowCursor.Lines3DClear();
				windowCursor.TypeOfCursor = Torvolio.CyCore.Cursors.CursorStandard.CursorType.NotAllowedCursor;
				if (this.InsertionWall != null)
				{
					this.FormCursor = System.Windows.Forms.Cursors.No;
				}
				else
				{
					this.FormCursor = System.Windows.Forms.Cursors.Default;
				}

				return;
			}
			//Standard Line2D visualization
			BaseHole hole = this.cursoringObject as BaseHole;
			if (hole == null)
			{
				return;
			}
			this.FormCursor = System.Windows.Forms.Cursors.Default;
			Poly3ExList solidLines3D = hole.GetOpeningPolys();
			if (solidLines3D != null && arrowEdges != null)
			{
				//clone to avoid exception from while-iteration
				solidLines3D.AddRange(arrowEdges.Copy());
			}
			if (solidLines3D != null)
			{
				// Outlines are rotated to the hole's normal so the cursor matches the inserted
				// hole.
				solidLines3D.Rotate(CyMath.Vector3.zeroVector, CyMath.Vector3.unitZ, hole.RefNormalRotationZ);
			}
			windowCursor.TypeOfCursor = Torvolio.CyCore.Cursors.CursorStandard.CursorType.AutomaticCursorTransformation;
			windowCursor.Lines3DClear();
			if (solidLines3D != null)
			{
				windowCursor.Lines3DAddPolys(solidLines3D);
			}
		}

		/// <summary>
		/// Cursor BaseHole visualization update.
		/// </summary>
		protected override void UpdateCursor3D()
		{
			BaseOpening hole = this.cursoringObject as BaseOpening;
			if (hole == null)
			{
				return;
			}
			//Cursor3D-Node build
			cursor.Cursor3D = SceneManager.CreateGroupNode();
			cursor.Cursor3D.AddChild(hole.OpeningSolid.VisualizationObject(null));
			if (arrowObject != null)
			{
				cursor.Cursor3D.AddChild(arrowObject);
			}
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			//base transformation incl. detection of insertion wall
			base.TransferPoint(point);
			if (this.InsertionWall == null || !this.ValidPosition)
			{
				return Tool.Result.Finished;
			}
			bool viewManich = document.DisableAllViewMans(ViewManEnableToggleFlags.None | ViewManEnableToggleFlags.KeepViewManFromErasing);
			try
			{
				// A clone is inserted so the cursor object stays reusable for the next hole.
				BaseHole hole = this.cursoringObject.Clone() as BaseHole;
				if (hole == null)
				{
					return Tool.Result.NotAppropriateTarget;
				}
				hole.SetInsertionParent(null);
				// erase insertion parent from screen
				document.ViewManRemove(this.InsertionWall, false);
				//TransformBaseHole;
				hole.Transformation.Reset();
				hole.Transformation.RotateZ(hole.RefNormalRotationZ);
				hole.Transformation.Move(this.currentPoint + this.ToggleOffset);
				// The clone's opening solid is the cursor's, built at the origin: it is built again at the
				// hole's place before the wall cuts it.
				hole.ConstructSolidGeometry();
				document.Insert(hole, this.foil, this.undoText); // insert base attribute to parent as child
				this.InsertionWall.AddChildElement(hole, false);
				// show wall on the screen again
				document.ViewManInsert(this.InsertionWall, false);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			finally
			{
				if (viewManich)
				{
					document.EnableAllViewMans(true);
				}
			}
			return Torvolio.CyCore.Tools.Tool.Result.Finished;
		}
	}
}
