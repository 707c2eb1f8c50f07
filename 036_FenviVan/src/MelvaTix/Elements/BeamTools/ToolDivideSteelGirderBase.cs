/*
 * Drives placing steel girders one click at a time: the first click fixes a reference plane, the
 * second picks a snapped edge that sets the plumb direction, and later clicks store P1, P2 and,
 * without roof surfaces, P3 before running beams are placed and inserted. TransferPoint advances
 * the shared clickStep counter and switches the 3D cursor flags for each step, and
 * SetStatusbarText reads the same counter to prompt for the next input. InsertSteels builds a beam
 * area through a dialog and attaches it under the parent element or its roof crease.
 */
using System;
using System.Text;

using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore.Guides;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore.UndoRedo;

using Torvolio.CaltaRa.Elements;

using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;

using FenviVan.MelvaTix.Tools;
using Torvolio.CyCore.Tools;


namespace FenviVan.MelvaTix.Elements.BeamTools
{
	public class ToolDivideSteelGirderBase : ToolDivideBase
	{
		public ToolDivideSteelGirderBase(Torvolio.CyCore.Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
		}

		/// <summary>
		/// clickStep is incremented at the start of TransferPoint, so after the first click it
		/// reads 1 and the bar asks for the edge; at 5 no branch matches and the base text stays.
		/// </summary>
		public override void SetStatusbarText()
		{
			base.SetStatusbarText();
			if (this.clickStep == 0)
			{
				Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strEnterPlane");
			}
			else if (this.clickStep == 1)
			{
				Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBeamEnterEdge");
			}
			else if (this.clickStep == 2)
			{
				Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBeamAreaPoint1");
			}
			else if (this.clickStep == 3)
			{
				Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBeamAreaPoint2");
			}
			else if (this.clickStep == 4)
			{
				Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBeamAreaPoint3");
			}
		}

		protected bool InsertSteels()
		{
			// Combines the tool's local matrix with the reference plane matrix into the placement
			// used for the new beam area.
			Matrix34 mBeamMatrix = this.mLocalMat * referencePlaneMatrix;

			# region Creating the steels
			BaseBeamArea baseBeamArea = new BaseBeamArea(this.Document, mClonedDivideProps, mBeamMatrix);

			baseBeamArea.multiTool3D = this;

			// Nothing is added to the document unless the dialog returns OK.
			if (baseBeamArea.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				AECElement parent = this.mAecParent;
				if (parent != null)
				{
					if (this.mCyRoofSurfaceList != null)
					{
						// When roof surfaces are in use and the parent sits inside a roof crease,
						// the area goes under the crease instead; clearing parent stops it being
						// added a second time below.
						FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease basCrease = parent.FindParent(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease)) as FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease;
						if (basCrease != null)
						{
							basCrease.AddChildElement(baseBeamArea, false);
							parent = null;
						}
					}

					if (parent != null)
					{
						parent.AddChildElement(baseBeamArea, false);
					}
				}

				// Geometry is built before the beams are read, and every beam is attached to the
				// area before the undo entry and the tree insertion.
				baseBeamArea.ConstructSolidGeometry();

				foreach (var beam in baseBeamArea.GetBeams())
				{
					AECElement element = (AECElement)beam;
					baseBeamArea.AddChildElement(element, false);
				}

				baseBeamArea.AddUndoEntry(Torvolio.CyCore.Document.UndoMode.Undo, UndoManager.UndoType.Undo);

				baseBeamArea.InsertTreeToDocument(Torvolio.CaltaRa.Elements.TreeArgs.defaultTreeArgs, foil, true);
			}
			#endregion
			return false;
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			try
			{
				this.clickStep++;

				#region Reference Plane

				// While no reference plane exists, this click becomes the plane and the counter is
				// forced back to 1, whatever value it had reached.
				base.TransferPoint(point);
				if (this.Referenceplane == null)
				{
					this.clickStep = 1;
					this.SetReferencePlane(point);

					this.Poly.Points.Clear();

					MultiCursor3D.cursorFlags = 0;
					MultiCursor3D.cursorFlags = CursorMulti3DFlags.edgeUnderCursor;
				}
				#endregion

				#region Reference Edge
				else if (this.clickStep == 2)
				{
					Line3 edge = this.GetSnapEdge();
					if (edge != null)
					{
						this.SetPlumbDirection();

						this.refEdge = edge.Clone() as Line3;

						MultiCursor3D.cursorFlags = 0;
						MultiCursor3D.cursorFlags = CursorMulti3DFlags.crosswire | CursorMulti3DFlags.edgeAndPlumbEdge;
					}
					else
					{
						// Without a snapped edge the step is rolled back, so the next click asks
						// for the edge again.
						this.clickStep = 1;
					}
				}
				#endregion

				#region Beam Area P1
				else if (this.clickStep == 3)
				{
					this.P1 = new Vector3(this.targetPoint);

					MultiCursor3D.cursorFlags = 0;
					MultiCursor3D.cursorFlags = CursorMulti3DFlags.beam | CursorMulti3DFlags.crosswire | CursorMulti3DFlags.beamWireframe;
				}
				#endregion

				#region Beam Area P2
				else if (this.clickStep == 4)
				{
					this.P2 = new Vector3(this.targetPoint);

					MultiCursor3D.cursorFlags = 0;
					MultiCursor3D.cursorFlags = CursorMulti3DFlags.beam | CursorMulti3DFlags.crosswire | CursorMulti3DFlags.beamWireframe;

					// With roof surfaces the area is closed by two points and P3 is passed as
					// null; the tool resets here whether or not placement succeeded.
					if (this.mCyRoofSurfaceList != null && mCyRoofSurfaceList.Count > 0)
					{
						if (this.PlaceRunningBeams(P1, P2, null))
							this.InsertBeams();

						this.ResetTool();
					}
				}
				#endregion

				#region Beam Area P3
				else if (this.clickStep == 5)
				{
					this.P3 = new Vector3(this.targetPoint);

					if (this.PlaceRunningBeams(P1, P2, P3))
						this.InsertBeams();

					this.ResetTool();
				}
				#endregion

				return Tool.Result.success;
			}
			catch (Exception ex)
			{
				// Only the stack trace is logged, and the click reports an error instead of
				// throwing.
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}

			return Tool.Result.error;
		}
	}
}
