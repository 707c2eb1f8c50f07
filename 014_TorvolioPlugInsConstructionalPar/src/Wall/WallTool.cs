/*
 * Lets the user place walls on a story by clicking points, building on a two-point input tool.
 * TransferPoint handles each click and, once a start and an end exist, calls CreateWallAndInsert.
 * That method offsets the line for Left/Right input mode, bundles the wall, layout and additional
 * properties and inserts a BaseWall into the document. In parallel mode the first click picks a
 * snap line as the direction, a dialog sets the offset, and later clicks are projected onto that
 * direction. With numericRefinish, walls are inserted as interim objects without undo, and
 * finishing opens a NumInputWallTool; CancelAll removes those walls and pops that tool.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Model;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// Count is the number of points taken so far. TransferPoint resets it or sets it back to 1
    /// after each wall, so Count never has to grow past 2, or past 3 with frozen input.
    /// </summary>
    public class WallTool : ToolTwoPoints
    {
        /// <summary>
        /// Specifies how the mouse cursor is displayed and how input is captured.
        /// </summary>
        public enum CursorType
        {
            /// <summary>
            /// The user clicks two points to specify a single wall.
            /// </summary>
            TwoPoints,

            /// <summary>
            /// Each second clicked point continues after the first clicked point, then first and second, etc. Press ESC to end this behavior.
            /// </summary>
            TwoPointsSequenced,

            /// <summary>
            /// The same as TwoPoints: DivideRoomWallTool.cs (014) starts over after two points under this name in
            /// the block that WallTool.cs (014, TransferPoint) writes under TwoPoints.
            /// </summary>
            OnePoint = TwoPoints
        }

        /// <summary>
        /// Specifies how to align the wall to a reference point.
        /// </summary>
        public enum InputMode
        {
            /// <summary>
            /// The user's input constructs the axis of the wall.
            /// </summary>
            Axis,

            /// <summary>
            /// The user's clicks specifies the left border of the wall
            /// </summary>
            Left,

            /// <summary>
            /// The user's clicks specifies the right border of the wall
            /// </summary>
            Right
        }

        /// <summary>
        /// Read from defaults in both constructors. CreateAndBindParallel writes the measured
        /// distance into it and shows it as the distance dialog, and ToolData exposes it.
        /// </summary>
        private readonly WallToolData hm;

        /// <summary>
        /// Decides what TransferPoint does after a wall: TwoPoints (and OnePoint, the same value)
        /// sets Count back to 0, while TwoPointsSequenced keeps the end point as the next start.
        /// </summary>
        protected WallTool.CursorType theCursorType;

        protected BaseWallProperties wallProps;

        protected BaseLayoutProperties layoutProps;

        /// <summary>
        /// Clones of the IAdditionalWallProperty entries found for the wall type. Each is added to
        /// every new wall's property list and to Properties.
        /// </summary>
        protected List<BaseProperties> additionalWallProperties;

        /// <summary>
        /// When true, walls are inserted as interim objects without undo entries, and a normal
        /// finish or a key press with no pending point opens NumInputWallTool.
        /// </summary>
        protected bool numericRefinish;

        /// <summary>
        /// Cycled by ToggleInputMode. Left and Right shift both clicked points sideways by half the
        /// wall thickness in CreateWallAndInsert; Axis uses them unchanged.
        /// </summary>
        protected WallTool.InputMode mode;

        protected IntersectionMode intersectionMode;

        protected WallSideNumInput theWallSide;

        /// <summary>
        /// Walls made in this run. The list is cleared before each new wall unless input is
        /// sequenced, so in sequenced mode it holds the whole chain for CancelAll to remove.
        /// </summary>
        protected BaseWallList walls;

        /// <summary>
        /// Finish opens the numeric input only while this stays NORMAL_FINISH; CancelAll changes it
        /// to FINISHED_FOR_GOOD in sequenced numeric mode.
        /// </summary>
        protected Tool.Result finishResult;

        /// <summary>
        /// Written through DistanceToRefLine and shown in the status bar once a reference line is
        /// chosen in parallel mode.
        /// </summary>
        protected double distanceToRefLine;

        /// <summary>
        /// Taken once in the constructor from the tool's foil. CreateWallAndInsert looks the story
        /// up again from the active foil of the view instead of using these values.
        /// </summary>
        protected double storyLevel;

        protected double storyHeight;

        protected bool parallel;

        /// <summary>
        /// The click position in view coordinates at the moment a snap line was picked in parallel
        /// mode; CreateAndBindParallel measures the offset from here.
        /// </summary>
        private Vector2 hn;

        /// <summary>
        /// The snap line picked in parallel mode. After the distance dialog is confirmed it is
        /// replaced by a 20-unit guide line through the offset point, and SnapLine exposes it.
        /// </summary>
        private Line2 ho;

        /// <summary>
        /// Set once the parallel distance is confirmed, so the next first click is projected onto
        /// the guide line instead of opening the dialog again; cleared after that projection and
        /// exposed as DistanceSet.
        /// </summary>
        private bool hp;

        /// <summary>
        /// Unlike the other constructor, this one does not call CreatePropertiesAndCursor, so
        /// wallProps, layoutProps and the cursor stay unset and parallel stays false. The
        /// properties must be filled before TransferPoint or CreateWallAndInsert runs, since both
        /// read wallProps. The base constructor gets false for freezeInput and the field is set
        /// afterwards.
        /// </summary>
        public WallTool(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode, bool freezeInput) : base(doc, foil, undoText, cursor, exclusiveMode, false)
		{
            disableCoordinateConstruction = freezeInput;
            this.hm = new WallToolData();
            this.hm.ReadDefaults(new CyDialogDefaultsEventArgs(this.hm, false));
			this.freezeInput = freezeInput;
			this.intersectionMode = IntersectionMode.NO_INTERSECTION;
			this.finishResult = Tool.Result.NORMAL_FINISH;
			this.walls = new BaseWallList();
			this.theWallSide = WallSideNumInput.NULL;
			this.theCursorType = WallTool.CursorType.TwoPoints;
			this.mode = WallTool.InputMode.Axis;
			this.numericRefinish = false;
            BStory story = AECManager.GetStoryFromFoil(document, this.foil);
            storyLevel = story.Level;
            storyHeight = story.Height;
            additionalWallProperties = new List<BaseProperties>();
        }

        public WallTool(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode, CursorType cursorType, WallType wallType, bool numericRefinish, bool parallel, bool freezeInput) : base(doc, foil, undoText, cursor, exclusiveMode, false)
		{
            disableCoordinateConstruction = freezeInput;
            // The help page appears only for sequenced or frozen input, and never with
            // numericRefinish; parallel chooses the other page.
            if (cursorType == CursorType.TwoPointsSequenced || freezeInput)
			{
				this.flags |= Tool.ToolFlags.CONTEXT_HELP_ENABLED;
				if (!numericRefinish)
				{
					if (!parallel)
					{
						Torvolio.CyCore.Application.ShowHtmlHelp("InsertWallMulti", true);
					}
					else
					{
						Torvolio.CyCore.Application.ShowHtmlHelp("WallsInsertWallParallel", true);
					}
				}
			}
			this.hm = new WallToolData();
			this.hm.ReadDefaults(new CyDialogDefaultsEventArgs(this.hm, false));
			this.freezeInput = freezeInput;
			// Runs before theCursorType, mode and numericRefinish get their values, so the
			// WallCursor created inside it is built while those fields still hold their defaults.
			this.CreatePropertiesAndCursor(wallType);
			this.intersectionMode = IntersectionMode.NO_INTERSECTION;
			this.finishResult = Tool.Result.NORMAL_FINISH;
			this.walls = new BaseWallList();
			this.theWallSide = WallSideNumInput.NULL;
			this.theCursorType = cursorType;
			this.mode = WallTool.InputMode.Axis;
			this.numericRefinish = numericRefinish;
            BStory story = AECManager.GetStoryFromFoil(document, this.foil);
            storyLevel = story.Level;
            storyHeight = story.Height;
            this.parallel = parallel;
        }

        /// <summary>
        /// Cleanup when done with tool
        /// </summary>
        /// <returns>Returns the result the tool finished with</returns>
        public override Tool.Result Finish(bool aborted)
        {
            // The numeric input is offered only after a normal finish that leaves one pending
            // point; ShowNumInput itself does nothing while walls is empty.
            if (numericRefinish && finishResult == Tool.Result.NORMAL_FINISH && Count == 1)
            {
                ShowNumInput();
            }
            return base.Finish(aborted);
        }

		protected override Tool.Result TransferPoint(Vector3 point)
		{
            // Set before the base call so that call can see it; true only while frozen input
            // receives its first point.
            leaveCursor = (freezeInput && Count == 1);

            Tool.Result toolResult = base.TransferPoint(point);

            // These wall types stop after the base call: this method creates no wall for them and
            // leaves Count as the base set it.
            if (wallProps.WallType == WallType.Half_Timbered ||
                wallProps.WallType == WallType.Lightweight ||
                wallProps.WallType == WallType.Circular)
			{
				return toolResult;
			}
            ViewMap2D vm = CurrentViewMap as ViewMap2D;
            ViewMan2D vm2d = vm?.ViewMan2D;
            // Parallel mode, first point. Trace: click 1 picks the snap line and Count goes back
            // to 0; click 2 opens the distance dialog, and OK resets Count to 0; click 3 is
            // projected onto the guide line and becomes the start; click 4 reaches Count 2 and
            // creates the wall. Without a 2D view the click is simply discarded.
            if (Count == 1 && parallel)
			{
				if (vm == null)
				{
					Count = 0;
					return toolResult;
				}
				if (inputDirection == null)
				{
					if (LastSnapInfo != null)
					{
                        // Takes the first snap entry that carries a line. Its unit direction
                        // becomes inputDirection and the cursor switches to the guide-line form;
                        // if no entry has a line, the click is discarded with no direction set.
                        for (int i = 0; i < LastSnapInfo.Count; i++)
						{
                            if (LastSnapInfo[i].SnapLine != null)
							{
								hn = new Vector2(vm2d.WCtoViewManC(point));
								ho = snapInfo[i].SnapLine;
								inputDirection = ho.p2.SubtractNormalized(ho.p1);
								CreateCursor(true);
								break;
							}
						}
					}
					Count = 0;
				}
				else
				{
					// With the distance already confirmed, the start is moved onto the offset
					// guide line and the flag is cleared. Otherwise the dialog opens; cancelling
					// it resets the counter and returns DONT_CARE.
					if (hp)
					{
						startPoint = new Line3(ho).PerpendicularPoint(point);
						hp = false;
					}
                    else
                    {
                        var start = new Vector2(vm2d.WCtoViewManC(StartPoint));
                        if (!CreateAndBindParallel(start))
                        {
                            count = 0;
                            return Tool.Result.DONT_CARE;
                        }
                    }
                    CreateCursor(false);
				}
				return toolResult;
			}
			// Frozen input, second point: the direction from start to this point is fixed (view
			// coordinates in 2D, raw x/y in 3D) and the modal WallInputControl opens; the wall
			// itself is created at the third point.
			if (Count == 2 && base.FreezeInput)
			{
				Vector2 vector, vector2;
				if (CurrentViewMap is ViewMap3D)
				{
					vector = new Vector2(point);
					vector2 = new Vector2(StartPoint);
				}
				else
				{
					vector = new Vector2(vm2d.WCtoViewManC(point));
					vector2 = new Vector2(vm2d.WCtoViewManC(StartPoint));
				}
				Line2 line = new Line2(vector2, vector);
				this.inputDirection = line.p2.SubtractNormalized(line.p1);
				point = new Line3(line).PerpendicularPoint(point);
                this.CreateOptionsControl();
            }
			if (Count == 2 && !base.FreezeInput || Count == 3)
			{
				// The end point becomes the intersection of the line through the start along
				// inputDirection with the perpendicular through the click, that is, the foot of
				// the perpendicular, so the wall stays parallel to the reference line. The 10-unit
				// helper points only define the two lines. If they do not hit, the clicked point
				// is used unchanged.
				if (parallel && inputDirection != null)
				{
					vm2d = (base.StartViewMap.ViewMan as ViewMan2D);
					if (vm2d == null)
					{
						return toolResult;
					}
					Vector3 p = point;
					Vector2 p2 = new Vector2(vm2d.WCtoViewManC(StartPoint));
					Vector2 p3 = p2.AddedToPoint(10.0, inputDirection);
					Vector2 p4 = new Vector2(vm2d.WCtoViewManC(point));
					Vector2 p5 = p4.AddedToPoint(10.0, inputDirection.Perpendiculared());
					var result = Intersection2.IntersectionTwoLines(p2, p3, p4, p5);
                    if (result.Hit)
					{
						p = vm2d.ViewManCtoWC(new Vector3(result.IntersectionPoint));
					}
					CreateWallAndInsert(p);
				}
				else
				{
					CreateWallAndInsert(point);
				}
				if (this.theCursorType == WallTool.CursorType.TwoPoints)
				{
					this.count = 0;
				}
				if (this.theCursorType == WallTool.CursorType.TwoPointsSequenced)
				{
					this.count = 1;
					this.startPoint = new Vector3(point);
				}
				// Clearing the direction means that in parallel mode the next wall starts over
				// with picking a snap line.
				this.inputDirection = null;
			}
			// Every path that reaches this line returns DONT_CARE, dropping the base result.
			return Tool.Result.DONT_CARE;
		}

        public override void ToggleInputMode()
        {
            // Relies on the InputMode values being consecutive from Axis: Axis, Left, Right, then
            // back to Axis.
            mode = (InputMode)((int)mode + 1);
            if (mode > InputMode.Right)
            {
                mode = InputMode.Axis;
            }
            this.UpdateAllViews(ViewUpdateReason.InvalidateView);
        }

        public override void SetStatusbarText()
		{
			Unit defaultLengthUnit = Torvolio.CyCore.Application.DefaultLengthUnit;
			// With no point yet, the text depends on the mode: the sequenced prompt (with the
			// refinish hint when numericRefinish), the parallel line prompt, the parallel start
			// prompt with the distance in the default length unit, or the base text.
			if (Count == 0)
			{
				if (this.theCursorType == WallTool.CursorType.TwoPointsSequenced)
				{
					if (this.numericRefinish)
					{
                        Torvolio.CyCore.Application.StatusbarText = string.Format("{0}: {1}, {2}.", ResourceHelper.GetString("strStatusTwoPointsSequenced"), Torvolio.CyCore.ResourceHelper.GetString("strStatusHintStartPoint"), ResourceHelper.GetString("strStatusHintEndRefinish"));
                        return;
					}
                    Torvolio.CyCore.Application.StatusbarText = string.Format("{0}: {1}.", ResourceHelper.GetString("strStatusTwoPointsSequenced"), Torvolio.CyCore.ResourceHelper.GetString("strStatusHintStartPoint"));
                    return;
				}
				else if (parallel && inputDirection == null)
				{
                    Torvolio.CyCore.Application.StatusbarText = string.Format("{0}.", ResourceHelper.GetString("strStatusParallelChooseLine"));
					return;
				}
				else if (parallel && inputDirection != null)
				{
                    Torvolio.CyCore.Application.StatusbarText = string.Format("{0}: {1}. {2}: {3}", Torvolio.CyCore.ResourceHelper.GetString("strStatusToolTwoPoints"), Torvolio.CyCore.ResourceHelper.GetString("strStatusHintStartPoint"), ResourceHelper.GetString("strDistanceToRefLine"), defaultLengthUnit.FormatValue(this.distanceToRefLine, false));
					return;
				}
                base.SetStatusbarText();
			}
			else
			{
                // Only two distinct cursor values exist, because OnePoint equals TwoPoints.
                // Sequenced input shows the start coordinates and the live length from start to
                // current point.
                switch (this.theCursorType)
                {
                    case CursorType.TwoPoints:
                        base.SetStatusbarText();
                        break;
                    case CursorType.TwoPointsSequenced:
                        {
                            if (this.numericRefinish)
                            {
                                double distance = StartPoint.GetDistanceTo(CurrentPoint);
                                Torvolio.CyCore.Application.StatusbarText = string.Format("{0}: {1}. ({2}  x: {3}, y: {4}, z: {5};  {6}: {7}; {8})", ResourceHelper.GetString("strStatusTwoPointsSequenced"), Torvolio.CyCore.ResourceHelper.GetString("strStatusHintEndPoint"), Torvolio.CyCore.ResourceHelper.GetString("strStatusToolStartPoint"), defaultLengthUnit.FormatValue(StartPoint.x, false), defaultLengthUnit.FormatValue(StartPoint.y, false), defaultLengthUnit.FormatValue(StartPoint.z, false), Torvolio.CyCore.ResourceHelper.GetString("strStatusToolLength"), defaultLengthUnit.FormatValue(distance, false), ResourceHelper.GetString("strStatusHintEndRefinish"));
                            }
                            else
                            {
                                double distance = StartPoint.GetDistanceTo(CurrentPoint);
                                Torvolio.CyCore.Application.StatusbarText = string.Format("{0}: {1}. ({2}  x: {3}, y: {4}, z: {5};  {6}: {7})", ResourceHelper.GetString("strStatusTwoPointsSequenced"), Torvolio.CyCore.ResourceHelper.GetString("strStatusHintEndPoint"), Torvolio.CyCore.ResourceHelper.GetString("strStatusToolStartPoint"), defaultLengthUnit.FormatValue(StartPoint.x, false), defaultLengthUnit.FormatValue(StartPoint.y, false), defaultLengthUnit.FormatValue(StartPoint.z, false), Torvolio.CyCore.ResourceHelper.GetString("strStatusToolLength"), defaultLengthUnit.FormatValue(distance, false));
                            }
                            break;
                        }
                }
            }
        }

        protected override void CreateOptionsControl()
		{
			// Frozen input at the second point creates the modal WallInputControl once and focuses
			// it; if one already exists nothing changes. Otherwise frozen input gets no options
			// control at all.
			if (Count == 2 && base.FreezeInput)
			{
				if (optionsControl == null || !(optionsControl is WallInputControl))
				{
					optionsControl = new WallInputControl(this);
					optionsControl.Modal = true;
					(optionsControl as WallInputControl).SetFocus();
					return;
				}
			}
			else if (!this.freezeInput)
			{
				base.CreateOptionsControl();
			}
		}

		public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnKeyDown(sender, e, viewMap);
			// A key result of the same kind as NORMAL_FINISH is turned into DONT_CARE, so such a
			// key does not end the tool from here.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.NORMAL_FINISH))
			{
				return Tool.Result.DONT_CARE;
			}
			// With no pending point, an unhandled key closes the options window and, in numeric
			// refinish mode, opens the numeric input for the walls placed so far.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.DONT_CARE) && Count == 0)
			{
				if (optionsControl != null)
				{
                    Torvolio.CyCore.Application.CloseToolOptionsWindow();
				}
				if (numericRefinish)
				{
                    ShowNumInput();
				}
			}
			return result;
		}

		public override Tool.Result OnKeyUp(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnKeyUp(sender, e, viewMap);
			ViewMap2D vm2d = viewMap as ViewMap2D;
			if (vm2d != null)
			{
				Point pt = System.Windows.Forms.Cursor.Position;
				if (Torvolio.CyCore.Application.ActiveViewMap.ViewForm is Form)
				{
					pt = (Torvolio.CyCore.Application.ActiveViewMap.ViewForm as Form).PointToClient(pt);
				}
				// On release of Ctrl in a 2D view, the current point and snapping are recomputed
				// from the mouse position in client coordinates, and the view is repainted with
				// the cursor drawn at once, without waiting for a mouse move.
				if (e.KeyData == Keys.ControlKey)
				{
					UpdateCurrentFields(viewMap, pt.X, pt.Y);
					UpdateSnapInfo();
                    viewMap.UpdateView(ViewUpdateReason.REPAINT_ALL, viewMap);
                    using (Graphics graphics = vm2d.ViewControl.CreateGraphics())
                    {
                        DrawCursor(graphics, viewMap, this.CurrentPoint);
                    }
				}
			}
			return result;
		}

		public override Tool.Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
		{
			// Only the right button reaches the base, together with the context menu; every
			// mouse-up returns DONT_CARE.
			if (e.Button == MouseButtons.Right)
			{
				base.OnMouseUp(sender, e, viewMap, contextMenu);
			}
			return Tool.Result.DONT_CARE;
		}

		public override Tool.Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			return base.OnMouseDown(sender, e, viewMap);
		}

		public override Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnMouseMove(sender, e, viewMap);
			// While the input control is open after two points, the preview point stays at the
			// last transferred point instead of following the mouse.
			if (Count == 2 && base.FreezeInput)
			{
				currentPoint.CopyValuesFrom(LastTransferPoint);
			}
			// Pushes the live distance and angle into the control on each move.
			if (freezeInput && optionsControl is WallInputControl input)
			{
                input.CurrentDistance = CurrentDistance;
                input.CurrentAngle = CurrentAngle;
			}
			return result;
		}

		public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
		{
			if (e.DialogResult == DialogResult.OK)
			{
				// After OK, the thickness from the layout properties overwrites the wall's
				// thickness before the cursor is rebuilt.
				this.wallProps.Thickness = this.layoutProps.Thickness;
                this.RebuildNewCursor();
            }
		}

		public override void OnDeactivate(Tool.Result result)
		{
			// Leaving the tool with a pending point in numeric mode cancels it: interim walls are
			// removed (sequenced input only) and NumInputWallTool is popped.
			if (this.numericRefinish && Count == 1)
			{
				this.CancelAll();
			}
			base.OnDeactivate(result);
		}

		protected virtual void CreateWallAndInsert(Vector3 point)
		{
			BaseWall baseWall = null;
			// Render view managers stay disabled while the wall is inserted, and the finally block
			// re-enables them only if this call was the one that disabled them.
			bool flag = document.DisableAllViewMans(ViewManEnableToggleFlags.RENDER_VIEWMAN);
			try
			{
				// Both ends get the start point's z, so the wall is level even if the end was
				// picked at a different height.
				double z = StartPoint.z;
				Vector2 vector = new Vector2(StartPoint);
				Vector2 vector2 = new Vector2(point);
				WallTool.InputMode mode = this.mode;
                // Left/Right example: start (0,0), end (4,0), thickness 0.3. Both points move 0.15
                // along the unit perpendicular of (1,0), so the clicked line becomes a face of the
                // wall instead of its axis.
                switch (mode)
                {
                    case InputMode.Left:
                        {
                            Vector2 vector3 = vector2.Subtracted(vector).Normalized().PerpendicularedRight();
                            vector.AddToPoint(this.wallProps.Thickness / 2.0, vector3);
                            vector2.AddToPoint(this.wallProps.Thickness / 2.0, vector3);
                        }
                        break;
                    case InputMode.Right:
                        {
                            Vector2 vector3 = vector2.Subtracted(vector).Normalized().Perpendiculared();
                            vector.AddToPoint(this.wallProps.Thickness / 2.0, vector3);
                            vector2.AddToPoint(this.wallProps.Thickness / 2.0, vector3);
                        }
                        break;
                }

                // Prefers the foil of the view where input started, so a wall finished in another
                // view still goes to the story it began on.
                BFoil foilNode = base.CurrentViewMap.ActiveFoil;
				if (base.StartViewMap != null)
				{
					foilNode = base.StartViewMap.ActiveFoil;
				}
				BStory story = AECManager.GetStoryFromFoil(document, foilNode);
				if (story == null)
				{
					throw new BaseNullReferenceException("No current story available!");
				}
				// AutoHeight writes the current story height into wallProps before the wall is
				// built.
				if (this.wallProps.AutoHeight)
				{
					this.wallProps.Height = story.Height;
				}
				// Same order as the Properties getter: wall, layout, then additional properties.
				BasePropertiesCollList collList = new BasePropertiesCollList();
				collList.Add(this.wallProps);
				collList.Add(this.layoutProps);
                foreach (BaseProperties additionalWallProperty in additionalWallProperties)
                {
                    collList.Add(additionalWallProperty);
                }

                baseWall = new BaseWall(document, story, new Vector3(vector, z), new Vector3(vector2, z), 0.0, 0.0, collList);
				// Outside sequenced input only the newest wall is kept in the list.
				if (this.theCursorType != WallTool.CursorType.TwoPointsSequenced)
				{
					this.walls.Clear();
				}
				if (this.numericRefinish)
				{
					baseWall.IsInterim = true;
				}
				if (this.numericRefinish)
				{
                    // Interim walls go in without undo. AddOneWall with NO_INTERSECTION collects
                    // affected walls, and each is taken out of the view managers, rebuilt and put
                    // back so the display matches the new state.
                    document.Insert(baseWall, foilNode, Document.UndoMode.NONE);
					BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
					WallIntersector.AddOneWall(baseWall, foilNode, IntersectionMode.NO_INTERSECTION, true, false, baseObjectCollList);
					foreach (IBaseObject current in baseObjectCollList)
					{
						BaseWall baseWall2 = (BaseWall)current;
                        document.ViewManRemove(baseWall2, false);
						baseWall2.Rebuild(false, false);
                        document.ViewManInsert(baseWall2, false);
					}
				}
				else
				{
                    document.Insert(baseWall, foilNode, undoText);
				}
				this.walls.Add(baseWall);
				if (this.numericRefinish)
				{
					// The first wall of the run is marked not to intersect at its start.
					this.walls[0].intersectAtBeginning = false;
				}
            }
            catch (Exception ex)
			{
				Logging.Log(this, ex);
                if ((baseWall != null) && (document.FindBaseObjectByGuid(baseWall.ObjectGuid) != null))
                {
                    if (!this.numericRefinish)
                    {
                        document.DocUndoManager.RemoveOneEntry();
                    }
                    document.Remove(baseWall, Document.UndoMode.NONE);
                    if (this.theCursorType == WallTool.CursorType.TwoPointsSequenced)
                    {
                        count = 1;
                        startPoint = new Vector3(point);
                    }
                }
			}
			finally
			{
				if (flag)
				{
                    document.EnableAllViewMans(true);
				}
			}
		}

        private void ShowNumInput()
        {
            // Does nothing until at least one wall exists; otherwise pushes a modal
            // NumInputWallTool owned by this tool, if the document has a tool stack.
            if (this.walls.Count == 0)
            {
                return;
            }
            NumInputWallTool numInputWallTool = new NumInputWallTool(document, foil, null, null, Tool.ExclusiveMode.MODAL, this);
            ToolStack toolStack = document.ToolStack;
            if (toolStack != null)
            {
                toolStack.Push(numInputWallTool, true);
            }
        }

        private void RebuildNewCursor()
        {
            UpdateAllViews(ViewUpdateReason.REPAINT_ALL);
            // An existing WallCursor is reinitialized; any other cursor, such as the guide-line
            // cursor, is replaced by a new WallCursor.
            WallCursor wallCursor = cursor as WallCursor;
            if (wallCursor != null)
            {
                wallCursor.Initialize();
            }
            else
            {
                CreateCursor(false);
            }
            UpdateAllViews(ViewUpdateReason.InvalidateView);
        }

        private bool CreateAndBindParallel(Vector2 start)
		{
			// Works only in a 2D view after a snap line was picked. The dialog is prefilled with
			// the absolute distance from the start to that line, in view coordinates.
			if (!(CurrentViewMap is ViewMap2D) || ho == null)
			{
				return false;
			}
			hm.ParallelDistance = Util.Abs(ho.GetDistanceTo(start));
			DialogResult dialogResult = hm.ShowDialog();
			hp = false;
			if (dialogResult == DialogResult.OK)
			{
				double parallelDistance = hm.ParallelDistance;
				// The offset point lies on the side where the start is: the right perpendicular by
				// default, the left one when the start is left of the line. Example: hn (0,0),
				// direction (1,0), distance 2.5 gives an offset point 2.5 to one side, and the new
				// guide line runs 10 units from it each way along x.
				Vector2 vector = hn.AddedToPoint(parallelDistance, inputDirection.PerpendicularedRight());
                if (start.OnLeftSide(ho.p1, ho.p2))
                {
                    vector = hn.AddedToPoint(parallelDistance, inputDirection.Perpendiculared());
                }
                ho.p1 = vector.AddedToPoint(10.0, inputDirection);
				ho.p2 = vector.AddedToPoint(10.0, inputDirection.Inverted());
				hp = true;
				// Clearing the start and counter makes the next click a fresh start, which
				// TransferPoint then projects onto the guide line.
				startPoint = null;
				count = 0;
				return true;
			}
			return false;
		}

		protected virtual void CreateCursor(bool guideLine)
		{
			// The guide-line cursor is used after a snap line is picked in parallel mode; other
			// paths use the normal wall cursor.
			if (guideLine)
			{
				this.cursor = new WallGuideLineCursor(this);
				return;
			}
			this.cursor = new WallCursor(this);
		}

        protected virtual void CreatePropertiesAndCursor(WallType wallType)
        {
            BasePropertiesCollList collection = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)wallType);
            // An empty registered list for this wall type gets fresh wall and layout properties
            // added, so later lookups find them.
            if (0 == collection.Count)
            {
                collection.Add(new BaseWallProperties(typeof(BaseWall), (int)wallType, false));
                collection.Add(new BaseLayoutProperties(typeof(BaseWall), (int)wallType, false));
            }
            wallProps = collection.GetTypedObject(typeof(BaseWallProperties)) as BaseWallProperties;
            layoutProps = collection.GetTypedObject(typeof(BaseLayoutProperties)) as BaseLayoutProperties;
            // Fallbacks for a list that still lacks one of the two types: new properties are
            // created and filled from their defaults.
            if (this.wallProps == null)
            {
                this.wallProps = new BaseWallProperties(typeof(BaseWall), (int)wallType, true);
                this.wallProps.ReadDefaults(new CyDialogDefaultsEventArgs(this.wallProps, false));
            }
            // Walls without materials get default ones; visual materials are then set up for both
            // property sets.
            if (this.wallProps.Materials.Count == 0)
            {
                this.wallProps.CreateDefaultMaterials();
            }
            this.wallProps.Materials.InstantiateVisuMaterials(true);
            if (this.layoutProps == null)
            {
                this.layoutProps = new BaseLayoutProperties(typeof(BaseWall), (int)wallType, true);
                this.layoutProps.ReadDefaults(new CyDialogDefaultsEventArgs(this.layoutProps, false));
            }
            this.layoutProps.Materials.InstantiateVisuMaterials(true);
            IEnumerable<IAdditionalWallProperty> props = collection.OfType<IAdditionalWallProperty>();

            this.additionalWallProperties = new List<BaseProperties>();
            // Each additional property is cloned, so changes to this tool's list stay with the
            // tool.
            foreach (IAdditionalWallProperty prop in props)
            {
                if ((collection.GetTypedObject(prop.GetType()) != null) && (prop as BaseProperties != null))
                {
                    this.additionalWallProperties.Add((prop as BaseProperties).Clone() as BaseProperties);
                }
            }

            this.cursor = new WallCursor(this);
        }

		protected void ConstructionToolStarted()
		{
			this.Count = 0;
		}

		public void CancelAll()
		{
			// Only sequenced numeric input removes the interim walls, without undo, and marks the
			// result FINISHED_FOR_GOOD. In every mode the list and counter are reset, and a
			// NumInputWallTool on top of the stack is popped.
			if (this.theCursorType == WallTool.CursorType.TwoPointsSequenced && this.numericRefinish)
			{
				this.finishResult = Tool.Result.FINISHED_FOR_GOOD;
				foreach (BaseWall baseWall in this.walls)
				{
					this.document.Remove(baseWall, Document.UndoMode.NONE);
				}
				Form viewForm = this.currentViewMap.View as Form;
				if (viewForm != null)
				{
					viewForm.Invalidate();
				}
			}
			this.walls.Clear();
			this.Count = 0;
			ToolStack toolStack = base.Document.ToolStack;
			if (toolStack != null && toolStack.Peek() is NumInputWallTool)
			{
				toolStack.Pop(Tool.Result.NORMAL_FINISH);
			}
		}

		public WallToolData ToolData
		{
			get
			{
				return this.hm;
			}
		}

		public override BasePropertiesCollList Properties
		{
			get
			{
				// Builds a new list on each call in the order that CreateWallAndInsert uses.
				BasePropertiesCollList baseModelObjectProps = new BasePropertiesCollList();
				baseModelObjectProps.Add(this.wallProps);
				baseModelObjectProps.Add(this.layoutProps);
                foreach (BaseProperties prop in this.additionalWallProperties)
                {
                    baseModelObjectProps.Add(prop);
                }
                return baseModelObjectProps;
			}
		}

		public BaseWallProperties WallProps
		{
			get
			{
				return this.wallProps;
			}
		}

		public BaseLayoutProperties LayoutProps
		{
			get
			{
				return this.layoutProps;
			}
		}

		protected List<BaseProperties> AdditionalWallProperties
		{
			get
			{
				return this.additionalWallProperties;
			}
		}

		public WallTool.CursorType TheCursorType
		{
			get
			{
				return this.theCursorType;
			}
		}

		public WallTool.InputMode Mode
		{
			get
			{
				return this.mode;
			}
		}

		public IntersectionMode ISMode
		{
			get
			{
				return this.intersectionMode;
			}
		}

		public bool NumericRefinish
		{
			get
			{
				return this.numericRefinish;
			}
		}

		public WallSideNumInput TheWallSide
		{
			get
			{
				return this.theWallSide;
			}
			set
			{
				this.theWallSide = value;
			}
		}

		public BaseWallList Walls
		{
			get
			{
				return this.walls;
			}
		}

		public double StoryLevel
		{
			get
			{
				return this.storyLevel;
			}
		}

		public double StoryHeight
		{
			get
			{
				return this.storyHeight;
			}
		}

		public bool Parallel
		{
			get
			{
				return this.parallel;
			}
		}

		public bool DistanceSet
		{
			get
			{
				return this.hp;
			}
		}

		public Line2 SnapLine
		{
			get
			{
				return this.ho;
			}
		}

        public double DistanceToRefLine
		{
			get
			{
				return this.distanceToRefLine;
			}
			set
			{
				this.distanceToRefLine = value;
			}
		}

        public double CurrentWallSideLength { get; set; }

        internal BaseWall AffectedWall { get; set; } = null;

        internal bool SwapAngle { get; set; } = false;
    }
}
