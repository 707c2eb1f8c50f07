/*
 * Creates an angled arrow from three clicked points. The constructor builds a one-entry property
 * list holding the application's arrow properties for BaseArrow id 0, or fresh defaults, and
 * installs a CursorArrowAngled preview. TransferPoint passes each point to the base collector, and
 * the third point triggers CreateObject and a reset. CreateObject converts the points to world
 * coordinates, stores them in the arrow properties, builds the polygon and inserts a BaseArrow,
 * either only into the start view or into a foil. If insertion fails, it removes a half-inserted
 * arrow together with its undo entry. When the properties dialog closes with OK, the views are
 * refreshed.
 */
using System;
using System.Collections.Generic;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics2D;
using Torvolio.PrilaZo;

using Torvolio.PlugIns.Graphics2D.Arrows;

namespace Torvolio.PlugIns.Graphics2D.Arrows
{
	/// <summary>
	/// Tool to create an angled arrow
	/// </summary>
	public class ToolArrowAngled : ToolNPoints
    {
        /// <summary>
        /// Returned by Properties; its single entry is the arrow properties found or created in the
        /// constructor.
        /// </summary>
        private readonly BasePropertiesCollList m_PropertiesList = null;

		public ToolArrowAngled(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
                          int numberOfPoints)
			: base(doc, foil, undoText, cursor, exclusiveMode, numberOfPoints)
		{
			// Get tool's properties
			BaseArrowProperties arrowProps = (BaseArrowProperties)Application.BaseProps.FindBaseProperties(typeof(BaseArrow), 0)
				?? new BaseArrowProperties(typeof(BaseArrow), 0);

			BasePropertiesCollList propList = new BasePropertiesCollList();
			propList.Add(arrowProps);
			this.m_PropertiesList = propList;

            // Replaces the cursor given to the base constructor with an angled-arrow preview bound
            // to this tool.
            this.cursor = new CursorArrowAngled(this);
        }

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			// After the third point the arrow is created and the points cleared, so clicks A, B, C
			// give an arrow A→B→C and a fourth click starts the next arrow.
			if (this.Count == 3)
			{
                this.CreateObject();
				this.Points.Clear();
				this.Count = 0;
            }

			return Result.OK;
        }

		public override void OnPropertiesChanged(int caseID, Torvolio.PrilaZo.Windows.Forms.DialogEventArgs e)
		{
			// Only a dialog closed with OK refreshes anything; other results are ignored.
			if (e.DialogResult == System.Windows.Forms.DialogResult.OK)
			{
				this.OnApply();
            }

            return;
		}

		/// <summary>
		/// Refreshes the views, clears the preview cursor's remembered points, then does a complete
		/// redraw so no stale preview stays on screen.
		/// </summary>
		private void OnApply()
		{
            // Draw a "Gomilla" before removing it
            this.UpdateAllViews(ViewUpdateReason.Standard);

            // Quit the gomilla if it's an ArrowCursor
            if (this.cursor is CursorArrowAngled cursor) cursor.Initialize();

            // Do a complete redraw
            this.UpdateAllViews(ViewUpdateReason.Complete);
        }

        private void CreateObject()
		{
            // Draw a "Gomilla" before removing it
            this.UpdateAllViews(ViewUpdateReason.Standard);

            // Check is Active map is a View Specific one
            bool ViewSpecific = false;
            // The arrow is view-specific only when the view manager where drawing started is a
            // ViewMan2D that prefers view-specific objects.
            ViewMan2D viewMan = this.startViewMap.ViewMan as ViewMan2D;
            if (viewMan != null)
                ViewSpecific = viewMan.PrefersViewSpecific;

            BaseArrow arrow = null;

            try
			{
                // The foil of the view where drawing started takes precedence over the current
                // view's foil.
                BFoil refFoil = this.CurrentViewMap.ActiveFoil;
                if (this.StartViewMap != null) refFoil = this.StartViewMap.ActiveFoil;

                if (this.Properties.GetTypedObject(typeof(BaseArrowProperties)) is not BaseArrowProperties arrowProps)
                    arrowProps = new BaseArrowProperties(typeof(BaseArrow), 0);

                // The collected points are in view-manager coordinates and are converted to world
                // coordinates before being stored as start, angle and end points.
                arrowProps.StartPoint = new Vector2(viewMan.ViewManCtoWC(this.Points[0]));
                arrowProps.AnglePoint = new Vector2(viewMan.ViewManCtoWC(this.Points[1]));
                arrowProps.EndPoint = new Vector2(viewMan.ViewManCtoWC(this.Points[2]));

                Poly3 arrowPoly = new(BaseArrow.GetArrowPoly2D(arrowProps, arrowProps.StartPoint, arrowProps.AnglePoint, arrowProps.EndPoint));

                // Safeguard
                if (arrowPoly == null) return;

                // IsViewSpecific picks the insertion: only into the starting view map, or into the
                // reference foil.
                arrow = new BaseArrow(this.document, ViewSpecific, arrowPoly, arrowProps);

                // Insert the arrow into the document
                if (arrow.IsViewSpecific) this.document.InsertExclusively(arrow, this.startViewMap, this.undoText);
                else this.document.Insert(arrow, refFoil, this.undoText);
            }
			catch (Exception ex)
			{
                // Rollback: if the arrow already reached the document, its undo entry is dropped
                // and it is removed without adding a new undo entry.
                Logging.Log(this, ex);
                if (arrow != null)
				{
					IBaseObject obj = this.document.FindBaseObjectByGuid(arrow.ObjectGuid);
					if (obj != null)
					{
						this.document.DocUndoManager.RemoveOneEntry();
						this.document.Remove(obj as BaseObject, Document.UndoMode.NotAppendToCurrent);
					}
				}
            }
        }

		// Properties in the Property viewer
		public override BasePropertiesCollList Properties
		{
			get { return this.m_PropertiesList; }
		}
    }
}
