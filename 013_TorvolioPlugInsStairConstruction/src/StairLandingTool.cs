/*
 * Lets the user trace a stair outline as a polygon and turns it into a stair element with a text
 * label. The constructor loads the stored stair property record `p`, or builds a default one, and
 * makes it level-changeable; `Properties` exposes that record and `CreateElement` builds each
 * stair from a clone of it. Ending input calls `CreateElement` and then clears the polygon,
 * provided at least two points exist; input can end through `Finish` when not aborted, or through
 * Enter or double-click in `OnKeyDown`. `ToggleInputMode` cycles `mode`, which each new stair
 * receives as its input mode.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Text;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CyMath.Geo3D;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyGUI.Base;
using Application = Torvolio.CyCore.Application;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.PlugIns.StairConstruction
{
	/// <summary>
	/// Summary description for StairLandingTool.
	/// </summary>
	[Serializable]
	public class StairLandingTool : ToolPolygon
	{
        /// <summary>
        /// Shared template record; each new stair gets a clone, so cancelling the stair dialog
        /// leaves it unchanged.
        /// </summary>
        private readonly BaseStairProperties p;
        /// <summary>
        /// Starts at the enum's zero value and cycles through 0, 1 and 2 in ToggleInputMode.
        /// </summary>
        private eStairSide mode;

		public StairLandingTool
			(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, StairTool.CursorType cursorType)
			: base(doc, foil, undoText, cursor, exclusiveMode, PolyType.ptPolygon)
		{
			Application.ShowHtmlHelp("InsertStair", true);

            // try to find a stored prop record
            p = Application.BaseProps.FindBaseProperties(typeof(BaseStair), 0) as BaseStairProperties;

            // if not found, create one with default data
            if (p == null)
                p = new BaseStairProperties(typeof(BaseStair), 0);

            // instantiate the visu materials of the materials collection.
            p.Materials.InstantiateVisuMaterials(true);
            p.LevelChangeable = true;

            // A cursor is built here only when the caller passes none.
            if (cursor == null)
                CreateCursor();
		}


        /// <summary>
        /// Builds a new list on each call, holding only the template record.
        /// </summary>
        public override BasePropertiesCollList Properties
        {
            get
            {
                BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(p);
                return props;
            }
        }


		/// <summary>
		/// The old 3D cursor is cleared before the landing outline moves to currentPoint, then
		/// views are redrawn and the cursor is drawn again at zero offset.
		/// </summary>
		public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
		{
            base.ModifyCursorOnReplace(viewMap);

			CursorStair cursorW = cursor as CursorStair;
			if (cursorW == null)
				return;

			cursorW.Clear3D(viewMap);

			UpdateAllViews(ViewUpdateReason.Cursor);

			cursorW.UpdateLandingCursor(currentPoint);

			UpdateAllViews(ViewUpdateReason.Force);

			cursorW.Draw3D(viewMap, Vector3.zeroVector);
		}



        public override Result Finish(bool aborted)
        {
			Result result = base.Finish(aborted);

			// From two points or more (as Enter), returns Finished whatever the base result was;
			// the points are cleared on both paths.
			if (!aborted && Poly.Points.Count >= 2)
			{
				CreateElement();

                Poly.Points.Clear();

                return Result.Finished;
			}

            // Reached when aborted or with fewer than two points; the base result is returned
            // unchanged.
            Poly.Points.Clear();

            return result;
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Result result = base.OnKeyDown(sender, e, viewMap);

            // With fewer than two points, Processed is returned instead of Finished, so the tool
            // stays active and nothing is created.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {
                // always create element on pressing enter or double-click
                if (Poly.Points.Count >= 2)
                {
                    CreateElement();

                    Poly.Points.Clear();

                    return Result.Finished;
                }
                return Result.Processed;
            }
            else if (ToolStack.Kind(result) == ToolStack.Kind(Result.DeleteLast))
            {
                // DeleteLast clears the whole polygon here, not only its last point.
                Poly.Points.Clear();
            }

            return result;
        }

        public override void Menu_PropertiesClick(object sender, DialogEventArgs e)
        {
            base.Menu_PropertiesClick(sender, e);
        }


		/// <summary>
		/// Shows the last placed point, plus the length and angle from it to the cursor; e.g. last
		/// point (0,0) and cursor (3,4) give length 5.
		/// </summary>
		public override void SetStatusbarText()
		{
			// With no points there is nothing to measure from, so the base text is used.
			if (Poly.PointCount == 0)
			{
				base.SetStatusbarText();
				return;
			}

			Vector2 oldV		= new Vector2(CurrentPoint.x, CurrentPoint.y);
			Vector2 newV		= new Vector2(Poly.Points[Poly.PointCount-1].x, Poly.Points[Poly.PointCount-1].y);
			double length		= newV.Subtracted(oldV).Length;
			// The angle is taken from the last point toward the cursor and shown in degrees,
			// rounded to two places.
			double angle		= oldV.Subtracted(newV).Angle;

			Application.StatusbarText = string.Format("{0}  x: {1}, y: {2}, z: {3}; {4}: {5}; {6}: {7}", 
													  Torvolio.CyCore.ResourceHelper.GetString("CursorStart"), 
													  Util.Round(Poly.Points[Poly.PointCount-1].x, 2), Util.Round(Poly.Points[Poly.PointCount-1].y, 2), Util.Round(Poly.Points[Poly.PointCount-1].z, 2), 
													  Torvolio.CyCore.ResourceHelper.GetString("CursorLength"), Util.Round(length, 2),
													  Torvolio.CyCore.ResourceHelper.GetString("CursorAngle"), Util.Round(Util.RadiansToDegrees(angle), 2)
			);
		}


		public override void ToggleInputMode()
		{
			// Views are refreshed before the mode changes.
			UpdateAllViews(ViewUpdateReason.Cursor);
			
			mode = mode + 1;
			// Wraps back to the first mode after the third: 0, 1, 2, 0.
			if ((int)mode > 2)
				mode = 0;
		}


		#region cursor initialization


        void CreateCursor()
        { 
		    cursor = new CursorStair(this);
        }
		

		#endregion	// cursor initialization
		#region element creation and placing


		/// <summary>
		/// Opens the stair dialog for the traced polygon; on OK the stair and its label are
		/// inserted.
		/// </summary>
		void CreateElement()
		{
			// View managers other than the top 3D one are disabled while the dialog runs; finally
			// re-enables them only when the returned flag is set.
			bool	unlock	= document.DisableAllViewMans(ViewManEnableToggleFlags.Top3DOnly);

            try
            {
                // ref to the prop record for the new element
                // we use a clone here to be able to cancel changes
                BaseStairProperties props = (BaseStairProperties)	p.Clone();

                props.InputPolygon = new Poly3(Poly);
                props.InputMode = this.mode;

                // Split and straight templates give a straight stair; every other type gives a
                // winder.
                if (p.StairType == eStairType.stSplit || p.StairType == eStairType.stStraight)
                    props.StairType = eStairType.stStraight;
                else
                    props.StairType = eStairType.stWinder;

                BStory story = AECManager.GetStoryFromFoil(document, foil);

                props.StairSteps = 0;

                BaseStair lastCreatedElement = new BaseStair(document, story, props);

                // On cancel the unplaced stair is disposed and nothing enters the document.
                if (System.Windows.Forms.DialogResult.OK == lastCreatedElement.ShowDialog(Application.MDIParent as System.Windows.Forms.IWin32Window))
                {
                    // The label's properties come from the stored text defaults.
                    TextProperties textProps = new TextProperties(typeof(BStairText), 0);
                    textProps.ReadDefaults(new CyDialogDefaultsEventArgs(textProps, false));
                    BStairText text = new BStairText(document, lastCreatedElement, currentViewMap.View, textProps);

                    // the stair and its label go into the plan as one step to undo
                    document.DocUndoManager.OpenEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Inserted, undoText);
                    document.Insert(lastCreatedElement, foil, Document.UndoMode.CreateItem);
                    document.Insert(text, foil, Document.UndoMode.CreateItem);
                    document.DocUndoManager.CloseEntry();

                    // Called after the stair has been inserted into the document.
                    lastCreatedElement.CreateAndInsertAperture();
                }
                else
                    lastCreatedElement.Dispose();
            }
            catch (System.Exception ex)
            {
                // Errors are logged and not rethrown, so the caller still clears the points and
                // the tool goes on.
                Logging.Log(this, ex);
            }
			finally
			{
                if (unlock)
					document.EnableAllViewMans(true);
			}
		}


#endregion	// element creation and placing


        public eStairSide Mode
        {
            get
            {
                return mode;
            }
        }
	}
}
