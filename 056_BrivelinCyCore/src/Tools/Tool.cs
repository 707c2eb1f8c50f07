using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools.MultiSelection;
using Torvolio.CyCore.Tools.PointConstruction;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Settings;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyVisu.Public;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyGUI;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Base class for interactive tools.
	/// </summary>
	public abstract class Tool
	{
		// public constants, enumerators

		public enum Result
		{
			GoOn,
			Done,
			Point,
			Object,
			Abort,
			Exit,
			// the tools' own names for going on, each its own value (ToolStack.Kind: GoOn)
			Processed,
			OK,
			None,
			eOk,
			proceed,
			rOK,
			Error,
			Ok,
			CONTINUE,
			Processing,
			Fail,
			Continue,
			ErrorState,
			NotAppropriateTarget,
			invalidState,
			Transfer,
			NoAction,
			InProgress,
			TransferPointProcessed,
			TransferPointError,
			Failed,
			DONT_CARE,
			IsRunning,
			Invalid,
			Idle,
			NoData,
			Repeat,
			Nothing,
			Next,
			FAILURE,
			NotFinished,
			NOK,
			redrawAllViews,
			Running,
			failure,
			continueCall,
			ContinueInput,
			Ignore,
			Failure,
			Wait,
			FirstPointFinished,
			Hold,
			ConsumeEvent,
			Handling,
			Retry,
			NotDone,
			Standard,
			HadSideEffects,
			NOP,
			ProcessMouse,
			Successful,
			success,
			ok,
			// the tools' own names for being done, each its own value (ToolStack.Kind: Done)
			Finished,
			FINISH,
			eTerminateTool,
			rFinish,
			End,
			Finish,
			Success,
			CalledEndToolAutomatically,
			Completed,
			Complete,
			NORMAL_FINISH,
			FINISHED_FOR_GOOD,
			IsDone,
			NextTool,
			DataReceived,
			JobOverNoAbort,
			SUCCESS,
			FINISHED,
			ThreeClicksAreClosed,
			completed,
			toolDone,
			DataReceivedAbortCurrActionAndFinish,
			Succeeded,
			Handled,
			Close,
			rDone,
			SuccessFinished,
			DoneAccepted,
			ObjectTransferred,
			Good,
			// the tools' own names for being aborted, each its own value (ToolStack.Kind: Abort)
			DeleteLast,
			USER_ABORT,
			ERROR,
			CANCEL,
			Cancel,
			ABORT,
			JobOverWithHardAbort,
			Discard,
			InternalError,
			CancelTransfer,
			Aborted,
			DESCRIBED_CANCEL,
			error,
			cancel,
			Done_Ignoring,
			canceled,
			ForcePop,
			Canceled,
			Escape,
			CancelSilent,
			ReExecute,
			AbortedWithReset,
			Reset,
			// the tools' own names for ending with their object, each its own value (ToolStack.Kind: Object)
			CHOOSE_FINISH,
			JobOverWithResult,
			DATA,
			leaveObject,
			ObjectFound,
			ResultingObject,
			// the tools' own names for ending with their point, each its own value (ToolStack.Kind: Point)
			NewOperation,
			YesPointFree,
			// 036_FenviVan/src/MelvaTix/Tools/ToolRectOnPlane.cs returns DONE where its twin
			// 069_Brivelin/src/Brivelin/AECPlus/Tools/ToolRectOnPlane.cs returns Done (second corner).
			DONE = Done,
			// 037_DortaRo/src/DortaRo/Common/Tools/ToolEventSenderArgs.cs (TorvolioToolRectOnPlane)
			// returns finished at that same spot.
			finished = Done,
			// 060_Torvolio/src/Torvolio/CaltaRa/Elements/Wall/MultiWallPlaneTool.cs returns
			// FinishedWithResult where its twin 060_Torvolio/src/Brivelin/CyAEC/Elements/Wall/MultiWallPlaneTool.cs
			// returns Done (TransferPoint and OnKeyDown, with a resulting object).
			FinishedWithResult = Done
		};

		[Flags()]
		public enum ToolFlags
		{
			DoneByEnter = 0x01,
			NoPointConstruction = 0x02,
			ProcessingMouseWheel = 0x04,
			PermanentOptionsControl = 0x08,
			// named by the tools of the parts, each its own
			CONTEXT_HELP_ENABLED = 0x10,
			selectTool = 0x20,
			Restricted = 0x40,
			enableUndoRedo = 0x80,
			AllowInDraw = 0x100,
			autoTransferPoint = 0x200,
			autoRedraw = 0x400,
			ReceivesMouseMove = 0x800,
			RecurringToolOff = 0x1000,
			// named by the split lines tool (045) and boolean tool (068), each its own
			SupportsLtrSelection = 0x2000,
			AllowShift = 0x4000
		}

		public enum ExclusiveMode
		{
			Exclusive,
			Nestable,
			ActiveToolExclusive,
			// named by the surface editor
			Edit,
			// named by the plug-ins' tools, each its own (the tool stack aborts the exclusive ones, ToolStack.IsExclusive)
			ConstraintsAndSnap,
			DoNotKillFormerTool,
			emNone,
			implicitActivation,
			MapOnly,
			NoExclusivity,
			None,
			NonExclusive,
			NotExclusive,
			Off,
			Without,
			Restricted, HIGHLIGHT, IGNORE_OTHERS, Nonexclusive, standard, Success, Normal, Foundation, ExclusiveOfRZ,
			DialogsOnly, normal, loop, eFull, disableAll, With, WindowsMouseEvents, UserActionExclusiveMoves, SingleShot,
			Single, SelectRequested, On, MODAL, ExclusiveToSplines, ExclusivePrim, ExclusiveCooperative, Document,
			Commanded, ByType, Both, Active,
			// named by the free solid tool (068 SolidToolFree.cs), its own
			SingleExclusive,
			// 003_TorvolioZenlaFen/src/MDIParent.ToolClickCommands.cs places the point-of-view and material editing tools with
			// NO_EXCLUSIVE where its twin 002_BrivelinZenlaFen/src/MDIParent.Events.cs places them with Exclusive.
			NO_EXCLUSIVE = Exclusive,
			// 013_TorvolioPlugInsStairConstruction/src/StairConstruction.cs starts the stair tools with
			// ToolCapsulesAllOtherTools where its twin 008_TorvolioPlugInsStairConstruction/src/StairConstruction.cs
			// starts them with Normal.
			ToolCapsulesAllOtherTools = Normal,
		}

		/// <summary>
		/// The kinds of snap hits on objects a tool adjusts its point at (None: every hit the
		/// view's snapping finds).
		/// </summary>
		[Flags]
		public enum SnapOnObjectFlags
		{
			None = 0,
			/// <summary>Points of objects: corners, start and end points, intersections.</summary>
			Vertex = 0x01,
			/// <summary>Lines of objects: edges, sides, reference lines.</summary>
			Edge = 0x02,
			/// <summary>Faces of objects (3D views).</summary>
			Face = 0x04,
			/// <summary>The object itself (a hit that is none of the above).</summary>
			Object = 0x08,
			All = Vertex | Edge | Face | Object,
			// named by the tools of the parts, each its own (KeepSnapsOnObject takes each as a kind of hit)
			UprightObject = 0x10,
			BoxRim = 0x20,
			BoxInterior = 0x40,
			RepresentantPoint = 0x80,
			Measure = 0x100,
			SnapPointOnPolys = 0x200,
			EndPoint = 0x400,
			StartPoint = 0x800,
			Openings = 0x1000,
			Middle = 0x2000,
			nTile = 0x4000,
			SegmentOrEdgePoints = 0x8000,
			VertPoints = 0x10000,
			Wall = 0x20000,
			Sides = 0x40000,
			PolygonPoint = 0x80000,
			SpecialSnapOnGeometry = 0x100000,
			/// <summary>060 CaltaRa/Elements/Wall/ExtendWallTool.cs sets TransferParentControlPts | TransferFull where its twin 014 Wall/ExtendWallTool.cs sets StartPoint | EndPoint.</summary>
			TransferParentControlPts = StartPoint,
			TransferFull = EndPoint
		}

		// protected fields, properties

		protected Document document;
		protected BFoil foil;
		protected string undoText;
		protected Cursor cursor;
		protected ExclusiveMode exclusivityMode;
		protected IViewMap startViewMap;
		protected IViewMap currentViewMap;
		protected Point currentPixPoint;
		protected Vector3 lastCurrentPoint;
		protected Vector3 currentPoint;
		protected Vector3 currentTransferPoint;
		protected Vector3 lastTransferPoint;
		protected SnapInfo snapInfo;
		protected SnapInfo lastSnapInfo;
		protected SnapOnObjectFlags adjustAtObjectFlags;
		protected ContextMenu menu;
		protected Vector3List toggleOffsets = new Vector3List();
		protected int toggleIndex;
		protected bool restrictToWorkingPlane = true;
		/// <summary>Height above the working plane at which a 2D view's points are taken (e.g. a ceiling tool's story height).</summary>
		protected double workingPlaneOffset;
		protected bool restrictToStartViewMap;
		protected Vector3 externalOffset; // this is the last offset defined by a MultiSelectTool, that has to
		// be added to the snapped cursor position
		protected ToolOptionsControl optionsControl;
		protected ToolFlags flags;
		protected object resultingObject;
		/// <summary>
		/// The plane the point tools work on, when they work on another plane than the foil's.
		/// </summary>
		protected Plane referencePlane;

		// private fields, properties

		private readonly GuidCollList temporaryHowButtonGuidList = new GuidCollList();
		private System.Windows.Forms.Cursor formCursor;
		private readonly ToolConstraintStack toolConstraintStack;
		private bool snapDynamicReferenceLines = true;

		// Constructors


		/// <summary>
		/// Constructor for the Tool class.
		/// </summary>
		public Tool(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode)
		{
			document = doc;
			this.foil = foil;
			this.undoText = undoText;
			if(cursor == null)
			{
				this.cursor = new CursorStandard(this, CursorStandard.CursorType.CrossWire);
			}
			else
			{
				this.cursor = cursor;
			}
			this.exclusivityMode = exclusiveMode;
			// The tool is bound to the view active at construction; IsContextValid checks later
			// views against it.
			this.startViewMap = Application.ActiveViewMap;
			this.currentViewMap = startViewMap;
			this.currentPixPoint = new Point(0,0);
			this.currentPoint = new Vector3();
			this.lastCurrentPoint = new Vector3();
			this.currentTransferPoint = new Vector3();
			this.externalOffset = new Vector3();
			this.toolConstraintStack = new ToolConstraintStack();
			this.menu = null;

			// Each new tool switches the document to drag selected objects.
			doc.SelectedObjectsWithDragging = true;

			// Initialize toggle offset with zero offsets:
			ResetToggleOffsets();
		}


		// Properties

		public Document Document
		{
			get
			{
				return document;
			}
		}


		public BFoil Foil
		{
			get
			{
				return foil;
			}
		}


		public virtual Vector3 CurrentTransferPoint
		{
			get
			{
				return currentTransferPoint;
			}
			set
			{
				currentTransferPoint = value;
			}
		}


		public virtual Vector3 LastTransferPoint
		{
			get
			{
				return lastTransferPoint;
			}
			set
			{
				lastTransferPoint = value;
			}
		}


		public virtual Vector3 CurrentPoint
		{
			get
			{
				return currentPoint;
			}
		}


		public Point CurrentPixPoint
		{
			get
			{
				return currentPixPoint;
			}
		}


		internal Vector3 LastCurrentPoint
		{
			get{return lastCurrentPoint;}
		}


		public Cursor Cursor
		{
			get
			{
				return cursor;
			}
			set
			{
				cursor = value;
			}
		}


		public ExclusiveMode ExclusivityMode
		{
			get{return exclusivityMode;}
			set{exclusivityMode = value;}
		}


		public ContextMenu Menu
		{
			get
			{
				return menu;
			}
			set
			{
				menu = value;
			}
		}


		public virtual BasePropertiesCollList Properties
		{
			get{return null;}
		}


		public ToolConstraintStack ToolConstraintStack
		{
			get
			{
				return toolConstraintStack;
			}
		}


		public object ResultingObject
		{
			get
			{
				return resultingObject;
			}
			set
			{
				resultingObject = value;
			}
		}


		// properties for updating snap info


		/// <summary>
		/// The kinds of snap hits the tool's point is adjusted at (see SnapOnObjectFlags).
		/// </summary>
		public SnapOnObjectFlags AdjustAtObjectFlags
		{
			get { return adjustAtObjectFlags; }
			set { adjustAtObjectFlags = value; }
		}

		public virtual SnapInfo SnapInfo
		{
			get
			{
				return snapInfo;
			}
			set
			{
				snapInfo = value;
			}
		}


		public virtual SnapInfo LastSnapInfo
		{
			get
			{
				return lastSnapInfo;
			}
			set
			{
				lastSnapInfo = value;
			}
		}


		public bool SnapDynamicReferenceLines
		{
			get
			{
				return snapDynamicReferenceLines;
			}
			set
			{
				snapDynamicReferenceLines = value;
			}
		}

		/// <summary>
		/// While set, the view's snapping leaves the tool's point where the tool put it (a tool
		/// that found its own place for the point, e.g. on a wall, sets it).
		/// </summary>
		public bool SuppressSnapping { get; set; }


		public virtual Vector3 ToggleOffset
		{
			// toggleIndex always stays within toggleOffsets, because ResetToggleOffsets keeps at
			// least one entry and ToggleInputMode wraps to 0.
			get{return toggleOffsets[toggleIndex];}
		}

		
		public Vector3List ToggleOffsets
		{
			get{return toggleOffsets;}
		}


		public int ToggleIndex
		{
			get{return toggleIndex;}
		}


		public IViewMap StartViewMap
		{
			get{return startViewMap;}
		}


		public IViewMap CurrentViewMap
		{
			get{return currentViewMap;}
		}


		public Vector3 ExternalOffset
		{
			get
			{
				return externalOffset;
			}
			set
			{
				if (value != null)
				{
					// Values are copied into the existing instance, which keeps the reference held
					// by this tool; null resets the offset to zero.
					externalOffset.CopyValuesFrom(value);
				}
				else
				{
					externalOffset.SetValues(0,0,0);
				}
			}
		}


		public System.Windows.Forms.Cursor FormCursor
		{
			get{return formCursor;}
			set
			{
				// The cursor is reassigned only when it changes; null shows the default Windows
				// cursor in the view.
				if(ReferenceEquals(formCursor, value))
				{
					return;
				}

				formCursor = value;
				if(currentViewMap != null)
				{
					if(currentViewMap.ViewForm != null)
					{
						// Nothing is applied when no view is current, for example after
						// NotifyViewClosed.
						currentViewMap.ViewForm.Cursor = formCursor ?? System.Windows.Forms.Cursors.Default;
					}
				}	
			}
		}


		internal bool IsDoneByEnter
		{
			get{return (flags & ToolFlags.DoneByEnter) == ToolFlags.DoneByEnter;}
		}


		internal virtual bool IsProcessingMouseWheel
		{
			get{return (flags & ToolFlags.ProcessingMouseWheel) == ToolFlags.ProcessingMouseWheel;}
		}


		internal ToolOptionsControl OptionsControl
		{
			get{return optionsControl;}
			set{optionsControl = value;}
		}


		protected bool ShouldCloseToolOptionsWindow
		{
			get
			{
				// A tool flagged PermanentOptionsControl keeps its options window open.
				if((flags & ToolFlags.PermanentOptionsControl) == ToolFlags.PermanentOptionsControl)
				{
					return false;
				}

				return (optionsControl != null);
			}
		}


		// Public method implementation


		public virtual Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			try
			{
				// Abort tool on "Escape"
				// Finish tool on "Enter"
				// Focus tool options on "Space"

				Result result = Result.GoOn;

				// Letters start point-construction helper tools without modifiers; only W needs
				// Ctrl, and it cycles the toggle offsets.
				switch(e.KeyCode)
				{
					case Keys.Escape:
					{
						// The cursor is cleared before the tool ends so no cursor stays on screen.
						UpdateAllViews(ViewUpdateReason.ClearCursor);
						result = Result.Abort;
						break;
					}
					case Keys.Enter:
					{
						UpdateAllViews(ViewUpdateReason.ClearCursor);
						result = Result.Done;
						break;
					}
					case Keys.Space:
					{
						// Space only moves focus when the options window is already shown.
						if(Application.ShowingToolOptionsWindow && optionsControl != null)
						{
							optionsControl.Focus();
						}
						break;
					}
					case Keys.W:
					{
						if(e.Modifiers == Keys.Control)
						{
							ToggleInputMode();
						}
						break;
					}
					case Keys.A:
					{
						Menu_PCOffsetPointClick(this, System.EventArgs.Empty);
						break;
					}
					case Keys.D:
					{
						Menu_PCPointInDistanceClick(this, System.EventArgs.Empty);
						break;
					}
					case Keys.E:
					{
						Menu_PCPointInExtensionClick(this, System.EventArgs.Empty);
						break;
					}
					case Keys.K:
					{
						Menu_PCCoordinatesClick(this, System.EventArgs.Empty);
						break;
					}
					case Keys.L:
					{
						Menu_PCPerpendicularClick(this, System.EventArgs.Empty);
						break;
					}
					case Keys.M:
					{
						Menu_PCMidPointClick(this, System.EventArgs.Empty);
						break;
					}
					case Keys.S:
					{
						Menu_PCIntersectionPointClick(this, System.EventArgs.Empty);
						break;
					}
					case Keys.J:
					{
						Menu_PCAngleAndLengthClick(this, System.EventArgs.Empty);
						break;
					}
					case Keys.R:
					{
						Menu_PCCoordinatesRelClick(this, System.EventArgs.Empty);
						break;
					}
				}

				return result;
			}
			catch (Exception exc)
			{
				// Errors are logged and the tool goes on, so a failing key handler never ends the
				// tool.
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
				return Result.GoOn;
			}
		}


		public virtual Result OnKeyUp(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			return Result.GoOn;
		}


		public virtual Result OnMouseEnter(
			object sender, EventArgs e, IViewMapGeo viewMap)
		{
			UpdateAllViews(ViewUpdateReason.DrawCursor);
			return Result.GoOn;
		}


		public virtual Result OnMouseLeave(
			object sender, EventArgs e, IViewMapGeo viewMap)
		{
			UpdateAllViews(ViewUpdateReason.ClearCursor);
			return Result.GoOn;
		}


		public virtual Result OnMouseMove(
			object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			try
			{
				UpdateCurrentFields(viewMap, e.X, e.Y);
				UpdateSnapInfo();
				if (toolConstraintStack != null)
				{
					// The return value is not used; the point is constrained in place by ref.
					bool newCursorPoint =
						toolConstraintStack.ConstrainPoint(this, ref currentPoint);
				}
				Application.SetCurrentCoordinates(currentPoint);
				SetStatusbarText();

				// Redraws only when the constrained point differs from the previous one.
				if (currentPoint != lastCurrentPoint)
				{
					UpdateAllViews(ViewUpdateReason.ReplaceCursor);
				}

				return Result.GoOn;
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
				return Result.GoOn;
			}
		}


		public virtual Result MouseDownResult()
		{
			return Result.Done;
		}


		public virtual Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			try
			{
				if (IsContextValid(viewMap) == false)
				{ 
					// This can *really* happen under unknown circumstances.
					return Result.GoOn;
				}

				UpdateCurrentFields(viewMap, e.X, e.Y);
				UpdateSnapInfo();
				// The MultiSelectTool offset is added only on mouse down, not in OnMouseMove, and
				// TransferPoint subtracts it again before storing lastTransferPoint, so the next
				// tool receives the point without it.
				currentPoint += externalOffset;

				// A right click updates the point and snap but transfers nothing; the context menu
				// is built later in OnMouseUp.
				if (e.Button == MouseButtons.Right)
				{
					return Result.GoOn;
				}

				// CurrentPoint goes through the virtual getter, so a subclass override decides
				// which point is transferred.
				Result result = TransferPoint(CurrentPoint);

				if(result == Result.Done)
				{
					// Drag info is refreshed only when the transfer finished the tool.
					viewMap.RefreshDragInfoMouseDown(sender, e);
				}

				ShowOptionsControl();

				return result;
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
				return Result.GoOn;
			}
		}


		public virtual Result OnMouseUp(
			object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
		{
			try
			{
				if (e.Button == MouseButtons.Right)
				{
					if(contextMenu != null)
					{
						menu = contextMenu;
						AdaptMenu();
					}
				}

				return Result.GoOn;
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
				return Result.GoOn;
			}
		}


		private void OnPropertiesMenuClick(System.Object sender, System.EventArgs e)
		{
			Menu_PropertiesClick(sender, new DialogEventArgs());
		}


		private void AdaptMenu()
		{
			if(menu == null)
			{
				menu = new ContextMenu();
			}

			MenuItem toolItem = null;
			MenuItem externalMenu = null;

			if(menu.MenuItems.Count > 0)
			{
				// When the first item has no submenu, the incoming menu is a flat list, and all of
				// its items move under a "Tool" entry.
				if(menu.MenuItems[0].MenuItems.Count == 0)
				{
					toolItem = new MenuItem(ResourceHelper.GetString("T_Tool"));
					while(menu.MenuItems.Count > 0 && menu.MenuItems[0] != null)
					{
						// MenuItems.Add takes an item out of its old parent, so index 0 keeps
						// pointing at the next item and the loop drains the menu.
						toolItem.MenuItems.Add(menu.MenuItems[0]);
					}
				}
				else
				{
					toolItem = new MenuItem(ResourceHelper.GetString("T_Tool"));
					externalMenu = new MenuItem(ResourceHelper.GetString("T_HowMenu"));
					// Otherwise the first item's submenu becomes the "Tool" entry; that item and
					// the one after it are removed, and all remaining items go under the how-menu.
					while(menu.MenuItems[0].MenuItems.Count > 0 && menu.MenuItems[0].MenuItems[0] != null)
					{
						toolItem.MenuItems.Add(menu.MenuItems[0].MenuItems[0]);
					}
					menu.MenuItems.Remove(menu.MenuItems[0]);

					if(menu.MenuItems.Count > 0)
					{
						menu.MenuItems.Remove(menu.MenuItems[0]);
					}

					while(menu.MenuItems.Count > 0 && menu.MenuItems[0] != null)
					{
						externalMenu.MenuItems.Add(menu.MenuItems[0]);
					}
				}
			}

			// Cancel always comes first, then Done only for tools flagged DoneByEnter, so Enter
			// and the menu finish in the same way.
			menu.MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_Cancel"), new EventHandler(Menu_CancelClick)));

			if((flags & ToolFlags.DoneByEnter) == ToolFlags.DoneByEnter)
			{
				menu.MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_Done"), new EventHandler(Menu_DoneClick)));
			}

			#region Point Construction

			// The point construction submenu appears unless the tool sets NoPointConstruction; the
			// key shortcuts in OnKeyDown do not check this flag.
			if(!FlagSet.AllFlagsSet(flags, ToolFlags.NoPointConstruction))
			{
				MenuItem sepMenuItem = menu.MenuItems.Add("-");
				int pointConstructionMenuIndex = menu.MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_PointConstruction")));
				menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_Coordinate"), new EventHandler(Menu_PCCoordinatesClick)));
				int coordinatesRelativeMenuItem = menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_CoordinateRelative"), new EventHandler(Menu_PCCoordinatesRelClick)));
				int angleAndLengthMenuItem = menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_DistanceAndAngle"), new EventHandler(Menu_PCAngleAndLengthClick)));
				menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_PointInMiddle"), new EventHandler(Menu_PCMidPointClick)));
				int intersectionPointMenuItem = menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_IntersectionPoint"), new EventHandler(Menu_PCIntersectionPointClick)));
				int offsetMenuItem = menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_OffsetPoint"), new EventHandler(Menu_PCOffsetPointClick)));
				int perpendicularMenuItem = menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_PerpendicularPoint"), new EventHandler(Menu_PCPerpendicularClick)));
				int pointInDistanceMenuItem = menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_PointInDistance"), new EventHandler(Menu_PCPointInDistanceClick)));
				menu.MenuItems[pointConstructionMenuIndex].MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_PointInExtension"), new EventHandler(Menu_PCPointInExtensionClick)));
			}

			#endregion

			if(toolItem != null)
			{
				MenuItem sepMenuItem = menu.MenuItems.Add("-");
				int pointConstructionMenuIndex = menu.MenuItems.Add(toolItem);
			}
			if(externalMenu != null)
			{
				// The how-menu is added only when it has items.
				if(externalMenu.MenuItems.Count > 0)
				{
					menu.MenuItems.Add(externalMenu);
				}
			}

			MenuItem sepMenuItem1 = menu.MenuItems.Add("-");
			int propertiesMenuIndex = menu.MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_Properties"), new EventHandler(OnPropertiesMenuClick)));

			MenuItem sepMenuItem2 = menu.MenuItems.Add("-");
			int exitMenuIndex = menu.MenuItems.Add(new MenuItem(ResourceHelper.GetString("T_CloseView"), new EventHandler(Menu_ExitClick)));
		}


		public virtual Result OnDoubleClick(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			return Result.GoOn;
		}

		public virtual Result OnMouseWheel(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			return Result.GoOn;
		}


		public virtual void Menu_CancelClick(object sender, System.EventArgs e)
		{
			try
			{
				UpdateAllViews(ViewUpdateReason.ClearCursor);

				ToolStack toolStack = document.ToolStack;
				if (toolStack != null)
				{
					// Finish(true) lets a subclass veto the abort by returning GoOn (or a name meaning it), which keeps
					// the tool on the stack.
					Result res = this.Finish(true);
					if (ToolStack.Kind(res) != Result.GoOn)
					{
						Tool tool = toolStack.Pop(res);
					}
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_DoneClick(object sender, System.EventArgs e)
		{
			try
			{
				UpdateAllViews(ViewUpdateReason.ClearCursor);

				ToolStack toolStack = document.ToolStack;
				if (toolStack != null)
				{
					Result res = this.Finish(false);
					if (ToolStack.Kind(res) != Result.GoOn)
					{
						Tool tool = toolStack.Pop(res);
					}
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		/// <summary>
		/// Takes this tool off the document's tool stack when a result that did not come through
		/// the stack (e.g. a point typed in an options control) ends it, as the stack does with the
		/// answer to a clicked point.
		/// </summary>
		public void HandleToolResult(Result result)
		{
			ToolStack toolStack = document.ToolStack;
			if (toolStack != null && result != Result.GoOn)
			{
				toolStack.HandlePoint(this, result);
			}
		}


		public virtual void Menu_ExitClick(object sender, System.EventArgs e)
		{
			try
			{
				UpdateAllViews(ViewUpdateReason.ClearCursor);

				ToolStack toolStack = document.ToolStack;
				if (toolStack != null)
				{
					Result res = this.Finish(true);
					// Exit pops the tool whatever Finish returns.
					Tool tool = toolStack.Pop(Result.Exit);
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_PropertiesClick(object sender, DialogEventArgs e)
		{
			try
			{
				BasePropertiesCollList props = Properties;
				if (props != null)
				{
					// Tools without Properties leave DialogResult unchanged.
					e.DialogResult = props.ShowDialog(Application.MDIWindow);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_PCMidPointClick(object sender, System.EventArgs e)
		{
			try
			{
				ToolMidPoint newTool = new ToolMidPoint(this, document, foil, null);

				ToolStack toolStack = document.ToolStack;
				if(toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_PCAngleAndLengthClick(object sender, System.EventArgs e)
		{
			try
			{
				Vector3 lastPoint = new Vector3();
				Vector3 current = new Vector3();

				// A missing last transfer point falls back to a clone of the current point.
				if(LastTransferPoint != null)
				{
					lastPoint = LastTransferPoint.Clone() as Vector3;
				}
				if(currentPoint != null)
				{
					// current shares the reference with currentPoint rather than taking a copy.
					current = currentPoint;
				}

				if (null == lastPoint)
				{
					lastPoint = current.Clone() as Vector3;
				}

				ToolPointAngleAndLength newTool =
					new ToolPointAngleAndLength(this, document, foil, null, null,
					Tool.ExclusiveMode.Nestable, lastPoint, current);

				ToolStack toolStack = document.ToolStack;

				
				if (toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}

		
		public virtual void Menu_PCIntersectionPointClick(object sender, System.EventArgs e)
		{
			try
			{
				ToolIntersectionPoint newTool = new ToolIntersectionPoint(this, document, foil, null);
				ToolStack toolStack = document.ToolStack;

				if (toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_PCPerpendicularClick(object sender, System.EventArgs e)
		{
			try
			{
				ToolPerpendicularLinePoint newTool =
					new ToolPerpendicularLinePoint(this, document, foil, null);
				ToolStack toolStack = document.ToolStack;

				if (toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_PCPointInDistanceClick(object sender, System.EventArgs e)
		{
			try
			{
				ToolConstraintLinePoint newTool = 
					new ToolConstraintLinePoint(this, document, foil, null, true);
				ToolStack toolStack = document.ToolStack;

				if (toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_PCPointInExtensionClick(object sender, System.EventArgs e)
		{
			try
			{
				ToolConstraintLinePoint newTool =
					new ToolConstraintLinePoint(this, document, foil, null, false);
				ToolStack toolStack = document.ToolStack;

				if (toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_PCCoordinatesClick(object sender, EventArgs e)
		{
			try
			{
				ToolPointCoordinates newTool =
					new ToolPointCoordinates(this, document, foil, null as string, null as Cursor, Tool.ExclusiveMode.Nestable, currentPoint);

				ToolStack toolStack = document.ToolStack;
				if (toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void Menu_PCCoordinatesRelClick(object sender, EventArgs e)
		{
			try
			{
				Vector3 lastPoint = new Vector3();
				Vector3 current = new Vector3();

				if(LastTransferPoint != null)
				{
					lastPoint = LastTransferPoint.Clone() as Vector3;
				}
				if(currentPoint != null)
				{
					current = currentPoint;
				}

				if (null == lastPoint)
				{
					lastPoint = current.Clone() as Vector3;
				}

				ToolPointCoordinates newTool =
					new ToolPointCoordinates(this, document, foil, null as string, null as Cursor, Tool.ExclusiveMode.Nestable, lastPoint, current);

				ToolStack toolStack = document.ToolStack;
				if (toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}

		
		public virtual void Menu_PCOffsetPointClick(object sender, System.EventArgs e)
		{
			try
			{
				ToolPointWithOffset newTool = new ToolPointWithOffset(this, document, foil, null);
				ToolStack toolStack = document.ToolStack;

				if (toolStack != null)
				{
					toolStack.Push(newTool, true);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public static void EnsureVisibiliy(IView view, Type baseObjectType)
		{
			try
			{
				if(view == null)
				{
					return;
				}

				// Only removes the type from the excluded list; InitializeUpdate and
				// FinalizeUpdate bracket the change so one update is sent.
				ViewVisibilitySettings settings = new ViewVisibilitySettings(view.ViewMap.ViewMan);
				int exclIndex = settings.VisibleCategories.ExcludedTypes.IndexOf(baseObjectType);
				if(exclIndex >= 0)
				{
					bool wasSuspended = settings.InitializeUpdate();
					settings.VisibleCategories.ExcludedTypes.RemoveAt(exclIndex);
					settings.FinalizeUpdate(wasSuspended);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(null, exc.StackTrace, LoggingType.ERR);
			}
		}


		// Virtual method implementation


		public virtual Result Finish(bool aborted)
		{
			if (aborted)
			{
				return Result.Abort;
			}
			else
			{
				return Result.Done;
			}
		}


		protected virtual Result TransferPoint(Vector3 point)
		{
			try
			{
				UpdateAllViews(ViewUpdateReason.ClearCursor);

				currentPoint = point;
				if (toolConstraintStack != null)
				{
					// Constraints run after the view is cleared, so the constrained point is what
					// gets stored and what the next draw uses.
					toolConstraintStack.ConstrainPoint(this, ref currentPoint);
				}

				// remove external offset from the currens point before it is handed over to 
				// next tool:
				lastTransferPoint = currentPoint - externalOffset;

				// Subclasses decide through MouseDownResult whether one click finishes the tool;
				// the base returns Done.
				return MouseDownResult();
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
				return Result.GoOn;
			}
		}


		public virtual Result TransferPoint()
		{
			// currentPoint is set before the overload runs, which sets it again from the same
			// value and then constrains it.
			currentPoint = currentTransferPoint;
			return TransferPoint(currentTransferPoint);
		}


		/// <summary>
		/// Takes over the object a nested tool chose (handed over as ResultingObject, after
		/// OnDataReceived); the tool's result decides whether it goes on. The base takes nothing.
		/// </summary>
		public virtual Result TransferObject()
		{
			return Result.GoOn;
		}


		public virtual void ToggleInputMode()
		{
			try
			{
				toggleIndex++;

				// Cycles through the offsets; with the default single zero offset the index always
				// stays 0.
				if (toggleIndex >= toggleOffsets.Count)
				{
					toggleIndex = 0;
				}

				if (toolConstraintStack != null)
				{
					// The offset has changed, so the current point is constrained again before the
					// cursor is redrawn.
					bool angleMightHaveChanged =
						toolConstraintStack.ConstrainPoint(this, ref currentPoint );
				}

				UpdateAllViews(ViewUpdateReason.ReplaceCursor);
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void UpdateAllViews(ViewUpdateReason reason)
		{
			if (startViewMap != null)
			{
				// The start view is preferred for the update; the current view is used only when
				// the tool started without an active view.
				document.UpdateAllViews(reason, startViewMap);
			}
			else
			{
				// Perhaps the tool was not started by the user (View1) but rather
				// perhaps automatically (View2, Engineering Views).
				document.UpdateAllViews(reason, currentViewMap);
			}
		}


		public virtual void SetStatusbarText()
		{
			Application.StatusbarText = string.Empty;
		}


		/// <summary>
		/// Sets the current point to the point handed in here. 
		/// This function shouldn't be called every time. it is 
		/// most efficient to use it whenever a frequency of setting is 
		/// needed that is below the mouse event generation frequency (30-50Hz).
		/// </summary>
		/// <param name="newPos">new position of the current point</param>
		/// <param name="doSnapping">do we want to allow snapping at this point or not</param>
		public virtual void SetCurrentPoint(Vector3 newPos, bool doSnapping)
		{
			try
			{
				// Keeps the old point for change detection; newPos is copied so the caller's
				// vector is not aliased.
				lastCurrentPoint = currentPoint;
				currentPoint = new Vector3(newPos);
				// Needs a current view; a null view ends up in the logged exception.
				currentPixPoint = currentViewMap.WCtoDC(currentPoint);

				// do snapping at this point if not prohibited by user
				if (doSnapping)
				{
					UpdateSnapInfo();
				}

				// apply modified constraints

				if (toolConstraintStack != null)
				{
					bool newCursorPoint =
						toolConstraintStack.ConstrainPoint(this, ref currentPoint);
				}

				Application.SetCurrentCoordinates(currentPoint);
				SetStatusbarText();

				if (currentPoint != lastCurrentPoint)
				{
					UpdateAllViews(ViewUpdateReason.ReplaceCursor);
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		/// <summary>
		/// Remove all eventually added temporary button descriptors. This function should be called by 
		/// a tool when it is unregistered from a view.
		/// </summary>
		public void RemoveAllTemporaryHowButtons()
		{
			// RemoveTemporaryHowButton removes the guid from this same list, so a copy of the
			// guids is iterated instead.
			System.Collections.Generic.List<Guid> guidsToRemove = new System.Collections.Generic.List<Guid>();
			foreach (Guid tempGuid in temporaryHowButtonGuidList)
			{
				guidsToRemove.Add(tempGuid);
			}
			foreach (Guid tempGuid in guidsToRemove)
			{
				RemoveTemporaryHowButton(tempGuid);
			}
		}


		public virtual bool IsContextValid(IViewMapGeo candidateViewMap)
		{
			// Ignore candidateViewMap == null
			if (candidateViewMap == null)
			{
				return false;
			}
			// Returns false for null so drawing and mouse-down ignore events without a view.
			return candidateViewMap.IsValid(startViewMap as IViewMapGeo, this);
		}


		public virtual void DrawCursor(
			Graphics graphics, IViewMapGeo viewMap,
			Vector3 point)
		{
			try
			{
				if (IsContextValid(viewMap) == false)
				{
					return;
				}

				// Draws only when the view's cursor is cleared, so repeated calls never draw the
				// cursor twice.
				if (viewMap.IsCursorCleared == true)
				{
					if (point == null)
					{
						point = currentPoint;
					}

					if (cursor != null)
					{
						cursor.DrawOldCursor = false;
						if (viewMap is ViewMap3D)
						{
							cursor.Draw3D(viewMap, point);
						}
						else
						{
							cursor.Draw(graphics, viewMap, point);
							cursor.DrawSnap(graphics, viewMap, point);
						}
					}

					viewMap.LastPointDrawn = point;
					// The cursor counts as drawn even when this tool has no cursor, so ClearCursor
					// will run next time.
					viewMap.IsCursorCleared = false;
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void ReplaceCursor(Graphics graphics, IViewMapGeo viewMap)
		{
			try
			{
				if (IsContextValid(viewMap) == false)
				{
					return;
				}

				if (viewMap.IsCursorCleared == true)
				{
					if (cursor != null)
					{
						cursor.DrawOldCursor = false;
						ModifyCursorOnReplace(viewMap);
						if (viewMap is ViewMap3D)
						{
							cursor.Draw3D(viewMap, currentPoint);
						}
						else
						{
							cursor.Draw(graphics, viewMap, currentPoint);
							cursor.DrawSnap(graphics, viewMap, currentPoint);
						}
					}

					viewMap.IsCursorCleared = false;
				}
				else if (cursor != null)
				{
					// With a visible cursor the cursor object moves itself from its old drawn
					// position.
					cursor.Replace(graphics, viewMap);
				}

				viewMap.LastPointDrawn = currentPoint;
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void ModifyCursorOnReplace(IViewMapGeo viewMap)
		{
		}


		public virtual void ClearCursor(Graphics graphics, IViewMapGeo viewMap)
		{
			try
			{
				if (IsContextValid(viewMap) == false)
				{
					return;
				}

				if (viewMap.IsCursorCleared == false)
				{
					if (cursor != null)
					{
						cursor.DrawOldCursor = true;
					}

					if (viewMap is ViewMap3D)
					{
						if (cursor != null)
						{
							cursor.Clear3D(viewMap);
						}
					}
					else if (viewMap is ViewMap2D)
					{
						(viewMap as ViewMap2D).Repaint(graphics);
					}

					viewMap.IsCursorCleared = true;
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.ERR);
			}
		}


		public virtual void DrawOldCursor(Graphics graphics, IViewMapGeo viewMap)
		{
			if (IsContextValid(viewMap) == false)
			{
				return;
			}

			if (viewMap.IsCursorCleared == false && cursor != null)
			{
				cursor.DrawOldCursor = false;
				if (viewMap is ViewMap3D)
				{
					cursor.Draw3D(viewMap, viewMap.LastPointDrawn);
				}
				else
				{
					cursor.Draw(graphics, viewMap, viewMap.LastPointDrawn);
					cursor.DrawSnap(graphics, viewMap, viewMap.LastPointDrawn);
				}

				viewMap.IsCursorCleared = false;
			}
		}


		public virtual void OnActivate()
		{
			if (toolConstraintStack != null)
			{
				toolConstraintStack.OnToolActivate(this);
			}

			SetStatusbarText();
			ShowOptionsControl();
		}


		public virtual void OnDataReceived(Result result)
		{
		}


		/// <summary>
		/// Called on the active tool after an undo or redo step of its document.
		/// </summary>
		public virtual void OnUndoRedo(UndoRedo.UndoRedoData undoRedoData)
		{
		}

		public virtual void OnDeactivate()
		{
			if (toolConstraintStack != null)
			{
				toolConstraintStack.OnToolDeactivate(this);
			}

			Application.StatusbarText = string.Empty;

			if(ShouldCloseToolOptionsWindow)
			{
				Application.CloseToolOptionsWindow();
			}
		}


		/// <summary>
		/// Called when the tool leaves the tool stack with its result.
		/// </summary>
		public virtual void OnDeactivate(Result result)
		{
			OnDeactivate();
		}


		/// <summary>
		/// Called when the user changed the tool's properties in its dialog or options control.
		/// </summary>
		public virtual void OnPropertiesChanged(int caseID, DialogEventArgs e)
		{
		}


		public virtual void NotifyViewClosed(IViewMap viewMap)
		{
			// A closed view is released; the start view is kept.
			if(currentViewMap == viewMap)
			{
				currentViewMap = null;
			}
		}


		public static double GetSnapRadiusWC(
			Vector3 point3D, ViewMapGeo viewMapGeo)
		{
			try
			{
				// SnapRadius is in pixels; both snap helpers turn it into world coordinates.
				Int32 snapViewRadius = Application.Settings.Snap.SnapRadius;
				double snapWorldRadius = 0;

				if (viewMapGeo is ViewMap3D)
				{
					// Obtain corresponding 2D position in the viewport
					System.Drawing.Point point2D = viewMapGeo.WCtoDC(point3D);

					// Create another 2D position which is "SnapRadius" pixels away from the former one
					System.Drawing.Point point2DSR =
						new System.Drawing.Point(point2D.X + snapViewRadius, point2D.Y);

					// Ray which passes through the original 3D point
					Ray ray1 = viewMapGeo.GetViewRay(point2D);

					// Ray which passes through the imaginary point on the circle
					Ray ray2 = viewMapGeo.GetViewRay(point2DSR);

					// Intersection point on the first ray
					double s1 = 0;
					// The 3D point is dropped perpendicularly onto its own view ray; that foot is
					// then dropped onto the neighbouring ray, and the gap between the two feet is
					// the world size of the pixel radius at that depth.
					Vector3 iPoint1 = Vector3.PlumbPoint(point3D, ray1.origin, ray1.origin + ray1.direction, ref s1);

					// Imaginary point on the circle
					Vector3 iPoint2 = Vector3.PlumbPoint(iPoint1, ray2.origin, ray2.origin + ray2.direction, ref s1);

					// General distance may be zero in case of extraordinary cases
					if (iPoint2 != null)
					{
						// The result is floored at 0.0005 so a degenerate view never gives a zero
						// snap radius.
						snapWorldRadius = System.Math.Max(0.0005, iPoint1.GetDistanceTo(iPoint2));
					}
				}

				// Generalized case
				else if (viewMapGeo != null)
				{
					Vector3 p0 = viewMapGeo.DCtoWC(new System.Drawing.Point(0, 0));
					// In 2D views the scale is uniform, so the distance between the world points
					// of device pixels (0,0) and (radius,0) gives the world radius.
					snapWorldRadius = viewMapGeo.DCtoWC(new System.Drawing.Point(snapViewRadius, 0)).GetDistanceTo(p0);
				}

				// Returns 0 when viewMapGeo is null.
				return snapWorldRadius;
			}
			catch (Exception exc)
			{
				Logging.Log(null, exc.StackTrace, LoggingType.ERR);
				return 0;
			}
		}


		public static Vector3 GetSnapRadiusDiagonalpoint(
			Vector3 point3D, ViewMapGeo viewMapGeo, bool xNegativ)
		{
			try
			{
				Int32 snapViewRadius = Application.Settings.Snap.SnapRadius;

				if (viewMapGeo is ViewMap3D)
				{
					// 0.70711 is about 1/sqrt(2), so a step of this size along both x and y lies
					// about SnapRadius pixels away diagonally. Example: radius 10 gives 7 pixels
					// each way, about 9.9 pixels in all.
					int diagonalRadius = (int)(snapViewRadius * 0.70711);
					// Obtain corresponding 2D position in the viewport
					System.Drawing.Point point2D = viewMapGeo.WCtoDC(point3D);
					System.Drawing.Point point2DSR;
					if(xNegativ)
					{
						// Create another 2D position which is "SnapRadius" pixels away from the former one
 						point2DSR = new System.Drawing.Point(point2D.X - diagonalRadius , point2D.Y + diagonalRadius);
					}
					else
					{
						// Create another 2D position which is "SnapRadius" pixels away from the former one
 						point2DSR = new System.Drawing.Point(point2D.X + diagonalRadius , point2D.Y + diagonalRadius);
					}

					// Ray which passes through the original 3D point
					Ray ray1 = viewMapGeo.GetViewRay(point2D);

					// Ray which passes through the imaginary point on the circle
					Ray ray2 = viewMapGeo.GetViewRay(point2DSR);

					// Intersection point on the first ray
					double s1 = 0;
					Vector3 iPoint1 = Vector3.PlumbPoint(point3D, ray1.origin, ray1.origin + ray1.direction, ref s1);

					// Imaginary point on the circle
					Vector3 iPoint2 = Vector3.PlumbPoint(iPoint1, ray2.origin, ray2.origin + ray2.direction, ref s1);

					// General distance may be zero in case of extraordinary cases
					if (iPoint2 != null)
					{
						return iPoint2;
					}
				}
				// Returns null for views other than ViewMap3D and when the second foot point
				// cannot be computed.
				return null;
			}
			catch (Exception exc)
			{
				Logging.Log(null, exc.StackTrace, LoggingType.ERR);
				return null;
			}
		}


		// Coarse implementation of option window


		internal void ShowOptionsControl()
		{
			if(optionsControl != null)
			{
				if(!Application.ShowingToolOptionsWindow)
				{
					ToolOptionsWindow ctrl = Application.InitToolOptionsWindow();
					if(ctrl != null)
					{
						// The window is sized to the control and built only when it is not
						// showing; afterwards the active view gets focus back.
						ctrl.Controls.Add(optionsControl);
						ctrl.ClientSize = new Size(optionsControl.Width, optionsControl.Height);
						if (optionsControl.Modal)
							ctrl.ShowDialog();
						else
							ctrl.Show();
						Application.ActivateView(Application.ActiveView);
					}
				}
			}
		}


		/// <summary>
		/// Add another button descriptor to be shown in the how-to bar and remove it later when 
		/// the execution of the tool has been finished.
		/// </summary>
		/// <param name="buttonDescriptor">the temporary how to button descriptor to add</param>
		protected virtual void AddTemporaryHowButton(ButtonDescriptor buttonDescriptor)
		{
			if (buttonDescriptor == null)
			{
				throw new BaseArgumentNullException("Argument 'buttonDescriptor' must not be null.");
			}

			// An empty guid is rejected because removal depends on the guid.
			if (buttonDescriptor.ButtonGuid == System.Guid.Empty)
			{
				throw new BaseArgumentException("The guid of the argument 'buttonDescriptor' must not be empty.", "buttonDescriptor");
			}

			temporaryHowButtonGuidList.Add(buttonDescriptor.ButtonGuid);
			Application.MDIParent.AddTemporaryHowButton(buttonDescriptor);
		}


		/// <summary>
		/// Remove this button descriptor from the how to bar.
		/// </summary>
		/// <param name="buttonDescriptor">the temporary how to button descriptor to remove</param>
		protected virtual void RemoveTemporaryHowButton(ButtonDescriptor buttonDescriptor)
		{
			if (buttonDescriptor != null)
			{
				RemoveTemporaryHowButton(buttonDescriptor.ButtonGuid);
			}
		}


		/// <summary>
		/// Remove the button descriptor with the handed in guid from the how to bar.
		/// </summary>
		/// <param name="guid">the guid of the temporary how to button descriptor to remove</param>
		protected virtual void RemoveTemporaryHowButton(Guid guid)
		{
			// The guid is removed from the list even when it is empty.
			if (guid != System.Guid.Empty)
			{
				Application.MDIParent.RemoveTemporaryHowButton(guid);
			}

			temporaryHowButtonGuidList.Remove(guid);
		}


		protected void ResetToggleOffsets()
		{
			if (toggleOffsets == null)
			{
				toggleOffsets = new Vector3List();
			}

			// A list with more than one offset is cleared back to a single zero offset; a list
			// with exactly one entry keeps it as it is.
			if (toggleOffsets.Count > 1)
			{
				toggleOffsets.Clear();
			}

			if (toggleOffsets.Count == 0)
			{
				int index = toggleOffsets.Add(new Vector3(Vector3.zeroVector));
			}

			toggleIndex = 0;
		}


		protected virtual void CustomizeSnapInfo()
		{
			if (cursor == null)
			{
				return;
			}

			// Customize snapInfo such that the multiselection wires do not snap:

			IMultiSelectionTool multiDragTool = this as IMultiSelectionTool;
			if (multiDragTool != null)
			{
				foreach( MultiSelectionModification mod in multiDragTool.MultiSelection )
				{
					BConstructionalElement ce = mod.TransformableObject as BConstructionalElement;
					if (ce != null)
					{
						ISceneNode node = ce.GetVisualizationObject();
						if (node != null)
						{
							snapInfo.IgnoreObjects.Add(node);
						}
					}
				}
			}

			if (cursor.Cursor3D != null)
			{
				snapInfo.IgnoreObjects.Add(cursor.Cursor3D);
			}
		}

		
		protected virtual void CreateOptionsControl()
		{
		}


		protected virtual void UpdateCurrentFields(
			IViewMapGeo newViewMap, Int32 newMousePosX, Int32 newMousePosY)
		{
			currentViewMap = newViewMap;
			currentPixPoint.X = newMousePosX;
			currentPixPoint.Y = newMousePosY;
			lastCurrentPoint = currentPoint;
			// lastCurrentPoint takes the old reference before currentPoint is replaced by a fresh
			// result, so OnMouseMove can compare the two afterwards and skip a redraw when the
			// point did not move.
			currentPoint = newViewMap.DCtoWC(currentPixPoint);

			if (restrictToWorkingPlane)
			{
				if(newViewMap is ViewMap2D)
				{
					// In a 2D view the unprojected point is forced onto the working plane's z; 3D
					// views keep the z from DCtoWC.
					currentPoint.z = foil.WorkingPlane.PlanePoint.z + workingPlaneOffset;
				}
			}
		}


		/// <summary>
		/// Drops the snap hits whose kind adjustAtObjectFlags leaves out; true when a hit is left
		/// (always, with None).
		/// </summary>
		bool KeepSnapsOnObject(SnapInfo info)
		{
			// The tools' names of the hits they snap at, by kind (SpecialSnapOnGeometry: every kind).
			const SnapOnObjectFlags vertex = SnapOnObjectFlags.Vertex | SnapOnObjectFlags.RepresentantPoint | SnapOnObjectFlags.EndPoint
				| SnapOnObjectFlags.StartPoint | SnapOnObjectFlags.VertPoints | SnapOnObjectFlags.PolygonPoint | SnapOnObjectFlags.SpecialSnapOnGeometry;
			const SnapOnObjectFlags edge = SnapOnObjectFlags.Edge | SnapOnObjectFlags.BoxRim | SnapOnObjectFlags.Measure | SnapOnObjectFlags.SnapPointOnPolys
				| SnapOnObjectFlags.Middle | SnapOnObjectFlags.nTile | SnapOnObjectFlags.SegmentOrEdgePoints | SnapOnObjectFlags.Wall
				| SnapOnObjectFlags.Sides | SnapOnObjectFlags.SpecialSnapOnGeometry;
			const SnapOnObjectFlags face = SnapOnObjectFlags.Face | SnapOnObjectFlags.BoxInterior | SnapOnObjectFlags.SpecialSnapOnGeometry;
			const SnapOnObjectFlags obj = SnapOnObjectFlags.Object | SnapOnObjectFlags.UprightObject | SnapOnObjectFlags.Openings
				| SnapOnObjectFlags.SpecialSnapOnGeometry;
			if (adjustAtObjectFlags == SnapOnObjectFlags.None)
			{
				return true;
			}
			info.RemoveAll(delegate(SnapData data)
			{
				switch (data.Type)
				{
					case SnapData.SnapType.Point:
					case SnapData.SnapType.Intersection:
						return (adjustAtObjectFlags & vertex) == 0;
					case SnapData.SnapType.Line:
					case SnapData.SnapType.DynamicReferenceLine:
						return (adjustAtObjectFlags & edge) == 0;
					case SnapData.SnapType.Plane:
						return (adjustAtObjectFlags & face) == 0;
					default:
						return (adjustAtObjectFlags & obj) == 0;
				}
			});
			return info.Count > 0;
		}

		protected virtual void UpdateSnapInfo()
		{
			// snapInfo is replaced by a new instance every call, so the previous result stays in
			// lastSnapInfo.
			lastSnapInfo = snapInfo;
			snapInfo = new SnapInfo();
			CustomizeSnapInfo();

			// 3D Construction

			IViewMapGeo viewMapGeo = currentViewMap as IViewMapGeo;
			if (viewMapGeo != null && !SuppressSnapping)
			{
				if (viewMapGeo.Snap(currentPoint, snapInfo) && KeepSnapsOnObject(snapInfo))
				{
					if (restrictToWorkingPlane)
					{
						double tempZ = currentPoint.z;
						// Only the first snap hit is used; with restrictToWorkingPlane the z
						// computed by UpdateCurrentFields is kept, so a snap to a 3D point moves
						// the cursor only in x and y.
						currentPoint.CopyValuesFrom( snapInfo[0].SnapPointWC );
						currentPoint.z = tempZ;
					}
					else
					{
						currentPoint.CopyValuesFrom( snapInfo[0].SnapPointWC );
					}
				}
			}
		}
	}
}
