/*
 * Drags the resize knots of the selected objects by one translation vector and applies the result
 * to the document as a single resize. The translation is set when a point is transferred, which
 * happens on mouse up when finishOnMouseUp is set. Each drag entry is then turned into old and new
 * Poly3 coordinates by dragBaseObject, and all of them go to Document.ResizeObjects together while
 * view updates are held back. The same translation feeds the status bar and GetCurrentPoint, which
 * offsets a modification's MutationOrigin by it. GetWorldSnapRadius turns the user's pixel snap
 * radius into a world length for the current view.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools.MultiSelection;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Tools
{
	public class ToolDragging : Tool
	{
		protected ViewMapGeo.DragInformationList dragInfoList;
		protected readonly bool withReferencePoint;
        /// <summary>
        /// Drag offset read by dragBaseObject, SetStatusbarText and GetCurrentPoint; it is
        /// readonly, so it is updated in place with CopyValuesFrom.
        /// </summary>
        protected readonly Vector3 translation = new Vector3();
		private readonly bool finishOnMouseUp;
        private Vector3 startPoint = null;

		public ToolDragging(Document doc, BFoil foil, ViewMapGeo.DragInformationList dragInfo, bool withReferencePoint, bool showOptionsControl, bool finishOnMouseUp)
			: base(doc, foil, null, null, Tool.ExclusiveMode.Exclusive)
		{
			this.dragInfoList = dragInfo.Clone() as ViewMapGeo.DragInformationList;
			this.restrictToWorkingPlane = false;
			this.finishOnMouseUp = finishOnMouseUp;
			this.withReferencePoint = withReferencePoint;

            if (startPoint != null)
                currentPoint.CopyValuesFrom(startPoint);

			cursor = new CursorDragging(this, this.dragInfoList as ViewMapGeo.DragInformationList);
        }

		public override Result Finish(bool aborted)
		{
            Result result = base.Finish(aborted);

            if(!aborted)
            {
                if(result == Result.Done)
                {
                    dragAndRotateObjects();
                }
            }

            return result;
        }
		
		public override Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
		{
			// With finishOnMouseUp set, releasing the mouse transfers the current point at once,
			// so the drag ends on release.
			if (this.finishOnMouseUp)
			{
				return this.TransferPoint(this.currentPoint);
			}
			else return base.OnMouseUp (sender, e, viewMap, contextMenu);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			// The base result is not used; this override returns Done on every path.
			base.TransferPoint (point);

			// An empty drag list ends the tool without touching the document or the translation.
			if (this.dragInfoList.Count < 1)
				return Result.Done;

			this.translation.CopyValuesFrom(point);
			this.dragAndRotateObjects();
			return Result.Done;
        }

		/// <summary>
		/// Calculate the new coordinates of a dragged BaseObject.
		/// </summary>
		internal bool dragBaseObject(ViewMapGeo.DragInformation di, ref Poly3 oldCoords, ref Poly3 newCoords)
		{
			IResizableObject resizedBaseObject = di.SelectedBaseObject as IResizableObject;

			if (resizedBaseObject == null)
				return false;

			IGeo3D resizeData = resizedBaseObject.ResizeData;

			if (resizeData == null)
				return false;

			if (!(resizeData is Poly3))			// no resizable knots on shape
				return false;

			newCoords = null;
			// oldCoords is a new Poly3 built from the resize data; the drag entry fills newCoords
			// from it and the translation.
			oldCoords = new Poly3(resizeData as Poly3);
			bool b = di.GetPolyFromDragInformation(oldCoords, this.translation, ref newCoords);

			// Success is judged only by whether newCoords was produced, not by the bool that
			// GetPolyFromDragInformation returns.
			return ((newCoords != null));
		}

		/// <summary>
		/// Resize the selected objects.
		/// </summary>
        private void dragAndRotateObjects()
		{	if (document.DocUndoManager.CurrentEntry != null)	// document has just been reset -> tool was aborted
				return;						

			// Updates are accumulated while resizing; the finally block re-enables the view
			// managers only when this call returned true.
			bool isEnabled = this.document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
			{
				BaseObjectCollList baseObjectList = new BaseObjectCollList();
				List<BaseObjectEventDataResized> resizeData = new List<BaseObjectEventDataResized>();

				foreach (ViewMapGeo.DragInformation di in this.dragInfoList)
				{
				    Poly3 oldCoords = null;
				    Poly3 newCoords = null;

				    if (this.dragBaseObject(di, ref oldCoords, ref newCoords))
				    {
				        // Each object and its resize data are added together, so index i of both
				        // lists refers to the same object.
				        int posDot = baseObjectList.Add(di.SelectedBaseObject);
				        resizeData.Add(new BaseObjectEventDataResized(oldCoords, newCoords));
                    }
				}

				// Called even when no entry could be resized, in which case both lists are empty.
				document.ResizeObjects (baseObjectList, resizeData, true);
			}
			finally
			{
				//----------Exit part of function always executed-------------
				if (isEnabled)
					this.document.EnableAllViewMans(true);
			}
		}

        /// <summary>
		/// Set the info text for the transform operation.
		/// </summary>
		public override void SetStatusbarText()
		{
			try
			{
                // Rounds each translation component and the length to two decimals; for example,
                // (1.234, 0, 0) shows 1.23 for x and 1.23 for the length. Any exception leaves the
                // status bar text unchanged.
                Application.StatusbarText = string.Format(A.PP.L(36759),
                    ResourceHelper.GetString(A.PP.L(36884)),
                    Util.Round(this.translation.x, 2), Util.Round(this.translation.y, 2), Util.Round(this.translation.z, 2),
                    ResourceHelper.GetString(A.PP.L(36929)),
                    Util.Round(this.translation.Length, 2));
			}
			catch {}
		}

		/// <summary>
		/// Get the WC - radius of a point to be used as snap radius to snap points. We use a fixed pixel radius defined by the user.
		/// </summary>
		public double GetWorldSnapRadius()
		{	try
			{
				// The snap radius is in pixels; 0 is returned when the view map is neither 3D nor
				// a ViewMapGeo, or when an exception is logged.
				int snapRadius = Application.Settings.Snap.SnapRadius;
				double snapRadiusWC = 0;

				ViewMapGeo vMapPerspective = this.CurrentViewMap as ViewMapGeo;

				if (this.CurrentViewMap is ViewMap3D)
				{
					Point ptDC = this.CurrentViewMap.WCtoDC(this.currentPoint);					// Transform the actual point to DC
					Point ptDCnew = new Point(ptDC.X + snapRadius, ptDC.Y);				// Move the point in X by the snap radius in pixel
					Ray rayInWC = vMapPerspective.GetViewRay(ptDC);			// Get the ViewRay for the actual point
					Ray rayInWCNew = vMapPerspective.GetViewRay(ptDCnew);	// Get the ViewRay for the new point

					double parameter = 0;

					// The current point is dropped onto the first view ray, and that foot point
					// onto the shifted ray. The gap between them is the world length of snapRadius
					// pixels at the point's depth, with a floor of 0.0005.
					Vector3 ptWC = Vector3.PlumbPoint(this.currentPoint, rayInWC.origin, rayInWC.origin + rayInWC.direction, ref parameter);
					Vector3 ptWCnew = Vector3.PlumbPoint(ptWC, rayInWCNew.origin, rayInWCNew.origin + rayInWCNew.direction, ref parameter);

					if (ptWCnew != null)
					{
						snapRadiusWC = Util.Max(0.0005, ptWC.GetDistanceTo(ptWCnew));
					}
				}
				else if(vMapPerspective != null)
				{
					Vector3 ptWC   = vMapPerspective.DCtoWC(new Point(0, 0));				// Transform an X-movement of the size of the snap radius
					Vector3 ptWCNew = vMapPerspective.DCtoWC(new Point(snapRadius, 0));		// into world coordinates and calculate the length of the delta vector.
					snapRadiusWC = ptWCNew.GetDistanceTo(ptWC);
				}

				return snapRadiusWC;
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return 0;
			}
		}

		public override void Menu_PCMidPointClick(object sender, EventArgs e)
		{
			base.Menu_PCMidPointClick(sender, e);
		}

		#region Former AMultiSelectionTool Members used by drag operations

		#region Former IMultiSelectionTool Members

		public void InitializeConstrainPoint(Vector3 point)
		{
		}

		public Vector3 GetCurrentPoint(MultiSelectionModification selectionModification)
		{
			if (selectionModification == null)
			{
				return new Vector3(this.currentPoint);
			}

			// For example, MutationOrigin (1, 1, 0) and translation (2, 0, 0) give (3, 1, 0),
			// which the constraint stack may then change through its ref parameter.
			Vector3 point = selectionModification.MutationOrigin + this.translation;
			
			bool wasConstrained = selectionModification.ToolConstraintStack.ConstrainPoint(this, ref point);
		
			return point;
		}

		#endregion

		#endregion


		#region Public Properties

		public bool WithReferencePoint
		{
			get { return this.withReferencePoint; }
		}

		#endregion

		public virtual Vector3 StartPoint
		{ 
			get { return startPoint; } 
		}
	}
}
