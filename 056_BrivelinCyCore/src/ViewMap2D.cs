/*
 * Maps a flat drawing onto a Windows Forms view and handles its painting, zooming, panning,
 * printing, snapping, picking and mouse gestures. The nested CoordTrans struct holds one scale and
 * one offset per axis and converts between pixel positions and the view manager's coordinates;
 * world positions pass further through ViewMan2D, so every pixel-to-world path runs pixel, then
 * view-manager coordinates, then world. Painting goes through a back-buffer bitmap that DrawAll
 * fills in layers and OnPaint copies to the screen. Printing and image export swap coordTrans for
 * a temporary page-fitted copy and put the screen copy back afterwards. A form timer holds back a
 * plain left press for the double-click time, so a later move, release or double click can still
 * turn it into a drag, a rectangle selection or a double click.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.Serialization;
using System.IO;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Windows.Forms;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Printing;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Settings;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Defines the viewmap of a two dimensional (TORVOLIO) view.
	/// </summary>
	public class ViewMap2D : ViewMapGeo
	{
		//
		//===========================================
		#region public class HookInformation
		/// <summary>
		/// A HookInformation instance keeps the data of a BaseObject-Hook.
		/// </summary>
		public class HookInformation
		{
			/// <summary>
			/// The related base object.
			/// </summary>
			public BaseObject baseObject;
			/// <summary>
			/// The geometric data of the BaseObject-Hook.
			/// </summary>
			public IGeo3D geometry;

			/// <summary>
			/// Creates an instance of the HookInformation class.
			/// </summary>
			/// <param name="baseObject">The related base object.</param>
			/// <param name="geometry">The geometric data of the BaseObject-Hook.</param>
			public HookInformation(BaseObject baseObject, IGeo3D geometry)
			{
				this.baseObject = baseObject;
				this.geometry = geometry;
			}
		}
		#endregion
		//
		//===========================================
		#region public struct CoordTrans
		/// <summary>
		/// Structure of the coordinate system of the ViewMap. <see cref="ViewMap2D"/>
		/// </summary>
		[Serializable]
		public struct CoordTrans : ISerializable
		{
			/// <summary>
			/// Pixels per view-manager unit on x; Construct sets it to a positive fit scale and
			/// scaleY to its negative, which flips the y axis so that larger view-manager y values
			/// appear higher on screen.
			/// </summary>
			private double scaleX;
			private double scaleY;
			/// <summary>
			/// Pixel position of the view-manager origin: a point maps to pixel x = x*scaleX +
			/// offsetX and y = y*scaleY + offsetY, the rule shared by ViewManCtoDC, DCtoViewManC
			/// and GDIPlusMatrix.
			/// </summary>
			private double offsetX;
			private double offsetY;
			/// <summary>
			/// Per-instance record of the last permissive setting. The limits it switches are
			/// static and so shared by every CoordTrans, and the flag is not serialized, so it
			/// reads false again after deserialization.
			/// </summary>
			private bool zoomThresholdPermissive;

			/// <summary>
			/// Constructor.
			/// </summary>
			public CoordTrans(Rectangle viewRect, Vector3 ocMin,
				Vector3 ocMax)
			{
				// Every field gets a value first because a struct constructor must assign all
				// fields before it may call an instance method such as Construct.
				this.scaleX = 1.0;
				this.scaleY = -1.0;
				this.offsetX = 0.0;
				this.offsetY = 0.0;
				this.zoomThresholdPermissive = false;

				this.Construct(viewRect, ocMin, ocMax);
			}
			/// <summary>
			/// Constructor for deserialization.
			/// </summary>
			public CoordTrans(SerializationInfo info, StreamingContext context)
			{
				// Only the two scales and two offsets are read back, under the same names
				// GetObjectData writes; the permissive flag starts false and the shared static
				// limits are left as they are.
				this.offsetX =
					(double)info.GetValue("offsetX", typeof(double));
				this.offsetY =
					(double)info.GetValue("offsetY", typeof(double));
				this.scaleX =
					(double)info.GetValue("scaleX", typeof(double));
				this.scaleY =
					(double)info.GetValue("scaleY", typeof(double));
		
				this.zoomThresholdPermissive = false;
			}

			/// <summary>
			/// Default value with every field zero; converting pixels through a zero scale divides
			/// by zero and gives infinite or NaN coordinates until Construct sets real scales.
			/// </summary>
			public static readonly CoordTrans Empty = new CoordTrans();
			/// <summary>
			/// Smallest absolute scale a zoom may reach in normal mode; zoomThreshold holds the
			/// active limit and is static, so switching it through ZoomThresholdPermissive affects
			/// all instances at once.
			/// </summary>
			private const double NORMAL_ZOOM_THRESHOLD = 0.1;
			private static double zoomThreshold = NORMAL_ZOOM_THRESHOLD;
			/// <summary>
			/// Lower limit used in permissive mode, letting the view zoom out much further before
			/// ZoomFactor refuses.
			/// </summary>
			private const double PERMISSIVE_ZOOM_THRESHOLD = 0.000001;

			/// <summary>
			/// Largest absolute scale a zoom may reach; maxScaleValue holds the active value and,
			/// like zoomThreshold, is set by ZoomThresholdPermissive.
			/// </summary>
			private const double MAX_SCALE_VALUE = 1000 * 100;
			private const double PERMISSIVE_MAX_SCALE_VALUE = 1000 * 100;
			private static double maxScaleValue = MAX_SCALE_VALUE;

			/// <summary>
			/// Sets the origin of the coordinate system.
			/// </summary>
			public void Construct(Rectangle viewRect, Vector3 ocMin,
				Vector3 ocMax)
			{
				// Fits the extent ocMin..ocMax into viewRect with one uniform scale and centres
				// it. Example: a 400 by 200 pixel view and an extent from (0,0) to (100,100): the
				// width ratio 4 would make the extent 400 pixels tall, over 200, so the height
				// ratio 2 is used; the midpoint (50,50) gives offsetX = -100 + 200 = 100 and
				// offsetY = 100 + 100 = 200, so (50,50) lands on pixel (200,100) and y = 100 on
				// pixel row 0.
				double viewWidth = viewRect.Width;
				double viewHeigth = viewRect.Height;
				double ocWidth = Util.Abs(ocMax.x - ocMin.x);
				double ocHeigth = Util.Abs(ocMax.y - ocMin.y);

				// The width ratio is tried first; if it makes the extent taller than the view, the
				// smaller height ratio replaces it so the whole extent fits. A zero-width extent
				// gives an infinite width ratio, which the height test then replaces.
				double scale = viewWidth/ocWidth;
				if((scale*ocHeigth) > viewHeigth)
					scale = viewHeigth/ocHeigth;

				double ocmid_x = ocMin.x + (ocMax.x-ocMin.x)*0.5;
				double ocmid_y = ocMin.y + (ocMax.y-ocMin.y)*0.5;

				double width = (double)viewRect.Width/2.0;
				double height = (double)viewRect.Height/2.0;

				this.scaleX = scale;
				this.scaleY = -scale;
				// offsetX puts the extent midpoint at the view centre; offsetY adds mid*scale
				// instead of subtracting it because scaleY is negative, giving the same centring
				// on the flipped axis.
				this.offsetX = -ocmid_x*scale + width;
				this.offsetY = ocmid_y*scale + height;
			}
			/// <summary>
			/// Multiplies both scales by zoomFactor while keeping the view-manager point at the
			/// view centre fixed. Returns false with a system beep and no change when either
			/// resulting absolute scale would fall below zoomThreshold or exceed maxScaleValue; for
			/// example scaleX 0.15 with factor 0.5 gives 0.075, under the normal 0.1 limit.
			/// </summary>
			public bool ZoomFactor(double zoomFactor, Rectangle viewRect)
			{
				double width = (double)viewRect.Width/2.0;
				double height = (double)viewRect.Height/2.0;
				// The centre point is taken before the scales change, because the offsets below
				// are rebuilt from it.
				Vector2 p = DCtoViewManC(new Vector2(width, height));

				if((Util.Abs(this.scaleX*zoomFactor) < zoomThreshold || Util.Abs(this.scaleY*zoomFactor) < zoomThreshold)
					|| (Util.Abs(this.scaleX*zoomFactor) > maxScaleValue || Util.Abs(this.scaleY*zoomFactor) > maxScaleValue))
				{
					// for acoustic feedback
					bool beepResult = Torvolio.PrilaZo.Win32.User32Api.MessageBeep(48);
					return false;
				}

				// Example: scaleX 2, offsetX 100 and a 400 pixel wide view put x = (200 - 100)/2 =
				// 50 at the centre; factor 2 makes scaleX 4 and offsetX = -50*4 + 200 = 0, and
				// 50*4 + 0 is again pixel 200.
				scaleX *= zoomFactor;
				scaleY *= zoomFactor;

				// -scaleY is the positive magnitude, so this mirrors the x formula on the flipped
				// y axis.
				offsetX = -p.x*scaleX + (double)viewRect.Width/2.0;
				offsetY =
					p.y*(-scaleY)
					+ (double)viewRect.Height/2.0;

				return true;
			}
			/// <summary>
			/// Shifts the picture by PanStep pixels: subtracting from the offset moves every drawn
			/// point that many pixels left (up for PanStepY), bringing content from the right (or
			/// below) into view.
			/// </summary>
			public void PanStepX(int PanStep)
			{
				offsetX -= PanStep;
			}
			public void PanStepY(int PanStep)
			{
				offsetY -= PanStep;
			}
			/// <summary>
			/// Inverse of ViewManCtoDC: x = (pixel - offsetX)/scaleX, written as pixel/scaleX -
			/// offsetX/scaleX; with scaleY negative, pixel rows lower on screen give smaller y.
			/// </summary>
			public Vector2 DCtoViewManC(Point pixPoint)
			{
				double dxoc = 1.0/scaleX;
				double dyoc = 1.0/scaleY;
				double ocx =
					pixPoint.X*dxoc
					+ (-dxoc*offsetX);
				double ocy =
					pixPoint.Y*dyoc
					+ (-dyoc*offsetY);
				return new Vector2(ocx, ocy);
			}
			/// <summary>
			/// Same inverse for fractional pixel positions, used where a sub-pixel point such as
			/// the exact view centre is needed.
			/// </summary>
			public Vector2 DCtoViewManC(Vector2 pixPoint)
			{
				double dxoc = 1.0/scaleX;
				double dyoc = 1.0/scaleY;
				return new Vector2(pixPoint.x*dxoc + (-dxoc*offsetX),
					pixPoint.y*dyoc + (-dyoc*offsetY));
			}
			/// <summary>
			/// Rounds to the nearest whole pixel, so a round trip through DCtoViewManC can move a
			/// point by up to half a pixel's worth of view-manager units.
			/// </summary>
			public Point ViewManCtoDC(Vector2 ocPoint)
			{
				double pix_x = ocPoint.x * scaleX + offsetX;
				double pix_y = ocPoint.y * scaleY + offsetY;
				return new Point(Util.RoundToInt(pix_x),
					Util.RoundToInt(pix_y));
			}
			/// <summary>
			/// Serializer for class CoordTrans.
			/// </summary>
			public void GetObjectData(SerializationInfo info,
				StreamingContext context)
			{
				// Writes exactly the four values the deserialization constructor reads; the
				// permissive flag is not stored.
				info.AddValue("offsetX", this.offsetX);
				info.AddValue("offsetY", this.offsetY);
				info.AddValue("scaleX", this.scaleX);
				info.AddValue("scaleY", this.scaleY);
			}

			/// <summary>
			/// Query for the horizontal scale factor.
			/// </summary>
			public double ScaleX
			{
				get {return this.scaleX;}
			}
			/// <summary>
			/// Query for the vertical scale factor.
			/// </summary>
			public double ScaleY
			{
				get {return this.scaleY;}
			}
			/// <summary>
			/// Query for the horizontal offset.
			/// </summary>
			public double OffsetX
			{
				get {return this.offsetX;}
			}
			/// <summary>
			/// Query for the vertical offset.
			/// </summary>
			public double OffsetY
			{
				get {return this.offsetY;}
			}
			/// <summary>
			/// This property is used for zooming smaller or greater than the given thresholds.
			/// </summary>
			public bool ZoomThresholdPermissive
			{
				get {return this.zoomThresholdPermissive;}
				set
				{
					// Switches the static limits for all CoordTrans values at once, while only
					// this copy's flag changes; because the struct is copied on assignment, other
					// copies keep reporting their own flag.
					zoomThresholdPermissive = value;
					if(zoomThresholdPermissive)
					{
						zoomThreshold = PERMISSIVE_ZOOM_THRESHOLD;
						maxScaleValue = PERMISSIVE_MAX_SCALE_VALUE;
					}
					else
					{
						zoomThreshold = NORMAL_ZOOM_THRESHOLD;
						maxScaleValue = MAX_SCALE_VALUE;
					}
				}
			}
		}
		#endregion
		//
		//===========================================
		#region attribute
		protected CoordTrans coordTrans;

		/// <summary>
		/// Client-sized bitmap that OnPaint draws into before copying it to the window;
		/// OnSizeChanged replaces it on resize and leaves it and backGraphics null while the client
		/// area has zero width or height.
		/// </summary>
		protected Bitmap backBuffer;
		/// <summary>
		/// Graphics for backBuffer; it is disposed and recreated together with the bitmap.
		/// </summary>
		protected Graphics backGraphics;

		//
		// the mouse event information for left button click submission
		//
		protected object mouseDownSender;
		/// <summary>
		/// Left press held back by OnMouseDown while the form timer runs; OnFormTimer replays it as
		/// a click, and OnMouseMove replays it when a drag turns it into a rectangle selection.
		/// </summary>
		protected MouseEventArgs mouseDownEventArgs;
		/// <summary>
		/// Release seen while the held-back press is still pending, so OnFormTimer can replay press
		/// and release in order.
		/// </summary>
		protected object mouseUpSender;
		protected MouseEventArgs mouseUpEventArgs;

		/// <summary>
		/// Joint set between displayed basic objects and those of the corresponding hooks.
		/// </summary>
		protected Dictionary<BaseObject, HookInformation> objHookInfos =
			new Dictionary<BaseObject, HookInformation>();

		/// <summary>
		/// Millimetres per inch, used to turn millimetre sizes into printer pixels with the device
		/// DPI.
		/// </summary>
		private const float MM_PER_INCH = 25.4f;
		/// <summary>
		/// Together with the factor 10 it turns page-setup hundredths of an inch into millimetres:
		/// 800/100*2.54*10 = 203.2 mm.
		/// </summary>
		private const float CM_PER_INCH = 2.54f;

		/// <summary>
		/// Set only while OnPrintPage shows its preview dialog; a call to OnPrintPage during that
		/// time draws straight away with the prepared matrix, clip and page coordTrans instead of
		/// setting them up again.
		/// </summary>
		private bool isPrinting = false;
		/// <summary>
		/// When false, IsPale reports no object as pale, so DrawAll puts every object in its
		/// normal, highlighted or selected layer.
		/// </summary>
		private bool WithCheckPale_ = true;

		/// <summary>
		/// Page-sized pixel rectangle computed by OnPrintPage; it is both the clip and the target
		/// rectangle of the temporary page coordTrans.
		/// </summary>
		private Rectangle clipRectInternal;
		/// <summary>
		/// Visible area in view-manager coordinates while DrawAll runs, exposed through ClipBox;
		/// DrawAll's finally block sets it back to null, also after an exception.
		/// </summary>
		private BBox2 clipBoxInTransition = null;

		/// <summary>
		/// Selected drag point found under the cursor by ShowSelectedDragPoint; compared with
		/// lastCursorDragpoint so the view repaints only when it changes.
		/// </summary>
		private DragPoint appCursorDragpoint;
		private DragPoint lastCursorDragpoint;
		/// <summary>
		/// Drag points hit by the last press; OnMouseUp turns them into a ToolDragging when the
		/// release comes quickly enough.
		/// </summary>
		private DragInformationList lastDragInfo;
		/// <summary>
		/// Time of a press that hit a drag point; DateTime.MinValue means none, which makes the
		/// elapsed time in OnMouseUp far exceed the 300 ms click limit.
		/// </summary>
		private DateTime lastMouseDownTimeStamp = DateTime.MinValue;

		/// <summary>
		/// Per-map copy of DrawUtil.LineStyleTable with its pens created at construction; the DIN
		/// pen code reads its patterns through LineStyleTable.
		/// </summary>
		private DINLineStyleTable lineStyleTable;

		/// <summary>
		/// Page transform offsetting the drawing by the left and top margins in printer pixels,
		/// rebuilt by each OnPrintPage setup.
		/// </summary>
		private Matrix gdiPlusPrintMatrix = new Matrix();
		/// <summary>
		/// Page transform offsetting by the printable area's origin instead; used for drawing while
		/// isPrinting is set.
		/// </summary>
		private Matrix gdiPlusPrintMatrixWOMargins = new Matrix();

		#endregion
		//
		//===========================================
		#region public methods
		/// <summary>
		/// Constructor for a ViewMap2D instance
		/// </summary>
		/// <param name="view">The view, where this view map is shown in</param>
		/// <param name="viewMan">The view manager, which controls the view in general, in particular it provides the documents.</param>
		public ViewMap2D(IView view, ViewMan2D viewMan) : base(view, viewMan)
		{
			// coordTrans starts with zero scales and needs InitViewMap before pixel conversions
			// give finite results; the back buffer is sized to the form's current client area.
			this.coordTrans = new CoordTrans();
			this.backBuffer = new Bitmap(viewForm.ClientRectangle.Width, viewForm.ClientRectangle.Height);
			this.backGraphics = Graphics.FromImage(backBuffer);
			this.lineStyleTable = DrawUtil.LineStyleTable.Clone() as DINLineStyleTable;
			this.lineStyleTable.CreatePens();
		}

		/// <summary>
		/// Query for the coordinate transformation structure. <see cref="ViewMap2D"/>
		/// </summary>
		public CoordTrans CoordinateTransformation
		{
			// Returns a copy of the struct: zooming or panning the returned value changes nothing
			// in the view; InitViewMap(CoordTrans) installs one.
			get {return this.coordTrans;}
		}

		/// <summary>
		/// Initializes the view map. The initial zoom factor is that, it covers
		/// the area given by the input vectors and uses the maximum point
		/// distances in astpect ratio.
		/// </summary>
		public override void InitViewMap(Vector3 wcMin, Vector3 wcMax)
		{
			// Both corners are converted to view-manager coordinates first, because coordTrans
			// fits and converts in that space.
			Rectangle viewRect = viewForm.ClientRectangle;
			Vector3 ocMin = ((ViewMan2D)ViewMan).WCtoViewManC(wcMin);
			Vector3 ocMax = ((ViewMan2D)ViewMan).WCtoViewManC(wcMax);

			if(viewMan is ViewManSection)
			{
				// For a section whose extent has almost no height (under 1e-05), the y range is
				// replaced by one as tall as the extent is wide, starting at the working plane
				// depth; x from 0 to 10 with depth 2 gives y from 2 to 12.
				if(Util.Abs(ocMax.y - ocMin.y) < 1e-05)
				{
					//
					// With the section a degenerated view is taken
					//
					double viewPlaneWidth = Util.Abs(ocMax.x - ocMin.x);
					double depth = WorkingPlane.PlanePoint.z;
					ocMin.y = depth;
					ocMax.y = depth + viewPlaneWidth;
				}
			}
			this.coordTrans.Construct(viewRect, ocMin, ocMax);
		}

		/// <summary>
		/// Converts device coordinates into world space coordinates.
		/// See Coordinate System.
		/// </summary>
		public override Vector3 DCtoWC(Point pixPoint)
		{
			// Pixel to view-manager coordinates through coordTrans, then to world through the view
			// manager; without a ViewMan2D the result is a zero vector.
			Vector3 p = new Vector3(this.coordTrans.DCtoViewManC(pixPoint));
			ViewMan2D vm = this.ViewMan2D;
			if(vm != null)
			{
				return vm.ViewManCtoWC(p);
			}
			return new Vector3();
		}

		/// <summary>
		/// Converts world space coordinates into device coordinates.
		/// See also Coordinate System.
		/// </summary>
		public override System.Drawing.Point WCtoDC(Vector3 worldPoint)
		{
			// Without a ViewMan2D the world point is not converted, and the pixel of the
			// view-manager origin is returned.
			Vector3 ocPoint = Vector3.zeroVector;
			ViewMan2D vm = this.ViewMan2D;
			if(vm != null)
			{
				ocPoint = vm.WCtoViewManC(worldPoint);
			}
			return this.coordTrans.ViewManCtoDC(new Vector2(ocPoint.x, ocPoint.y));
		}

		/// <summary>
		/// Does nothing for a missing or hidden control, so no repaint or cursor drawing targets an
		/// invisible window.
		/// </summary>
		public override void UpdateView(ViewUpdateReason reason, IViewMap viewMap)
		{
			Control control = this.ViewControl;
			if(control == null)
			{
				return;
			}
			if(!control.Visible)
			{
				return;
			}
			// InvalidateView and EntireView (the window's Refresh view button) repaint synchronously
			// with Invalidate followed by Update. The other reasons draw the cursor directly on a
			// temporary Graphics.
			if(reason == ViewUpdateReason.InvalidateView || reason == ViewUpdateReason.EntireView)
			{
				control.Invalidate();
				control.Update();
				return;
			}

			// The remaining reasons draw on a short-lived Graphics from the control, disposed when
			// the overload returns.
			using(Graphics graphics = control.CreateGraphics())
				UpdateView(reason, viewMap, graphics);
		}
		public override void UpdateView(ViewUpdateReason reason,
			IViewMap viewMap, Graphics graphics)
		{
			// Only the four cursor reasons draw; every other reason returns at once.
			switch(reason)
			{
				case ViewUpdateReason.ClearCursor:
					// IsCursorCleared guards against clearing twice; the flag is set here and
					// cleared elsewhere once the cursor is drawn again.
					if(!this.IsCursorCleared)
					{
						this.ToolStack.ClearCursor(graphics, this);
						this.cursorCleared = true;
					}
					break;
				case ViewUpdateReason.ReplaceCursor:
					this.ToolStack.ReplaceCursor(graphics, this);
					break;
				case ViewUpdateReason.DrawCursor:
					this.ToolStack.DrawCursor(graphics, this);
					break;
				case ViewUpdateReason.DrawOldCursor:
					this.ToolStack.DrawOldCursor(graphics, this);
					break;
				default: return;
			}
		}
		/// <summary>
		/// Chooses between printing at once and first letting the user place a print area:
		/// listeners may abort through returnValueAbort, page setup must be confirmed, and then the
		/// drawing size is compared with the paper.
		/// </summary>
		public override void Print()
		{
			Printing.PrintDocument printDoc = Application.PrintDocument;
			if(printDoc == null)
				return;

			PrintViewEventArgs printViewEventArgs = new PrintViewEventArgs(printDoc, this);
			printDoc.OnBeforePrintView(printViewEventArgs);

			if(printViewEventArgs.returnValueAbort)
				return;

			if(!printDoc.ShowPageSetup(true))
				return;

			PageSettings pageSettings = printDoc.DefaultPageSettings;
			if(pageSettings == null)
				return;

			RectangleF printableArea = pageSettings.PrintableArea;

			// For a landscape page the printable area is made wider than tall by swapping its
			// sides when needed.
			if(pageSettings.Landscape)
			{
				if(printableArea.Width < printableArea.Height)
				{
					float f = printableArea.Width;
					printableArea.Width = printableArea.Height;
					printableArea.Height = f;
				}
			}
			// Margins are in hundredths of an inch like the printable area; the area is moved by
			// the left and top margins and shrunk by both pairs.
			printableArea.Offset(pageSettings.Margins.Left, pageSettings.Margins.Top);
			printableArea.Width -=
				(pageSettings.Margins.Left + pageSettings.Margins.Right);
			printableArea.Height -=
				(pageSettings.Margins.Top + pageSettings.Margins.Bottom);

			BBox2 rect = this.GetOverallRect();
			double drawingHeigthInMM = 0.0;
			double drawingWidthInMM = 0.0;
			if(!rect.IsEmpty)
			{
				// Drawing extent converted through the view manager's Scale into the figures
				// compared with the paper millimetres; an empty overall rectangle leaves both at
				// zero, so it always counts as fitting.
				drawingHeigthInMM = rect.Height/((ViewMan2D)ViewMan).Scale*1000.0;
				drawingWidthInMM = rect.Width/((ViewMan2D)ViewMan).Scale*1000.0;
			}

			// Hundredths of an inch to millimetres (divide by 100, times 2.54, times 10);
			// imageMargins holds the paper height, e.g. 800 gives 203.2 mm.
			double imageMargins = (printableArea.Height)/100.0*2.54*10.0;
			double imageWidthInMM = (printableArea.Width)/100.0*2.54*10.0;

			// More than 0.5 mm too large in either direction: a paper-sized area, converted back
			// to drawing units, is centred on the world origin and handed to ToolPrintArea for the
			// user to place; otherwise the view is printed directly.
			if( ((drawingHeigthInMM - imageMargins) > 0.5) || ((drawingWidthInMM - imageWidthInMM) > 0.5))
			{
				double xSize = imageWidthInMM/1000.0*((ViewMan2D)ViewMan).Scale;
				double ySize = imageMargins/1000.0*((ViewMan2D)ViewMan).Scale;

				// set to be initial - the origin was in the middle
				Vector2 areaMin = new Vector2();
				Vector2 areaMax = new Vector2();
				areaMin.x = -(xSize)/2;
				areaMin.y = -(ySize)/2;
				areaMax.x = (xSize)/2;
				areaMax.y = (ySize)/2;

				// translate to the origin of the world coordinates
				Vector2 drawingCenter = this.ToViewManC(new Vector3(0,0,0));
				areaMin.Translate(drawingCenter);
				areaMax.Translate(drawingCenter);

				ToolPrintArea printAreaTool = new ToolPrintArea(view.Document, activeFoil, areaMin, areaMax);

				this.ToolStack.Push(printAreaTool, true);
			}
			else
			{
				printDoc.PrintView(this);
			}
		}
		/// <summary>
		/// While the application prints, only the existing back buffer is copied to the window and
		/// nothing is redrawn.
		/// </summary>
		public override void OnPaint(Object sender, PaintEventArgs e)
		{
			if(e.Graphics == null)
				return;

			if(Application.IsPrinting)
			{
				this.Repaint(e.Graphics);
				return;
			}

			Graphics graphics = null;
			// Only the invalid region is cleared and redrawn in the back buffer, but the whole
			// buffer is copied, so areas outside the region show what the buffer already holds.
			Rectangle clipRect = e.ClipRectangle;
			graphics = this.backGraphics;

			// A null back buffer (zero-size window) or an empty clip region skips painting.
			if (graphics == null || clipRect.Width == 0 || clipRect.Height == 0)
				return;

			// The region is cleared with the view form's BackColor before objects are drawn on it.
			using (Brush brush = new SolidBrush(((Form)view).BackColor))
			{
				graphics.FillRectangle(brush, clipRect);
			}
			this.DrawAll(graphics, clipRect);

			e.Graphics.DrawImageUnscaled(backBuffer, 0, 0);
			graphics = e.Graphics;

			// A cursor that was shown is drawn again over the copied image with DrawOldCursor,
			// since the copy painted over it.
			if(!this.IsCursorCleared)
			{
				UpdateView(ViewUpdateReason.DrawOldCursor, null, graphics);
			}
		}
		/// <summary>
		/// Keeps the back buffer exactly the size of the client area: the same size returns at
		/// once; otherwise the old bitmap and graphics are disposed, new ones are made and the form
		/// repaints synchronously.
		/// </summary>
		public override void OnSizeChanged(Object sender, EventArgs e)
		{
			if(viewForm == null)
				return;

			if(this.backBuffer != null)
			{
				if(this.backBuffer.Width == viewForm.ClientRectangle.Width
					&& this.backBuffer.Height == viewForm.ClientRectangle.Height)
				{
					return;
				}
				else
				{
					if(this.backGraphics != null)
						this.backGraphics.Dispose();
					this.backBuffer.Dispose();
				}
			}
			// A Bitmap needs a positive width and height, so a zero-size client area leaves both
			// null; OnPaint and Repaint return early on null.
			if (viewForm.ClientRectangle.Width == 0 || viewForm.ClientRectangle.Height == 0)
			{
				this.backBuffer = null;
				this.backGraphics = null;
				return;
			}
			this.backBuffer = new Bitmap(viewForm.ClientRectangle.Width, viewForm.ClientRectangle.Height);
			this.backGraphics = Graphics.FromImage(this.backBuffer);
			viewForm.Invalidate();
			viewForm.Update();
		}
		/// <summary>
		/// Base handling runs first; the buffers are then released and set to null so later paint
		/// calls return early.
		/// </summary>
		public override void OnClosed(Object sender, EventArgs e)
		{
			base.OnClosed(sender, e);

			if(backBuffer != null)
				backBuffer.Dispose();

			if(backGraphics != null)
				backGraphics.Dispose();

			this.backBuffer = null;
			this.backGraphics = null;
		}
		/// <summary>
		/// Routes a click, immediate or replayed from the held-back press, into the base class
		/// press handling rather than into this class's OnMouseDown.
		/// </summary>
		public virtual void OnViewClick(Object sender, MouseEventArgs e)
		{
			base.OnMouseDown(sender, e);
		}
		/// <summary>
		/// Turns a press made with an empty tool stack into a gesture. Every move clears the drag
		/// timestamp so OnMouseUp no longer treats the release as a quick click on a drag point.
		/// Only left-button moves with a form timer start tools: drag points first, then moving
		/// selected objects under the cursor, otherwise a rectangle selection that replays the
		/// held-back press.
		/// </summary>
		public override void OnMouseMove(Object sender, MouseEventArgs e)
		{
			ToolStack toolStack = this.ToolStack;
			this.lastMouseDownTimeStamp = DateTime.MinValue;
			if(toolStack.IsEmpty)
			{
				if(this.dragStarting)
				{
					// Moves shorter than 3 pixels from the press are ignored so hand jitter starts
					// no drag; 2 by 2 pixels is 2.83 and returns, 3 by 0 goes on. After the first
					// longer move dragStarting is cleared and the check is skipped.
					int moveX = e.X - this.mousePos.X;
					int moveY = e.Y - this.mousePos.Y;
					double diagonalMouseDistance = Math.Sqrt((moveX*moveX) + (moveY*moveY));
					if(diagonalMouseDistance < 3.0)
					{
						return;
					}
					this.dragStarting = false;
				}

				if(e.Button == MouseButtons.Left && this.View.FormTimer != null)
				{
					// Stopping the timer cancels the replay of the held-back click; from here the
					// press becomes a drag, move or selection instead.
					this.View.FormTimer.Stop();

					ObjectDetectionArgs args = new ObjectDetectionArgs();

					DragInformationList dragInfo =
						this.DragpointUnderCursor(new Point(e.X, e.Y),
						toolStack.Document.SelectedObjects, args);

					// A hit drag point of a selected object starts ToolDragging with the points
					// found.
					if(dragInfo != null)
					{
						if(toolStack.IsEmpty)
						{
							if(toolStack.Document != null)
							{
								Tool dragTool = new ToolDragging(toolStack.Document,
									this.activeFoil, dragInfo, false, false, true);
								toolStack.Push(dragTool, true);
							}
						}
					}
					else
					{
						//
						// if already selected an object crosses the second time
						// the cursor, we will move it too.
						//
						bool selectAnotherObjectUnderCursor = false;
						// Checks whether any selected object is among the objects under the
						// cursor; only then is a move started instead of a selection.
						if(toolStack.Document.SelectedObjects.Count > 0)
						{
							BaseObjectCollList objectUnderCursor = 
								this.ObjectsUnderCursor(new Point(e.X, e.Y), args);
							if(objectUnderCursor != null)
							{
								foreach(IBaseObject selectedObject in toolStack.Document.SelectedObjects)
								{
									if(objectUnderCursor.Contains(selectedObject))
									{
										selectAnotherObjectUnderCursor = true;
										break;
									}
								}
							}
						}
						if(toolStack.IsEmpty && (toolStack.Document != null) && selectAnotherObjectUnderCursor)
						{
							// Counts the selected objects movable along any axis and remembers the
							// first; a single movable object may supply its own mutation tool, and
							// ToolMove is used when it supplies none or several objects move.
							int movableObjCount = 0;
							BaseObject movableObject = null;
							foreach(IBaseObject obj in toolStack.Document.SelectedObjects)
							{
								if( obj.IsMutableBy(Modifications.MoveX) ||
									obj.IsMutableBy(Modifications.MoveY) ||
									obj.IsMutableBy(Modifications.MoveZ))
								{
									movableObjCount++;
									if(movableObject == null)
										movableObject = obj as BaseObject;
								}
							}
							if(movableObjCount > 0)
							{
								Tool tool = null;

								if(movableObjCount == 1 && movableObject != null)
								{
									tool = movableObject.GetMutationTool(Modifications.MoveX |
										Modifications.MoveY | Modifications.MoveZ);
								}
								if(tool == null)
								{
									tool = new ToolMove(toolStack.Document,
										this.activeFoil, false, false, true);
								}
								toolStack.Push(tool, true);
							}
						}
						else if(!selectAnotherObjectUnderCursor)
						{
							// With no selected object under the cursor and a stored press, a
							// rectangle selection is pushed (multi-select for left, pan mode for
							// middle) and the held-back press is replayed into it through
							// OnViewClick, so the rectangle starts where the button went down.
							if(toolStack.IsEmpty && (this.mouseDownSender != null)
								&& (this.mouseDownEventArgs != null))
							{
								if(this.mouseDownEventArgs.Button == MouseButtons.Left)
								{
									toolStack.Push(new ToolSelect(this.View.Document,
										ToolSelect.BehaviourFlags.MultiSelect |
											ToolSelect.BehaviourFlags.RectSelect),
										true);
								}
								else if(this.mouseDownEventArgs.Button == MouseButtons.Middle)
								{
									toolStack.Push(new ToolSelect(this.View.Document,
										ToolSelect.BehaviourFlags.RectSelect |
											ToolSelect.BehaviourFlags.PanMode),
										true);
								}
								this.OnViewClick(this.mouseDownSender, this.mouseDownEventArgs);
							}
						}
						base.OnMouseMove(sender, e);
					}
				}
				else
					base.OnMouseMove(sender, e);
			}
			else
				base.OnMouseMove(sender, e);
		}
		/// <summary>
		/// Looks for the drag point under the cursor only while no tool is active;
		/// DragpointUnderCursor marks hit points IsSelected and the last marked one is kept. When
		/// it differs from the previous one the view is invalidated so the shown point follows the
		/// cursor.
		/// </summary>
		protected override void ShowSelectedDragPoint(Object sender, MouseEventArgs e)
		{
			if(this.ViewMan != null)
			{
				ToolStack toolStack = this.ToolStack;
				this.appCursorDragpoint = null;
				if(toolStack.IsEmpty)
				{
					ObjectDetectionArgs args = new ObjectDetectionArgs();
					DragInformationList dragInfo =
						this.DragpointUnderCursor(new Point(e.X, e.Y),
						toolStack.Document.SelectedObjects, args);

					if(dragInfo != null && dragInfo.Count > 0)
					{
						foreach(DragInformation di in dragInfo)
						{
							foreach(DragPoint dp in di.Points)
							{
								if(dp.IsSelected)
								{
									this.appCursorDragpoint = dp;
								}
							}
						}
					}
				}

				if(this.appCursorDragpoint != this.lastCursorDragpoint)
				{
					this.lastCursorDragpoint = this.appCursorDragpoint;
					this.UpdateView(ViewUpdateReason.InvalidateView, this);
				}
			}
		}
		/// <summary>
		/// In metric drawings the GeoTools are very sensitive to the hit radius (barely 0 to 10).
		/// Serveral times the GeoTools disappear while moving the mouse, because the hit radius is too small for a very small object.
		/// This function helps to refresh the actually hit info - in these situations, after mouse down and maybe a second before mouse up.
		/// </summary>
		public override void RefreshDragInfoMouseDown(object sender, MouseEventArgs e)
		{
			// Recomputes lastDragInfo for the current position. A hit resets the timestamp to
			// DateTime.MinValue, so the 300 ms test in OnMouseUp fails for this press and no
			// ToolDragging is started from it.
			ToolStack toolStack = this.ToolStack;
			if(toolStack != null)
			{
				this.lastDragInfo =
				this.DragpointUnderCursor(new Point(e.X, e.Y),
					toolStack.Document.SelectedObjects, new ObjectDetectionArgs());
				if(this.lastDragInfo != null)
				{
					this.lastMouseDownTimeStamp = DateTime.MinValue;
				}
			}
		}
		/// <summary>
		/// Records the drag points under the press and stamps the time only on a hit. A plain left
		/// press with no tool and no Shift is held back for the system double-click time; Shift,
		/// other buttons, an active tool or a missing timer send the click through OnViewClick at
		/// once. The pixel position and dragStarting feed the 3 pixel threshold in OnMouseMove.
		/// </summary>
		public override void OnMouseDown(Object sender, MouseEventArgs e)
		{
			ToolStack toolStack = this.ToolStack;
			this.lastDragInfo =
				this.DragpointUnderCursor(new Point(e.X, e.Y),
					toolStack.Document.SelectedObjects, new ObjectDetectionArgs());
			if(this.lastDragInfo != null)
			{
				this.lastMouseDownTimeStamp = DateTime.Now;
			}
			// Any earlier held-back press is dropped, so only the latest can be replayed.
			this.mouseDownSender = null;
			this.mouseDownEventArgs = null;
			if(toolStack.IsEmpty && e.Button == MouseButtons.Left)
			{
				if((Control.ModifierKeys & Keys.Shift) != Keys.Shift)
				{
					if(this.View.FormTimer != null)
					{
						this.mouseDownSender = sender;
						this.mouseDownEventArgs = e;

						// The interval equals the double-click time, so OnFormTimer fires only if
						// no double click stopped the timer first.
						this.View.FormTimer.Interval = SystemInformation.DoubleClickTime;
						this.View.FormTimer.Start();
					}
				}
				else
					OnViewClick(sender, e);
			}
			else
				OnViewClick(sender, e);
				
			this.mousePos.X = e.X;
			this.mousePos.Y = e.Y;
			this.dragStarting = true;
		}
		/// <summary>
		/// Base handling runs first. A left release within 300 ms of a press on a drag point starts
		/// ToolDragging and returns, skipping the context menu and the tool stack's release. Press
		/// at t and release at t + 120 ms qualifies; a move in between set the stamp to MinValue
		/// and the span becomes huge.
		/// </summary>
		public override void OnMouseUp(Object sender, MouseEventArgs e, ContextMenu contextMenu)
		{
			ToolStack toolStack = this.ToolStack;
			if(toolStack == null)
			{
				base.OnMouseUp(sender, e, contextMenu);
				return;
			}

			base.OnMouseUp(sender, e, contextMenu);

			if(e.Button == MouseButtons.Left)
			{
				if(this.lastDragInfo != null)
				{
					TimeSpan timeTohoverValue =
						new TimeSpan(DateTime.Now.Ticks - this.lastMouseDownTimeStamp.Ticks);
					lastMouseDownTimeStamp = DateTime.MinValue;
					if(timeTohoverValue.TotalMilliseconds < 300) // Assume that a click need less than 300 ms.
					{
						if(toolStack.IsEmpty)
						{
							if(toolStack.Document != null)
							{
								if(View.FormTimer != null)
									View.FormTimer.Stop();

								Tool dragTool = new ToolDragging(toolStack.Document,
									this.activeFoil, this.lastDragInfo, false, false, false);

								// set initial point to determine changes
								dragTool.SetCurrentPoint(DCtoWC(this.currentMousePos), true);

								// push new tool
								toolStack.Push(dragTool, true);

								return;
							}
						}
					}
				}
			}

			if(e.Button == MouseButtons.Right)
			{
				if(contextMenu != null)
				{
					// Save entries appear only with a selection; the mesh entry needs exactly two
					// selected objects, one BMeshObject and one BSymbol, in either order.
					if(view.Document.SelectedObjects.Count > 0)
					{
						contextMenu.MenuItems.Add(
							R.fileOptionsString);

						MenuItem menuItem = null;

						// build up tag-menu items
						bool showTagMenu = false;
						if(view.Document.SelectedObjects.Count == 2)
						{
							IBaseObject firstSelected = view.Document.SelectedObjects[0];
							IBaseObject secondSelected = view.Document.SelectedObjects[1];
							if((firstSelected is BMeshObject && secondSelected is BSymbol) ||
								(secondSelected is BMeshObject && firstSelected is BSymbol))
							{
								showTagMenu = true;
							}
						}

						if(showTagMenu)
						{
							menuItem = new MenuItem(
								ResourceHelper.GetString(R.saveViewObjectToMesh),
								new System.EventHandler(this.SaveToMeshViewObjectHook),
								Shortcut.None);
							contextMenu.MenuItems.Add(menuItem);
						}
						menuItem = new MenuItem(
							ResourceHelper.GetString(R.saveSelectedObject),
							new System.EventHandler(this.HandleSaveContextMenuItem),
							Shortcut.None);
						contextMenu.MenuItems.Add(menuItem);
					}
					// CompleteContextMenu runs whether or not objects were selected.
					CompleteContextMenu(contextMenu);
				}
			}

			toolStack.OnMouseUp(sender, e, this, contextMenu);

			// While the timer still runs the press is pending, so the release is stored for
			// OnFormTimer to replay after it; otherwise any stored release is cleared. A replayed
			// release runs with the timer stopped and therefore clears the fields.
			if(this.View.FormTimer != null)
			{
				if(this.View.FormTimer.Enabled)
				{
					this.mouseUpSender = sender;
					this.mouseUpEventArgs = e;
				}
				else
				{
					this.mouseUpSender = null;
					this.mouseUpEventArgs = null;
				}
			}
			else
			{
				this.mouseUpSender = null;
				this.mouseUpEventArgs = null;
			}
		}
		/// <summary>
		/// Stopping the timer keeps the held-back press and release from being replayed after the
		/// double click.
		/// </summary>
		public override void OnDoubleClick(Object sender, EventArgs e)
		{
			if(this.View.FormTimer != null)
				this.View.FormTimer.Stop();

			base.OnDoubleClick(sender, e);
		}
		/// <summary>
		/// Fires when the double-click time passes without a double click: the held-back press is
		/// replayed, then a stored release with a null context menu, so no menu items are added
		/// during the replay.
		/// </summary>
		public override void OnFormTimer(Object sender, EventArgs e)
		{
			if(this.View.FormTimer != null)
			{
				this.View.FormTimer.Stop();

				ToolStack toolStack = this.ToolStack;
				if(this.mouseDownSender != null && this.mouseDownEventArgs != null)
				{
					OnViewClick(this.mouseDownSender, this.mouseDownEventArgs);
				}
				if(this.mouseUpSender != null && this.mouseUpEventArgs != null)
				{
					OnMouseUp(this.mouseUpSender, this.mouseUpEventArgs, null);
				}
			}
		}
		/// <summary>
		/// Method is called while doing the print job
		/// </summary>
		public override void OnPrintPage(Object sender, PrintPageEventArgs e)
		{
			// Lays out one page: picks a drawing area, builds a page coordTrans that fits it into
			// the printable area in printer pixels, draws, and in every case puts back the screen
			// coordTrans and the graphics state.
			if(e == null || e.Graphics == null)
				return;

			// Pass while isPrinting is set: draws with the stored matrix, clip and page transform
			// only, logging any exception so the caller carries on.
			if(this.isPrinting)
			{
				GraphicsState state = e.Graphics.Save();
				try
				{
					e.Graphics.Transform = this.gdiPlusPrintMatrixWOMargins;
					e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
					e.Graphics.SmoothingMode = SmoothingMode.HighQuality;
					e.Graphics.PageUnit = GraphicsUnit.Pixel;
					e.Graphics.SetClip(this.clipRectInternal);
					this.DrawAll(e.Graphics, this.clipRectInternal);
					e.Graphics.Flush(FlushIntention.Flush);
				}
				catch(Exception ex)
				{
					Torvolio.PrilaZo.Logging.Log(this, ex.Message + ex.StackTrace);
				}
				finally
				{
					e.Graphics.Restore(state);
				}
				return;
			}
			GraphicsState original = e.Graphics.Save();
			// coordTrans is a struct, so this saves a full copy that the finally block puts back
			// for the screen view.
			CoordTrans origCoordTrans = this.coordTrans;
			this.clipRectInternal = new Rectangle(0,0,0,0);
			// 
			// get pages-information
			//
			try
			{
				// DPI is truncated to whole numbers; it converts hundredths of an inch and
				// millimetres into printer pixels below.
				int dpix = (int)e.Graphics.DpiX;
				int dpiy = (int)e.Graphics.DpiY;
				RectangleF printableArea = e.PageSettings.PrintableArea;
				if(e.PageSettings.Landscape)
				{
					if(printableArea.Width < printableArea.Height)
					{
						float f = printableArea.Width;
						printableArea.Width = printableArea.Height;
						printableArea.Height = f;
					}
				}
				int leftMargin = e.PageSettings.Margins.Left;
				int topMargin = e.PageSettings.Margins.Top;

				printableArea.Offset(e.PageSettings.Margins.Left,
					e.PageSettings.Margins.Top);
				printableArea.Width -= (e.PageSettings.Margins.Left
					+ e.PageSettings.Margins.Right);
				printableArea.Height -= (e.PageSettings.Margins.Top
					+ e.PageSettings.Margins.Bottom);

				if(this.viewForm == null)
					this.viewForm = this.view as Form;
				// ignored rect
				Rectangle viewRect = this.viewForm.ClientRectangle;
				BBox2 visibleRect =
					new BBox2(new Vector2(coordTrans.DCtoViewManC(
							new Point(viewRect.Left, viewRect.Bottom))),
							new Vector2(coordTrans.DCtoViewManC(
							new Point(viewRect.Right, viewRect.Top))));

				BBox2 rect = this.GetOverallRect();
				double drawingHeigthInMM = 0.0;
				double drawingWidthInMM = 0.0;
				if(!rect.IsEmpty)
				{
					drawingHeigthInMM = rect.Height
						/((ViewMan2D)ViewMan).Scale*1000.0;
					drawingWidthInMM = rect.Width
						/((ViewMan2D)ViewMan).Scale*1000.0;
				}

				// Paper height and width in millimetres from hundredths of an inch, then in
				// printer pixels: 800 hundredths is 203.2 mm, which at 600 DPI is 203.2/25.4*600 =
				// 4800 pixels.
				double imageMargins = (printableArea.Height)/100.0*CM_PER_INCH*10.0;
				double imageWidthInMM = (printableArea.Width)/100.0*CM_PER_INCH*10.0;

				int height = (int)((imageMargins)/MM_PER_INCH*dpiy);
				int width = (int)((imageWidthInMM)/MM_PER_INCH*dpix);

				// Printable-area origin in printer pixels, used by gdiPlusPrintMatrixWOMargins.
				int leftOffsetDpi = (int)(printableArea.Left/100.0*dpix);
				int topOffsetDpi = (int)(printableArea.Top/100.0*dpiy);

				// translate into device coordinates
				this.clipRectInternal = new Rectangle(0,0,width,height);

				// Paper size converted back into drawing units through Scale, the inverse of the
				// drawing-to-millimetre step above.
				double xSize = imageWidthInMM/1000.0*((ViewMan2D)ViewMan).Scale;
				double ySize = imageMargins/1000.0*((ViewMan2D)ViewMan).Scale;
				Vector3 areaMin =
					new Vector3();
				Vector3 areaMax =
					new Vector3();

				if( ((drawingHeigthInMM - imageMargins) > 0.5 )
					|| ((drawingWidthInMM - imageWidthInMM) > 0.5) )
				{
					// the drawing is larger than the paper: use the print area,
					// if it has the size of the paper, otherwise the entire drawing
					BBox2 printArea =
						Application.PrintDocument.PrintArea;
					// A stored print area counts only if its size equals the current paper size
					// within 1e-05; if the paper size differs from the one it was made for, the
					// whole drawing's bounding box is used instead.
					if(	(printArea == null)
						|| (Util.Abs(printArea.Height
							- ySize) > 1e-05)
						|| (Util.Abs(printArea.Width
							- xSize) > 1e-05))
					{
						//take the overall bounding box from the drawing
						areaMin.x = rect.min.x;
						areaMin.y = rect.min.y;
						areaMax.x = rect.max.x;
						areaMax.y = rect.max.y;
					}
					else
					{
						// The stored area is shifted by the negated view-manager position of the
						// world origin, undoing the shift Print applied when centring the area on
						// that origin.
						Vector2 displacement = this.ToViewManC(new Vector3(0,0,0));
						printArea.Translate(-displacement);
						areaMin.x = printArea.min.x;
						areaMin.y = printArea.min.y;
						areaMax.x = printArea.max.x;
						areaMax.y = printArea.max.y;
					}
				}
				else if(rect.IsEmpty)
				{
					// the rect is empty --> must use the current crosshair position!
					areaMin.x = -xSize/2;
					// An empty drawing gets a paper-sized area centred on view-manager coordinate
					// 0,0.
					areaMin.y = -ySize/2;
					areaMax.x = xSize/2;
					areaMax.y = ySize/2;
				}
				else
				{
					// use the center of the drawing as the center of the paper
					Vector2 drawingCenter = rect.GetCenter();
					areaMin.x = drawingCenter.x - xSize/2;
					areaMin.y = drawingCenter.y - ySize/2;
					areaMax.x = drawingCenter.x + xSize/2;
					areaMax.y = drawingCenter.y + ySize/2;
				}

				// Fits the chosen area into the page pixel rectangle with one uniform scale; from
				// here on every drawing call uses page pixels until the finally block restores the
				// screen transform.
				this.coordTrans = new CoordTrans(this.clipRectInternal, areaMin, areaMax);
				
				//
				// translate the left/top contens into the first page
				//
				this.gdiPlusPrintMatrix = new Matrix();
				// Margins are translated in printer pixels with fractions dropped; 100 hundredths
				// at 600 DPI is 600 pixels.
				this.gdiPlusPrintMatrix.Translate(
					(int)(leftMargin/100.0*dpix),
					(int)(topMargin/100.0*dpiy),
					MatrixOrder.Append);

				this.gdiPlusPrintMatrixWOMargins = new Matrix();
				this.gdiPlusPrintMatrixWOMargins.Translate(leftOffsetDpi, topOffsetDpi,
					MatrixOrder.Append);

				e.Graphics.Transform = this.gdiPlusPrintMatrix;
				e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
				e.Graphics.SmoothingMode = SmoothingMode.HighQuality;
				e.Graphics.PageUnit = GraphicsUnit.Pixel;
				e.Graphics.SetClip(this.clipRectInternal);

				//
				//=======================================
				// pure code about printer visualization
				//
				PrintVersionInformation(e);

				// afterwards command must be caused by any other reasons, otherwise
				//	the printing progress will be lost
				//
				bool printingNotCanceled = false;
				try
				{
					using(CustomPrintPreviewDialog dlg = new CustomPrintPreviewDialog())
					{
						dlg.Document = Application.MDIParent.PrintDocument;
						// isPrinting is set only around the modal dialog and cleared in finally,
						// so an exception from the dialog does not leave later calls in the
						// prepared-drawing mode.
						this.isPrinting = true;
						// printingNotCanceled becomes true when the dialog does not return OK,
						// which also cancels the page; the page is drawn here only while it stays
						// false.
						if(dlg.ShowDialog() != DialogResult.OK)
						{
							printingNotCanceled = true;
							e.Cancel = true;
						}
					}
				}
				finally
				{
					this.isPrinting = false;
				}
				if(!printingNotCanceled)
				{
					DrawAll(e.Graphics, this.clipRectInternal);
					e.Graphics.Flush(FlushIntention.Flush);
				}
			}
			finally
			{
				this.coordTrans = origCoordTrans; // for screen view
				e.Graphics.Restore(original);
			}
		}

		/// <summary>
		/// Prints one line at the bottom left of the page, scaled to a height of 2.8 mm on paper,
		/// 20 mm from the left and 2 mm above the bottom of the visible clip. Nothing is printed
		/// without a licence company. The graphics state is saved first and restored in finally,
		/// also on the early return, so the matrix set here does not reach the page drawing.
		/// </summary>
		private static void PrintVersionInformation(PrintPageEventArgs e)
		{
			GraphicsState state = null;
			try
			{
				Graphics g = e.Graphics;
				state = g.Save();

				// no information in standard installation
				if(string.IsNullOrEmpty(Application.Version.LicenceCompany))
					return;

				// print version information bottom-left
				// one line
				StringFormat stringFormat = new StringFormat();
				stringFormat.Alignment = StringAlignment.Near;
				stringFormat.LineAlignment = StringAlignment.Far;

				string printerVersionInformationString = "";
				// Demo versions print the demo notice only while the demo is active, otherwise an
				// empty string; full versions print caption, label and licence company.
				if(Application.Version.IsDemo)
				{
					if(Application.Version.IsDemoActive)
						printerVersionInformationString =
							ResourceHelper.GetString(R.applicationDemoVersion);
				}
				else
				{
					printerVersionInformationString =
						VersionResources.Caption
						+ " "
						+ ResourceHelper.GetString(R.printerVersionInformationString)
						+ " "
						+ Application.Version.LicenceCompany;
				}

				Font notePadFont = new Font("Arial", 10);
				// Measured text height divided by DpiY gives inches, times 25.4 millimetres
				// (widthMM holds this height); the zoom then scales it to 2.8 mm. Example: 50
				// pixels at 600 DPI is 2.117 mm, so the zoom is about 1.32.
				SizeF textSizeOld = g.MeasureString(printerVersionInformationString, notePadFont);
				float xTextSizePixel = textSizeOld.Width/g.DpiX;
				float yTextSizePixel = textSizeOld.Height/g.DpiY;
				float widthMM = yTextSizePixel*25.4f;

				// text height on paper: 2.8mm
				float zoomFactorForPaperSize = 2.8f/widthMM;

				// distance to visible area's border
				float distanceBottomMM = 2.0f;

				// apply zooming scale
				float colonPixelDistance = (distanceBottomMM*g.DpiY)/25.4f/zoomFactorForPaperSize;

				// distance to begin of visible area
				float rowPixelDistance = 20.0f*g.DpiY/25.4f;

				// scale, then translate to the start position at the bottom
				Matrix matrix = new Matrix();
				// Scale is prepended and the translations appended, so the text is scaled around
				// its own origin first and then moved, keeping the position itself unscaled.
				matrix.Scale(zoomFactorForPaperSize, zoomFactorForPaperSize, MatrixOrder.Prepend);

				// colonPixelDistance is 2 mm in pixels divided by the zoom, and the second
				// translation multiplies it by the zoom again, so the net lift above the bottom
				// edge is 2 mm whatever the zoom.
				matrix.Translate(rowPixelDistance, g.VisibleClipBounds.Height, MatrixOrder.Append);
				matrix.Translate(0.0f, -colonPixelDistance*zoomFactorForPaperSize, MatrixOrder.Append);

				e.Graphics.Transform = matrix;
				// With far line alignment the string's lower edge sits on the drawing point, so
				// the text ends 2 mm above the bottom.
				e.Graphics.DrawString(printerVersionInformationString,
					notePadFont, Brushes.Black, 0.0f, 0.0f, stringFormat);
				matrix.Dispose();
				notePadFont.Dispose();
				stringFormat.Dispose();
			}
			catch(Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.Error);
			}
			finally
			{
				if(state != null)
					e.Graphics.Restore(state);
			}
		}
		/// <summary>
		/// Returns false at once when snapping is off; otherwise snaps with detection arguments
		/// built from the snappable object types in the settings.
		/// </summary>
		public override bool Snap(Vector3 point, SnapInfo snapInfo)
		{
			if(point == null)
				throw new BaseArgumentNullException("point");

			if(snapInfo == null)
				throw new BaseArgumentNullException("snapInfo");

			SnapSettings snap = Application.Settings.Snap;
			if(!snap.Enabled)
				return false;

			ObjectDetectionArgs args = new ObjectDetectionArgs(snap.SnapableObjects);
			return Snap(point, snapInfo, args);
		}
		/// <summary>
		/// Fills snapInfo with candidates, best first: object points, line crossings and lines near
		/// the point, then dynamic horizontal and vertical reference lines, then the radial grid.
		/// Returns true when any candidate was found; snapInfo is cleared first, even when snapping
		/// is off.
		/// </summary>
		protected virtual bool Snap(Vector3 point, SnapInfo snapInfo, ObjectDetectionArgs objectDetectionArgs)
		{
			if(point == null)
				throw new BaseArgumentNullException("point");

			if(snapInfo == null)
				throw new BaseArgumentNullException("snapInfo");

			snapInfo.Clear();

			GridSettings grid = Application.Settings.Grid;
			SnapSettings snap = Application.Settings.Snap;
			bool isSnapActive = snap.Enabled;

			if(!isSnapActive)
				return false;

			if(objectDetectionArgs == null)
				objectDetectionArgs = new ObjectDetectionArgs(snap.SnapableObjects);

			objectDetectionArgs.ActiveFoil = null;

			snapInfo.ViewMap = this;
			snapInfo.Point2D = this.ToViewManC(point);

			// The snap radius in pixels becomes view-manager units by measuring from pixel 0,0 to
			// pixel SnapRadius,0; 8 pixels at scaleX 4 give radius 2. The search box is a square
			// of side 2*radius around the point.
			Vector2 p1 = this.DCtoViewManC(new Point(0, 0));
			double radius = this.DCtoViewManC(
				new Point(snap.SnapRadius, 0)).GetDistanceTo(p1);

			BBox2 searchRect = new BBox2(
				snapInfo.Point2D.x - radius,
				snapInfo.Point2D.y - radius,
				snapInfo.Point2D.x + radius,
				snapInfo.Point2D.y + radius);

			bool foundSnapPoint = false;

			bool foundSnapObject = false;
			V2DObjectCollList v2dObjList = null;
			ViewMan2D viewMan2D = this.ViewMan2D;
			if(viewMan2D != null)
			{
				v2dObjList = viewMan2D.V2DObjectsIntersecting(this, searchRect, true);
			}
			if(v2dObjList != null)
			{
				Line2 line2DWork = new  Line2();
				SnapDataList snapPts = new SnapDataList();
				SnapDataList snapLines = new SnapDataList();
				SnapDataList snapInters = new SnapDataList();

				foreach(V2DObject v2dObj in v2dObjList)
				{
					// Rectangular grid objects are always candidates; other objects only when the
					// detection arguments match their owner.
					if(   (v2dObj.Owner is BGridRectangular)
						|| objectDetectionArgs.Matches(v2dObj.Owner))
					{
						// From here p1 serves as an output: each successful SnapToPoint or
						// SnapToLine writes the found point into it, and the entry built right
						// after uses it.
						if(v2dObj.SnapToPoint(this, snapInfo.Point2D, p1, radius))
						{
							// Point candidates count for real points always, for line end points
							// only when SnapLineEndpoints is set.
							if((v2dObj is V2DPoint) || snap.SnapLineEndpoints)
							{
								foundSnapObject = true;
								SnapData sd = new SnapData(snapInfo.Point2D.GetDistanceTo(p1),
									p1, SnapData.SnapType.Point);
								sd.SnapPointWC = this.ToWorldC(p1);
								sd.SnapObject = v2dObj;
								snapPts.Add(sd);
							}
						}
						if(snap.SnapLines)
						{
							if(v2dObj.SnapToLine(this,
								snapInfo.Point2D, line2DWork, p1, radius))
							{
								foundSnapObject = true;
								SnapData sd = new SnapData(snapInfo.Point2D.GetDistanceTo(p1),
									p1, SnapData.SnapType.Line);
								sd.SnapLine = new Line2(line2DWork); // see below: search of intersections
								sd.SnapPointWC = this.ToWorldC(p1);
								sd.SnapObject = v2dObj;
								snapLines.Add(sd);
							}
						}
					}
				}

				// search inner section points
				if(foundSnapObject)
				{
					// Crossings are searched only with at least two snapped lines and end point
					// snapping on; every ordered pair of different lines is tried.
					if(snapLines.Count > 1 && snap.SnapLineEndpoints)
					{
						bool foundInnerIntersection = false;
						Vector2 sp = new Vector2();
						Vector2 tp = new Vector2();
						double tD = 1e+99;

						foreach(SnapData s in snapLines)
						{
							Line2 snapLine = s.SnapLine;
							if(snapLine == null)
								continue;
							foreach(SnapData t in snapLines)
							{
								Line2 snapLineWork = t.SnapLine;
								if(snapLineWork == null)
									continue;
								if(snapLineWork == snapLine)
									continue;

								// Coincident lines give no single point. For the other listed
								// results the point must lie on both segments, except that an
								// infinite V2DLine accepts any point; unlisted results go straight
								// on to the end point tests.
								switch(snapLine.IntersectLine(snapLineWork, Util.Epsilon, sp))
								{
									case Line2.IntersectLineResult.Coincident:
										continue;
									case Line2.IntersectLineResult.LinesParallel:
									case Line2.IntersectLineResult.LinesWork1AndWork2Intersect:
									case Line2.IntersectLineResult.LinesLine1AndLine2Intersect:
									case Line2.IntersectLineResult.LinesIntersect:
										if(!((s.SnapObject is V2DLine && s.SnapObject.Infinite) || snapLine.OnLineSegment(sp))
											|| !((t.SnapObject is V2DLine && t.SnapObject.Infinite) || snapLineWork.OnLineSegment(sp)))
										{
											continue;
										}
										break;
									default:
										break;
								}
								// Crossings at an end point of a finite V2DLine are skipped, since
								// end point snapping, required for this search, already offers
								// those points.
								if(s.SnapObject is V2DLine)
								{
									if(!s.SnapObject.Infinite)
									{
										if(sp.NearEqual(s.SnapLine.p1))
											continue;
										if(sp.NearEqual(s.SnapLine.p2))
											continue;
									}
								}
								if(t.SnapObject is V2DLine)
								{
									if(!t.SnapObject.Infinite)
									{
										if(sp.NearEqual(t.SnapLine.p1))
											continue;
										if(sp.NearEqual(t.SnapLine.p2))
											continue;
									}
								}

								// Only the nearest crossing within the radius is kept: tD starts
								// at 1e+99 and tp takes the values of each closer point.
								double snapPtWCDistance = snapInfo.Point2D.GetDistanceTo(sp);
								if(snapPtWCDistance <= radius)
								{
									foundInnerIntersection = true;
									if(snapPtWCDistance < tD)
									{
										tD = snapPtWCDistance;
										tp.CopyValuesFrom(sp);
									}
								}
							}
						}
						if(foundInnerIntersection)
						{
							SnapData snapData =
								new SnapData(tD, tp, SnapData.SnapType.Intersection);
							snapData.SnapPointWC = this.ToWorldC(tp);
							snapInters.Add(snapData);
						}
					}
					// After sorting, index 0 of each list is taken as its best. When a point and a
					// crossing both exist the nearer is added first; then come the best point,
					// best crossing and best line, so snapInfo[0] is that nearer one, else the
					// point, else the crossing, else the line.
					snapLines.Sort();
					snapPts.Sort();
					snapInters.Sort();
					if(snapPts.Count > 0)
					{
						if(snapInters.Count > 0)
						{
							if(snapPts[0].Distance <= snapInters[0].Distance)
							{
								snapInfo.Add(snapPts[0]);
								foundSnapPoint = true;
							}
							else
							{
								snapInfo.Add(snapInters[0]);
								foundSnapPoint = true;
							}
						}
					}
					if(snapPts.Count > 0)
					{
						snapInfo.Add(snapPts[0]);
						foundSnapPoint = true;
					}
					if(snapInters.Count > 0)
					{
						snapInfo.Add(snapInters[0]);
						foundSnapPoint = true;
					}
					if(snapLines.Count > 0)
					{
						snapInfo.Add(snapLines[0]);
						foundSnapPoint = true;
					}
				}
			}

			// find reference lines
			bool searchForReferenceLines = false;
			// Reference lines are searched only when enabled, when the top tool asks for them, and
			// when nothing was found or the best entry is a line.
			if(viewMan2D != null && snap.SnapDynReferenceLines)
			{
				Tool tool = snapInfo.ViewMap.ToolStack.Peek();
				if(tool != null)
				{
					if(tool.SnapDynamicReferenceLines)
					{
						if(snapInfo.Count < 1)
							searchForReferenceLines = true;
						else if(snapInfo.Count > 0)
						{
							if(snapInfo[0].Type == SnapData.SnapType.Line)
								searchForReferenceLines = true;
						}
					}
				}
			}
			if(searchForReferenceLines)
			{
				// vAlignN[0] is the horizontal and vAlignN[1] the vertical direction; vIntP[i]
				// becomes a point that the reference line along vAlignN[i] passes through.
				double resolution = 0.0001;
				V2DObject referenceVectorLineObj = null;
				Vector2[] vIntP = new Vector2[2];
				Vector2[] vAlignN = new Vector2[2];
				vAlignN[0] = new Vector2(1,0);
				vAlignN[1] = new Vector2(0,1);
				V2DObjectCollList vLineObjCl = viewMan2D.V2DObjectsDynamicReferenceLines(this, snapInfo.Point2D);
				if(vLineObjCl != null)
				{
					Vector2 workP = new Vector2();
					double[] snapRefD = new double[2] {double.MaxValue, double.MaxValue};
					double[] snapRefSignedD = new double[2] {Double.MaxValue, Double.MaxValue};
					double refD = 0.0;
					double refSignedD = 0.0;
					foreach(V2DObject v2dObj in vLineObjCl)
					{
						for(int i = 0; i < 2; i++)
						{
							if(v2dObj.SnapNearestObjPoint(
								this, snapInfo.Point2D, vAlignN[i], radius,
								out refD, out refSignedD,
								workP, resolution))
							{
								// Per direction the smallest refD wins; candidates within
								// resolution of the current best are decided by the smaller
								// absolute signed distance. referenceVectorLineObj ends as the
								// last object that improved either direction.
								if(Math.Abs(refD - snapRefD[i]) < resolution)
								{
									if(Math.Abs(refSignedD) < Math.Abs(snapRefSignedD[i]))
									{
										snapRefSignedD[i] = refSignedD;
										vIntP[i] = new Vector2(workP);
										referenceVectorLineObj = v2dObj;
									}
								}
								else if(refD < snapRefD[i])
								{
									snapRefD[i] = refD;
									snapRefSignedD[i] = refSignedD;
									vIntP[i] = new Vector2(workP);
									referenceVectorLineObj = v2dObj;
								}
							}
						}
					}
				}

				// clean up
				if(snapInfo.Count > 0 && snapInfo[0].Type == SnapData.SnapType.Line)
				{
					//
					// clean-up follow-up vectors, if these are not
					// correct orientation: prevents mouse-turbulences
					if(vIntP[0] != null && vIntP[1] != null)
					{
						Vector2 normedVector =
							Vector2.Normalize(snapInfo[0].SnapLine.p2 -
							snapInfo[0].SnapLine.p1);
						// A snapped line not within about 26 degrees of horizontal (absolute dot
						// product below 0.9) loses the vertical reference, and one not near
						// vertical loses the horizontal one; a 45 degree line has 0.707 on both,
						// so both are dropped and no reference crossing is made.
						double normalAlignmentConcordance = normedVector.DotProduct(vAlignN[0]);
						double objectNormalAlignmentConcordance = normedVector.DotProduct(vAlignN[1]);

						if(Math.Abs(normalAlignmentConcordance) < 0.9)
						{
							vIntP[1] = null;
						}
						if(Math.Abs(objectNormalAlignmentConcordance) < 0.9)
						{
							vIntP[0] = null;
						}
					}
					// With only the horizontal reference left, its line through vIntP[0] is
					// crossed with the snapped line when that line is not near horizontal. A
					// crossing on the segment and within radius of the current snap point turns
					// entry 0 into an intersection there and adds the reference line from it to
					// vIntP[0] when longer than resolution.
					if(vIntP[0] != null && vIntP[1] == null)
					{
						if(Math.Abs(Vector2.Normalize(snapInfo[0].SnapLine.p2 -
							snapInfo[0].SnapLine.p1).DotProduct(vAlignN[0])) < 0.9)
						{
							Line2 normLine =
								new Line2(vIntP[0], vIntP[0] + vAlignN[0]);
							Vector2 intersectionPoint =
								Vector2.InterSectionTwoRays(normLine.p1, normLine.p2,
								snapInfo[0].SnapLine.p1, snapInfo[0].SnapLine.p2);
							if(intersectionPoint != null
								&& (snapInfo[0].SnapLine.OnLineSegment(intersectionPoint))
								&& intersectionPoint.GetDistanceTo(snapInfo[0].SnapPoint) < radius)
							{
								snapInfo[0].Type = SnapData.SnapType.Intersection;
								snapInfo[0].SnapPoint = intersectionPoint;
								snapInfo[0].SnapPointWC = this.ToWorldC(intersectionPoint);

								SnapData sd = new SnapData(normLine.GetDistanceTo(snapInfo.Point2D),
									intersectionPoint, SnapData.SnapType.DynamicReferenceLine);
								sd.SnapLine = new Line2(intersectionPoint, vIntP[0]);
								if(sd.SnapLine.Length > resolution)
									snapInfo.Add(sd);
								foundSnapPoint = true;
							}
						}
					}
					else if(vIntP[0] == null
						&& vIntP[1] != null)
					{
						// Mirror case with the vertical reference line through vIntP[1].
						if(Math.Abs(Vector2.Normalize(snapInfo[0].SnapLine.p2 -
							snapInfo[0].SnapLine.p1).DotProduct(vAlignN[1])) < 0.9)
						{
							Line2 normLine =
								new Line2(vIntP[1], vIntP[1] + vAlignN[1]);
							Vector2 intersectionPoint =
								Vector2.InterSectionTwoRays(normLine.p1, normLine.p2,
								snapInfo[0].SnapLine.p1, snapInfo[0].SnapLine.p2);
							if(intersectionPoint != null
								&& (snapInfo[0].SnapLine.OnLineSegment(intersectionPoint))
								&& intersectionPoint.GetDistanceTo(snapInfo[0].SnapPoint) < radius)
							{
								snapInfo[0].Type = SnapData.SnapType.Intersection;
								snapInfo[0].SnapPoint = intersectionPoint;
								snapInfo[0].SnapPointWC = this.ToWorldC(intersectionPoint);

								SnapData sd = new SnapData(normLine.GetDistanceTo(snapInfo.Point2D),
									intersectionPoint, SnapData.SnapType.DynamicReferenceLine);
								sd.SnapLine = new Line2(intersectionPoint, vIntP[1]);
								if(sd.SnapLine.Length > resolution)
									snapInfo.Add(sd);
								foundSnapPoint = true;
							}
						}
					}
				}
				// follow-up calculation
				else if(vIntP[0] != null && vIntP[1] != null)
				{
					// Reached only without a line first, which here means snapInfo was empty. The
					// horizontal line through vIntP[0] and the vertical line through vIntP[1] can
					// only meet at (vIntP[1].x, vIntP[0].y); (3,5) and (7,2) give (7,5). Its
					// distance is the cursor's distance to the nearer reference line.
					Line2 normLine1 = new Line2(vIntP[0], vIntP[0] + vAlignN[0]);
					Line2 normLine2 = new Line2(vIntP[1], vIntP[1] + vAlignN[1]);
					Vector2 intersectionPoint =
						Vector2.InterSectionTwoRays(normLine1.p1, normLine1.p2,
						normLine2.p1, normLine2.p2);
					if(intersectionPoint != null)
					{
						double distanceToLine1 =
							Math.Abs(normLine1.GetDistanceTo(snapInfo.Point2D));
						double distanceToLine2 =
							Math.Abs(normLine2.GetDistanceTo(snapInfo.Point2D));

						SnapData sdPt =
							new SnapData(Math.Min(distanceToLine1, distanceToLine2),
							intersectionPoint, SnapData.SnapType.Intersection);
						sdPt.SnapPointWC = this.ToWorldC(intersectionPoint);
						sdPt.SnapObject = referenceVectorLineObj;

						snapInfo.Add(sdPt);

						SnapData sd1 =
							new SnapData(distanceToLine1,
							intersectionPoint, SnapData.SnapType.DynamicReferenceLine);
						sd1.SnapLine = new Line2(intersectionPoint, vIntP[0]);
						if(sd1.SnapLine.Length > resolution)
							snapInfo.Add(sd1);

						SnapData sd2 =
							new SnapData(distanceToLine2,
							intersectionPoint, SnapData.SnapType.DynamicReferenceLine);
						sd2.SnapLine = new Line2(intersectionPoint, vIntP[1]);
						if(sd2.SnapLine.Length > resolution)
							snapInfo.Add(sd2);

						foundSnapPoint = true;
					}
				}
				else
				{
					// A single horizontal reference: its line through vIntP[0] and the vertical
					// through the cursor can only meet at (cursor x, vIntP[0].y), added as a line
					// snap followed by its reference line entry.
					if(vIntP[0] != null)
					{
						Line2 normLine =
							new Line2(vIntP[0], vIntP[0] + vAlignN[0]);
						Line2 normLine2 =
							new Line2(snapInfo.Point2D, snapInfo.Point2D + vAlignN[1]);
						Vector2 intersectionPoint =
							Vector2.InterSectionTwoRays(normLine.p1, normLine.p2,
							normLine2.p1, normLine2.p2);
						if(intersectionPoint != null)
						{
							SnapData sd = new SnapData(
								intersectionPoint.GetDistanceTo(snapInfo.Point2D),
								intersectionPoint,
								SnapData.SnapType.Line);
							sd.SnapLine = new Line2(intersectionPoint, vIntP[0]);
							sd.SnapPointWC = this.ToWorldC(intersectionPoint);
							sd.SnapObject = referenceVectorLineObj;
							int returnValue = snapInfo.Add(sd);

							SnapData sd2 =
								new SnapData(normLine.GetDistanceTo(snapInfo.Point2D),
								intersectionPoint, SnapData.SnapType.DynamicReferenceLine);
							sd2.SnapLine = new Line2(intersectionPoint, vIntP[0]);
							if(sd2.SnapLine.Length > resolution)
								snapInfo.Add(sd2);
							foundSnapPoint = true;
						}
					}
					else if(vIntP[1] != null)
					{
						// Mirror case: the vertical through vIntP[1] and the horizontal through
						// the cursor meet at (vIntP[1].x, cursor y).
						Line2 normLine = new Line2(vIntP[1], vIntP[1] + vAlignN[1]);
						Line2 normLine2 = new Line2(snapInfo.Point2D, snapInfo.Point2D + vAlignN[0]);
						Vector2 intersectionPoint =
							Vector2.InterSectionTwoRays(normLine.p1, normLine.p2,
							normLine2.p1, normLine2.p2);
						if(intersectionPoint != null)
						{
							SnapData sd = new SnapData(
								normLine.GetDistanceTo(snapInfo.Point2D),
								intersectionPoint,
								SnapData.SnapType.Line);
							sd.SnapLine = new Line2(intersectionPoint, vIntP[1]);
							sd.SnapPointWC = this.ToWorldC(intersectionPoint);
							sd.SnapObject = referenceVectorLineObj;
							snapInfo.Add(sd);

							SnapData sd2 =
								new SnapData(normLine.GetDistanceTo(snapInfo.Point2D),
								intersectionPoint, SnapData.SnapType.DynamicReferenceLine);
							sd2.SnapLine = new Line2(intersectionPoint, vIntP[1]);
							if(sd2.SnapLine.Length > resolution)
								snapInfo.Add(sd2);
							foundSnapPoint = true;
						}
					}
				}
			}

			// radial snap
			if((grid.RadialGridEnabled
				&& (Control.ModifierKeys & Keys.Control) != Keys.Control)
				|| (!grid.RadialGridEnabled
				&& (Control.ModifierKeys & Keys.Control) == Keys.Control))
			{
				// The radial grid applies when it is enabled and Ctrl is up, or disabled and Ctrl
				// is held, so Ctrl inverts the setting. It needs a top tool with a last transfer
				// point; a copy of the application's radial grid is moved to that point in
				// view-manager coordinates.
				Tool currentTool = this.ToolStack.Peek();
				if(currentTool != null)
				{
					if(currentTool.LastTransferPoint != null)
					{
						Vector3 pos = this.ViewMan2D.WCtoViewManC(currentTool.LastTransferPoint);
						Matrix4 tmpTrans = new Matrix4();
						tmpTrans.InitTranslated(pos.x, pos.y, pos.z);
						V2DGridRadial tmpRadialGrid =
							new V2DGridRadial(Application.RadialGrid);
						tmpRadialGrid.Transform(tmpTrans);

						Vector2 startPt = this.ToViewManC(point);
						// With RadialProjectPoint and an existing snap, the radial search starts
						// from the best snap point instead of the cursor.
						if(grid.RadialProjectPoint)
						{
							if(snapInfo.Count > 0)
							{
								startPt = snapInfo[0].SnapPoint;
								double resultTmD = snapInfo[0].Distance;
							}
						}

						Vector2 tmpV;
						Line2 tmpL;
						double tmpD;

						tmpRadialGrid.SnapToClosestLine(this, startPt, out tmpV, out tmpL, out tmpD);
						if(tmpV != null && tmpL != null)
						{
							foundSnapPoint = true;
							// Without projection, an earlier snap nearer than the radial one is
							// kept, though the method still returns true; otherwise the radial
							// result goes to the front of snapInfo.
							if(snapInfo.Count > 0)
							{
								if(!grid.RadialProjectPoint)
								{
									if(snapInfo[0].Distance < tmpD)
									{
										return foundSnapPoint;
									}
								}
								SnapData polarData =
									new SnapData(tmpD, tmpV, SnapData.SnapType.Line);
								polarData.SnapLine = tmpL;
								polarData.SnapObject = tmpRadialGrid;
								polarData.SnapPointWC = this.ToWorldC(tmpV);

								snapInfo.Insert(0, polarData);

								return foundSnapPoint;
							}
							else
							{
								SnapData polarData =
									new SnapData(tmpD, tmpV, SnapData.SnapType.Line);
								polarData.SnapLine = tmpL;
								polarData.SnapObject = tmpRadialGrid;
								polarData.SnapPointWC = this.ToWorldC(tmpV);
								int returnValue = snapInfo.Add(polarData);
							}
						}
					}
				}
			}
			return foundSnapPoint;
		}
		/// <summary>
		/// Uses the same pixel-to-unit radius conversion as Snap, then lets the view manager pick
		/// at the point.
		/// </summary>
		public override bool SelectByPoint(Vector3 point,
			SelectionList selectedObjects)
		{
			if(point == null)
				throw new BaseArgumentNullException("point");

			if(selectedObjects == null)
				throw new BaseArgumentNullException("selectedObjects");

			Vector2 p1 = this.DCtoViewManC(new Point(0, 0));
			double radius =
				this.DCtoViewManC(new Point(Application.Settings.Snap.SnapRadius, 0)).GetDistanceTo(p1);

			p1 = this.ToViewManC(point);

			ViewMan2D viewMan2D = this.ViewMan2D;
			if(viewMan2D != null)
				if(viewMan2D.SelectByPoint(this, p1, selectedObjects, radius))
				{
					return true;
				}
			return false;
		}

		public override bool SelectByRect(BBox2 selectionRect, 
			SelectionList selectedObjects)
		{
			if(selectionRect == null)
				throw new BaseArgumentNullException("selectionRect");

			if(selectedObjects == null)
				throw new BaseArgumentNullException("selectedObjects");

			ViewMan2D viewMan2D = this.ViewMan2D;
			if(viewMan2D != null)
				return viewMan2D.SelectByRect(this, selectionRect, selectedObjects);

			return false;
		}
		public override BaseObjectCollList ObjectsUnderCursor(Point point,
			ObjectDetectionArgs args)
		{
			ViewMan2D viewMan2D = this.ViewMan2D;
			if(viewMan2D != null)
				return viewMan2D.ObjectsUnderCursor(this, point, args);
			return null;
		}

		/// <summary>
		/// Returns the drag information of selected objects with a point within 1.41 times the hit
		/// radius of the cursor, or null for no selection, no hit or any exception. All drag points
		/// are deselected first and the hit ones marked IsSelected at the end; the finally block
		/// updates the cursor with whatever list was built.
		/// </summary>
		public override DragInformationList DragpointUnderCursor(Point point,
			BaseObjectCollList selectedObjects, ObjectDetectionArgs args)
		{
			DragInformationList dragInformationList = null;
			try
			{
				if(selectedObjects.Count < 1)
				{
					return null;
				}

				DragpointsDeselect();

				ViewMan2D viewMan2D = this.ViewMan2D;
				Vector3 ocPoint = new Vector3(DCtoViewManC(point));
				
				if (args == null)
					args = new ObjectDetectionArgs();
				args.UpdateHitRadius(this);

				dragInformationList = new DragInformationList();

				// sensitivity of DragPoint hit radius must be multiplied because of calculation:
				// computational inaccuracies of the graphics card (point-line distance)
				double sensitivity = args.HitRadius * 1.41; // => prevents large tags

				foreach(IBaseObject obj in selectedObjects)
				{
					DragInformation dragInfoObj = null;
					if (objDragInfos.ContainsKey(obj.ObjectGuid))
					{
						foreach (DragInformation di in objDragInfos[obj.ObjectGuid])
						{
							foreach (DragPoint dp in di.Points)
							{
								// The break leaves only the point loop, so if several drag lists
								// of one object are hit, the last one becomes the object's entry.
								if (dp.Hit(ocPoint, sensitivity))
								{
									dragInfoObj = di;
									dragInfoObj.SelectedIndex = di.Points.IndexOf(dp);
									dragInfoObj.SelectedBaseObject = obj as BaseObject;
									break;
								}
							}
						}
					}

					if (dragInfoObj != null)
						dragInformationList.Add(dragInfoObj);
				}

				if(dragInformationList.Count < 1)
				{
					return null;
				}

				foreach(DragInformation dragInfo in dragInformationList)
				{
					// An edge hit also gathers the other edge lists of the selected objects that
					// have an edge on the hit edge, so shared edges of neighbouring polygons move
					// together; only the first edge hit is handled.
					if(dragInfo.DragType == DragPoint.eType.change_edge_coordinates)
					{
						DragInformationList dragEdgeList =
							new DragInformationList();
						// Edges of 0.0001 or shorter gather no partners, and the empty partner
						// list then ends the edge handling.
						int index = dragInfo.SelectedIndex;
						Line3 selectedEdgeLine =
							new Line3(dragInfo.Points[index].LinkPoint1,
							dragInfo.Points[index].LinkPoint2);

						//
						// search for neighboured polygone
						//
						if(selectedEdgeLine.Length > 0.0001)
						{
							foreach(IBaseObject obj in selectedObjects)
							{
								if(this.objDragInfos.ContainsKey(obj.ObjectGuid))
								{
									foreach (DragInformation di in this.objDragInfos[obj.ObjectGuid])
									{
										if(   (di.DragType == DragPoint.eType.change_edge_coordinates)
											&& (dragInfo != di))
										{
											di.SelectedBaseObject = obj as BaseObject;
											dragEdgeList.Add(di);
										}
									}
								}
							}
						}

						// prevents crash
						if(dragEdgeList.Count <= 0)
							break;

						//
						// search for the corresponding line coordinates
						// to drag the polygone
						//
						foreach(DragInformation di in dragEdgeList)
						{
							// prevents than any edge of any polygone confirms that this is
							// the edge to drag
							di.SelectedIndex = -1;
							foreach(DragPoint dp in di.Points)
							{
								Line3 edgeLine =
									new Line3(dp.LinkPoint1,
									dp.LinkPoint2);
								//
								// prevents crash: one polygone may have many edges
								//
								double p1ToP1 = selectedEdgeLine.GetDistanceTo(edgeLine.p1);
								double p2ToP1 = selectedEdgeLine.GetDistanceTo(edgeLine.p2);
								if((p1ToP1 - p2ToP1) < 1e-05)
								{
									if(	(Math.Abs(p1ToP1) < 1e-05)
										&& (Math.Abs(p2ToP1) < 1e-05))
									{
										// additional conjunction: edge corresponds
										// - one object can have edges with the same
										//	 location, neighboured polygones also
										di.SelectedIndex = di.Points.IndexOf(dp);
										break;
									}
								}
							}
						}
						foreach(DragInformation di in dragEdgeList)
						{
							if (di.SelectedIndex > -1)
							{
								dragInformationList.Add(di);
							}
						}

						break; // only one ONE edge!
					}
				}

				foreach(DragInformation dragInfo in dragInformationList)
				{
					// Marks the chosen point of every returned list, edge partners included, so
					// drawing and cursor show them as selected.
					dragInfo.Points[dragInfo.SelectedIndex].IsSelected = true;
				}
				return dragInformationList;
			}
			catch
			{
				return null;
			}
			finally
			{
				this.SetDragpointCursor(dragInformationList);
			}
		}
		public override BaseObjectCollList ObjectsUnderCursor(Vector3 point,
			ObjectDetectionArgs args)
		{
			ViewMan2D viewMan2D = this.ViewMan2D;
			if(viewMan2D != null)
				return viewMan2D.ObjectsUnderCursor(this, point, args);
			return null;
		}

		/// <summary>
		/// A hit also stores the world position of the pixel in args.HitPosition when args is
		/// given.
		/// </summary>
		public override IBaseObject ObjectUnderCursor(Point point,
			ObjectDetectionArgs args)
		{
			ViewMan2D viewMan2D = this.viewMan as ViewMan2D;
			if(viewMan2D != null)
			{
				IBaseObject baseObject = viewMan2D.ObjectUnderCursor(this, point, args);
				if(baseObject != null)
				{
					if(args != null)
						args.HitPosition.CopyValuesFrom(this.DCtoWC(point));
				}
				return baseObject;
			}
			return null;
		}

		/// <summary>
		/// Unlike the pixel overload, a hit stores the given point itself as the hit position.
		/// </summary>
		public override IBaseObject ObjectUnderCursor(Vector3 point,
			ObjectDetectionArgs args)
		{
			ViewMan2D viewMan2D = this.viewMan as ViewMan2D;
			if(viewMan2D != null)
			{
				IBaseObject baseObject = viewMan2D.ObjectUnderCursor(this, point, args);
				if(baseObject != null)
				{
					if(args != null)
						args.HitPosition.CopyValuesFrom(point);
				}
				return baseObject;
			}
			return null;
		}

		public override CyVisu.Public.IMaterial MaterialUnderCursor(Point point,
			ref Transform3D texTrans)
		{
			return null; // material import per drag&drop is forbidden
		}
		
		public override BaseObjectCollList ObjectsIntersectedByLine(Line3 line,
			Type filterType)
		{
			if(line == null)
				throw new BaseArgumentNullException("line");

			ViewMan2D viewMan2D = this.viewMan as ViewMan2D;
			if(viewMan2D != null)
				return viewMan2D.ObjectsIntersectedByLine(this, line, filterType);

			return null;
		}
		public override Ray GetViewRay(Point pixPoint)
		{
			return GetViewRay(DCtoWC(pixPoint));
		}

		/// <summary>
		/// In a top view the ray points against the view plane normal and starts 1000 world units
		/// back along it, reaching worldPoint after 1000 units; other views start at the point and
		/// run along the normal.
		/// </summary>
		public override Ray GetViewRay(Vector3 worldPoint)
		{
			Vector3 o, n;
			ViewMan2D viewMan2D = this.viewMan as ViewMan2D;
			if(viewMan2D != null)
			{
				if(viewMan2D is ViewManTopView)
				{
					// offset of 1000 world units brings unexpected results, if spatial
					// translation(s) or rotation(s) are done: may be a
					// manual corrective originates
					n = -viewMan2D.ViewPlane.Normal;
					o = worldPoint - n*1000;
				}
				else
				{
					n = viewMan2D.ViewPlane.Normal;
					o = worldPoint;
				}
			}
			else
			{
				// Should not be used so this far
				n = new Vector3(0,0,-1);
				o = worldPoint - n*1000;
			}
			return new Ray(o, n);
		}
		public override int GetAnchorPointIndex(BaseObject baseObject, Vector3 point)
		{
			if(baseObject == null)
				throw new BaseArgumentNullException("baseObject");

			if(point == null)
				throw new BaseArgumentNullException("point");

			ViewMan2D viewMan2D = this.viewMan as ViewMan2D;
			if(viewMan2D != null)
				return viewMan2D.GetAnchorPointIndex(this, baseObject, point);
			return -1;
		}
		public override bool GetMeasureIntersectionPoints(BaseObject baseObject, Line3 ml,
			Vector3List iPoints)
		{
			if(baseObject == null)
				throw new BaseArgumentNullException("baseObject");

			if(ml == null)
				throw new BaseArgumentNullException("ml");

			if(iPoints == null)
				throw new BaseArgumentNullException("iPoints");

			ViewMan2D viewMan2D = this.viewMan as ViewMan2D;
			if(viewMan2D != null)
				return viewMan2D.GetMeasureIntersectionPoints(baseObject, ml, iPoints);
			return false;
		}
		/// <summary>
		/// The cursor is cleared before and replaced after, so it is not left at its old pixel
		/// position; a zoom refused by the limits still repaints.
		/// </summary>
		public override void ZoomFactor(double factor, bool immediateUpdate)
		{
			this.UpdateView(ViewUpdateReason.ClearCursor, this);

			bool result =
				this.coordTrans.ZoomFactor(factor, this.viewForm.ClientRectangle);

			viewForm.Invalidate(true);
			if(immediateUpdate)
				viewForm.Update();

			this.UpdateView(ViewUpdateReason.ReplaceCursor, this);
		}
		/// <summary>
		/// Picks the factor that fits the box on the tighter axis, zooms about the view centre,
		/// then pans the box centre to the view centre. Example: a view 100 by 50 units (ratio 0.5)
		/// and a 10 by 10 box (ratio 1): the box is relatively taller, so the factor is 50/10 = 5.
		/// </summary>
		public override void ZoomRect(BBox2 zoomBox)
		{
			if(this.view == null || this.viewForm == null)
				return;

			Point dcUpperLeft = new Point(viewForm.ClientRectangle.Left, viewForm.ClientRectangle.Top);
			Point dcLowerRight = new Point(viewForm.ClientRectangle.Right, viewForm.ClientRectangle.Bottom);
			Vector2 worldUpperLeft = this.coordTrans.DCtoViewManC(dcUpperLeft);
			Vector2 worldLowerRight = this.coordTrans.DCtoViewManC(dcLowerRight);

			// The screen top has the larger y because of the flipped axis, so upper-left minus
			// lower-right gives a positive height.
			double viewHeight = worldUpperLeft.y - worldLowerRight.y;
			double viewWidth = worldLowerRight.x - worldUpperLeft.x;

			double zoomFactor = 1.0;
			// ZoomBox-Aspect-Ratio > View-Aspect-Ratio ?
			double viewAspectRatio = viewHeight / viewWidth;
			double zoomAspectRatio = zoomBox.Height / zoomBox.Width;
			if (viewAspectRatio < zoomAspectRatio)
			{
				// View is wider than ZoomBox
				zoomFactor = viewHeight / zoomBox.Height;
			}
			else
			{
				// View is higher (or equal) than ZoomBox
				zoomFactor = viewWidth / zoomBox.Width;
			}
			ZoomFactor(zoomFactor, false);

			Point pixZoomCenter = this.coordTrans.ViewManCtoDC(zoomBox.GetCenter());
			
			int midx = (this.viewForm.ClientRectangle.Right - this.viewForm.ClientRectangle.Left) / 2;
			int midy = (this.viewForm.ClientRectangle.Bottom - this.viewForm.ClientRectangle.Top) / 2;
			Point pixView = new Point(midx, midy);

			// Pan steps are the pixel distance from the box centre to the view centre; a centre at
			// x 300 in a 400 wide view pans 100, moving it to 200.
			this.PanStepX(pixZoomCenter.X - pixView.X, false);
			this.PanStepY(pixZoomCenter.Y - pixView.Y, false);

			this.viewForm.Update();
		}
		/// <summary>
		/// Zooms about the view centre, then pans so the world point p returns under the current
		/// mouse position: after the zoom p maps to pixel mouse, and panning by mouse minus the
		/// mouse position moves it back.
		/// </summary>
		public override void ZoomFactorAtCursorPos(Vector3 p, double factor)
		{
			this.UpdateView(ViewUpdateReason.ClearCursor, this);

			bool result = this.coordTrans.ZoomFactor(factor, this.viewForm.ClientRectangle);

			Point mouse = this.WCtoDC(p); // refresh to zoom rate
			this.PanStepXY(mouse.X - this.currentMousePos.X, mouse.Y - this.currentMousePos.Y);

			this.viewForm.Invalidate(true);
			this.viewForm.Update();

			this.UpdateView(ViewUpdateReason.ReplaceCursor, this);
		}
		/// <summary>
		/// Adds 0.5 % of the width and height on each side before zooming, e.g. 200 units wide
		/// gives 1 unit per side; an empty drawing leaves the view unchanged.
		/// </summary>
		public override void ShowAll()
		{
			BBox2 rect = this.GetOverallRect();
			if(rect.IsEmpty)
				return;

			double xmargin = rect.Width/200.0;
			double ymargin = rect.Height/200.0;

			rect.min.x -= xmargin;
			rect.min.y -= ymargin;
			rect.max.x += xmargin;
			rect.max.y += ymargin;

			this.ZoomRect(rect);
		}
		/// <summary>
		/// Joins the drawing rectangles of every displayed visual except infinite and support
		/// objects; Print, OnPrintPage and ShowAll size themselves against the result.
		/// </summary>
		public virtual BBox2 GetOverallRect()
		{
			BBox2 rect = new BBox2();
			ViewMan2D viewMan2D = this.viewMan as ViewMan2D;
			if(viewMan2D == null)
				return rect;

			foreach(BaseObjectV2DObjectListPair pair in viewMan2D.ObjectV2DDictionary)
			{
				foreach(V2DObject v2dObj in pair.Value)
				{
					if(v2dObj.Infinite)
						continue;
					if(v2dObj.SupportObject)
						continue;
					BBox2 objRect = v2dObj.GetDrawingRect(viewMan2D, this);
					if(objRect.min.x < rect.min.x)
						rect.min.x = objRect.min.x;
					if(objRect.min.y < rect.min.y)
						rect.min.y = objRect.min.y;
					if(objRect.max.x > rect.max.x)
						rect.max.x = objRect.max.x;
					if(objRect.max.y > rect.max.y)
						rect.max.y = objRect.max.y;
				}
			}
			return rect;
		}
		/// <summary>
		/// Moves the picture, repaints, and marks the cursor as cleared before ReplaceCursor draws
		/// it at the current position.
		/// </summary>
		public override void PanStepX(int panStep, bool immediateUpdate)
		{
			this.coordTrans.PanStepX(panStep);

			this.viewForm.Invalidate(true);
			if(immediateUpdate)
				this.viewForm.Update();

			this.IsCursorCleared = true;

			this.UpdateView(ViewUpdateReason.ReplaceCursor, this);
		}
		public override void PanStepY(int panStep, bool immediateUpdate)
		{
			this.coordTrans.PanStepY(panStep);

			this.viewForm.Invalidate(true);
			if(immediateUpdate)
				this.viewForm.Update();

			this.IsCursorCleared = true;

			this.UpdateView(ViewUpdateReason.ReplaceCursor, this);
		}
		/// <summary>
		/// Always repaints synchronously, unlike the single-axis forms with their immediateUpdate
		/// choice.
		/// </summary>
		public override void PanStepXY(int PanStepX, int PanStepY)
		{
			this.coordTrans.PanStepX(PanStepX);
			this.coordTrans.PanStepY(PanStepY);

			this.viewForm.Invalidate(true);
			this.viewForm.Update();

			this.IsCursorCleared = true;

			this.UpdateView(ViewUpdateReason.ReplaceCursor, this);
		}
		/// <summary>
		/// Crops the view rectangle to the thumbnail's aspect ratio, centred, renders it through
		/// OnPaint into a bitmap and scales it down. Example: an 800 by 400 view (ratio 2) and a
		/// 100 by 100 thumbnail: the width becomes 400 and X moves right by 200.
		/// </summary>
		public override Image GetImage(int width, int height)
		{
			Rectangle viewRect = 
				new Rectangle(this.viewForm.ClientRectangle.Location, this.viewForm.ClientRectangle.Size);
			double viewRatio = (double)viewRect.Width/(double)viewRect.Height;
			double thumbRatio = (double)width/(double)height;
			if(!Util.NearEqual(viewRatio, thumbRatio))
			{
				if(viewRatio > thumbRatio)
				{
					int oldViewRectWith = viewRect.Width;
					viewRect.Width = (int)(viewRect.Width*thumbRatio/viewRatio);
					viewRect.X += (int)(0.5*(oldViewRectWith-viewRect.Width));
				}
				else
				{
					int oldViewRectHeight = viewRect.Height;
					viewRect.Height = (int)(viewRect.Height*viewRatio/thumbRatio);
					viewRect.Y += (int)(0.5*(oldViewRectHeight-viewRect.Height));
				}
			}

			using(Image image = new Bitmap(viewRect.Width, viewRect.Height))
			{
				using(Graphics g = Graphics.FromImage(image))
				{
					g.Clear(Color.White);
					g.TranslateTransform(-viewRect.X, -viewRect.Y);

					// OnPaint draws into the back buffer and copies all of it at 0,0 onto g; the
					// translation shifts that copy so the cropped part lands at the image origin.
					OnPaint(this, new PaintEventArgs(g, viewRect));
					
					g.Flush();
				}
				// GetThumbnailImage returns a new image, so disposing the full-size bitmap
				// afterwards leaves the result intact.
				return image.GetThumbnailImage(width, height,
					new Image.GetThumbnailImageAbort(this.ThumbnailImageAbort), IntPtr.Zero);
			}
		}
		/// <summary>
		/// Symbol files are loaded by the 2D symbol loader matching the file extension and placed
		/// with an exclusive ToolPlaceSymbol; other file types go to the base class. A loader
		/// failure is logged and nothing is started.
		/// </summary>
		public override void StartInsertionTool(string fileName, CyFileType fileType, int keyState)
		{
			if(fileType == CyFileType.Symbol)
			{
				BSymbol newSymbol = null;
				try
				{
					V2DObjectList v2DObjList = null;
					IGraphics2DLoader graphics2DLoader =
						IOManager.IORegistry[CyFileType.Symbol_2D].FindLoaderByExtension(fileName) as
							IGraphics2DLoader;
					if(graphics2DLoader != null)
					{
						v2DObjList = graphics2DLoader.Load(fileName);
					}

					//
					// place symbol visualization without indirections
					// ================================================
					if(v2DObjList != null)
					{
						newSymbol = new BSymbol(this.ViewMan.ViewManDoc, v2DObjList, fileName);

						Tool symbolPlaceTool = new ToolPlaceSymbol(newSymbol,
							view.Document, view.ActiveFoil,
							ResourceHelper.GetString(R.symbol),
							Tool.ExclusiveMode.Exclusive);
						
						this.ToolStack.Push(symbolPlaceTool, true);
					}
				}
				catch(SystemException e)
				{
					Logging.Log(this,
						R.symbolCreationError,
						e.Message, LoggingType.Error);
				}
				if(newSymbol == null)
					return;

				// need to be updated for proper function of the snap algorithms
				this.ViewMan.UpdateAllViews(ViewUpdateReason.InvalidateView, this);
				bool hasFocus = viewForm.Focus();
				return;
			}
			else
				base.StartInsertionTool(fileName, fileType, keyState);
		}

		/// <summary>
		/// calculates a transformation matrix to translate from DeviceCoordinates to GDIDocumentCoordinates
		/// the transformation takes into account horizontal and vertical scaling and ofset
		/// useful for printing
		/// </summary>
		public virtual Matrix GDIPlusMatrix
		{
			// Matrix.Scale prepends by default, so a point is scaled first and then offset,
			// p*scale + offset, the same mapping as ViewManCtoDC without rounding. Each call
			// returns a new Matrix for the caller to dispose.
			get
			{
				Matrix gdiPlusMatrix = new Matrix(1,0,0,1,(float)this.coordTrans.OffsetX,(float)this.coordTrans.OffsetY);
				gdiPlusMatrix.Scale((float)this.coordTrans.ScaleX,(float)this.coordTrans.ScaleY);
				return gdiPlusMatrix;
			}
		}

		/// <summary>
		/// Query for the current clip box.
		/// </summary>
		public virtual BBox2 ClipBox
		{
			get {return this.clipBoxInTransition;}
		}

		public bool WithCheckPale
		{
			get { return this.WithCheckPale_;}
			set { this.WithCheckPale_ = value;}
		}

		public ViewMan2D ViewMan2D
		{
			get {return this.viewMan as ViewMan2D;}
		}
		/// <summary>
		/// Forwards to the coordTrans field; since the limits are static, the change affects every
		/// CoordTrans.
		/// </summary>
		public bool ZoomThresholdPermissive
		{
			get
			{
				return this.coordTrans.ZoomThresholdPermissive;
			}
			set
			{
				this.coordTrans.ZoomThresholdPermissive = value;
			}
		}

		public DINLineStyleTable LineStyleTable
		{
			get {return this.lineStyleTable;}
		}
		#endregion
		//
		//===========================================
		#region protected methods
		public virtual Control ViewControl
		{
			// For a zoom control wrapper its inner child is the control that is invalidated and
			// painted.
			get
			{
				if(this.view is View2DControl.ZoomControl)
				{
					return ((View2DControl.ZoomControl)view).Child;
				}
				return this.view as Control;
			}
		}

		//
		// added for some specialized Views
		// like moulding-view, which see only a print preview
		// and no absolute measurements, coordinates, etc.
		/// <summary>
		/// Initializes the view map given by the coordinate transformation instance.
		/// </summary>
		public void InitViewMap(CoordTrans coordTrans)
		{
			// Installs the transform as given; no fitting to the window takes place.
			this.coordTrans = coordTrans;
		}
		/// <summary>
		/// The left-bottom pixel gives min and the right-top pixel gives max, since y grows upwards
		/// in view-manager coordinates.
		/// </summary>
		public virtual void ViewPortViewManC(out Vector2 min, out Vector2 max)
		{
			Rectangle rect = viewForm.ClientRectangle;
			min = DCtoViewManC(new Point(rect.Left, rect.Bottom));
			max = DCtoViewManC(new Point(rect.Right, rect.Top));
		}
		/// <summary>
		/// Copies the back buffer without redrawing; with a null graphics it creates one for the
		/// form and disposes it afterwards.
		/// </summary>
		public virtual void Repaint(Graphics graphics)
		{
			if(backBuffer == null)
				return;

			bool destroyGraphicsAfterRepaint = false;
			if(graphics == null)
			{
				graphics = viewForm.CreateGraphics();
				destroyGraphicsAfterRepaint = true;
			}
			graphics.DrawImageUnscaled(this.backBuffer, 0, 0);
			if(destroyGraphicsAfterRepaint)
				graphics.Dispose();
		}
		/// <summary>
		/// Invalidates a rectangle to force the bitmap image of the portion
		/// to be repainted. In combination with an immediate repaint, a repaint
		/// of the area is forced, otherwise the next update period is waited for.
		/// </summary>
		public virtual void InvalidateRect(BBox2 invalidationRect, 
			bool invalidateChildren, bool immediateUpdate)
		{
			// Converts the box corners to pixels, orders them because y is flipped, and pads one
			// pixel on each side against rounding. Example: corners at (10,50) and (30,20) give a
			// rectangle at (9,19) sized 22 by 32.
			Control control = this.ViewControl;
			if(control != null)
			{
				Point ll = this.ViewManCtoDC(invalidationRect.min);
				Point ur = this.ViewManCtoDC(invalidationRect.max);
				Point dcClientLocation = new Point(Math.Min(ll.X, ur.X), Math.Min(ll.Y, ur.Y));
				Size dcClientSize = new Size(Math.Abs(ll.X - ur.X), Math.Abs(ll.Y - ur.Y));
				dcClientLocation.X -= 1;
				dcClientLocation.Y -= 1;
				dcClientSize.Width += 2;
				dcClientSize.Height += 2;
				Rectangle dcClientRect = new Rectangle(dcClientLocation, dcClientSize);

				control.Invalidate(dcClientRect, true);
				if(immediateUpdate)
					control.Update();
			}
		}
		/// <summary>
		/// No object is pale while printing or while WithCheckPale is false; otherwise the object
		/// decides for this view map.
		/// </summary>
		public bool IsPale(BaseObject baseObject)
		{
			if(Application.IsPrinting)
				return false;
			if(!this.WithCheckPale_)
				return false;
			return baseObject.IsPale(this);
		}

		/// <summary>
		/// Standard lines get a pen whose width is scaled to the zoom on screen and converted to
		/// the graphics unit; DIN lines get a patterned pen scaled by the line length.
		/// lineProps.Width is changed only for the conversion and set back to the unscaled value.
		/// With line widths hidden the screen pen is one unit wide; without any pen a one-wide
		/// AliceBlue pen is returned.
		/// </summary>
		private Pen CreateScaledPen(Graphics graphics, LineProperties lineProps, double lenght)
		{
			// The larger absolute axis scale computed below stands for the zoom; Construct makes
			// both axes equal in size.
			double scale = ((ViewMan2D)ViewMan).Scale;

			// increasing line width with zoom factor
			// maintain line widths, if drawing printed
			// focused visuals to increased zoom rates?
			double worldCoordScaleFactor =
				Util.Max(Util.Abs(coordTrans.ScaleX),
						Util.Abs(coordTrans.ScaleY));

			float unscaledWidth = (float)lineProps.Width;

			Pen pen = null;
			if(lineProps.LineStyle == LineStyle.Standard)
			{
				pen = new Pen(lineProps.LineColor);
				if(pen != null)
				{
					//
					// gewünschte Bildschirmliniendicke auf dem G-Plus-Gerät
					// = lineProps.Width Pixel
					// milimeter = lineProps.Width/Dpi-Geraet*25.4; // bildschirmgröße
					// metern = lineProps.Width/Dpi-Geraet*25.4/1000;
					// Skalierung = Metern/szone->Scale;
					//
					// lineProps.Width*25.4/100/1000/scale:
					//		Skalierung = lineProps.Width*25.4/dpi-Geraet/1000/scale
					// oder:
					//		Skalierung = lineProps.Width*25.4/dpi-Geraet/Skalierung-Zone
					//
					
					if(unscaledWidth > 0.01)
					{
						// While printing the width stays unscaled, so printed lines keep their set
						// width at any zoom.
						if(!Application.IsPrinting)
						{
							lineProps.Width =
								DrawUtil.ComputeAktivViewScaleValue(scale, worldCoordScaleFactor, unscaledWidth);
						}
						pen.Width = lineProps.SetGraphicsUnitWidth(graphics);
						lineProps.Width = unscaledWidth;
					}
					if(!Application.Settings.Common.ShowLineWidth)
					{
						if(!Application.IsPrinting)
						{
							pen.Width = 1.0f;
						}
					}
				}
			}
			else if(lineProps.LineStyle == LineStyle.DinLineStyle)
			{
				// new scaling of an German DIN line pattern
				// with zoom scale support: The length of one elements
				// some dashes, gaps or a dot, has a specific length
				// related to the current zoom factor and scale
				GDILineStyle dinLineStyle =
					this.LineStyleTable.GetGDILineStyle(lineProps.PenStyle);
				if(dinLineStyle != null)
				{
						pen = CreateDINLineStylePen(graphics, lineProps,
							lenght, scale, unscaledWidth, pen, dinLineStyle);
				}
			}
			if(pen == null)
				return new Pen(Color.AliceBlue, 1.0f); // hairline
			else return pen;
		}
		/// <summary>
		/// graphicsUnit is the line length times 1000 divided by the view manager's Scale; the
		/// pattern is computed from it and the unscaled width. With a null style the incoming pen
		/// is returned unchanged.
		/// </summary>
		public Pen CreateDINLineStylePen(Graphics graphics, LineProperties lineProps, double lenght, double scale, float unscaledWidth, Pen pen, GDILineStyle style)
		{
			if(style != null)
			{
				float graphicsUnit = (float)lenght*1000.0f/(float)(scale);
				float[] lineElementsUnscaled =
					style.LineElement.ComputeDINLinePattern(graphicsUnit, unscaledWidth);

				// prevents stroke-line draw errors: stroke ending
				//
				pen = V2DLine.CreateDINPen(this, graphics, lineProps,
					!Application.Settings.Common.ShowLineWidth, lineElementsUnscaled);
			}
			return pen;
		}

		/// <summary>
		/// Printing uses the plain pen, hidden line widths a hairline, otherwise a zoom-scaled pen.
		/// </summary>
		public Pen CreateScaledPen(LineProperties lineProps, Graphics graphics)
		{
			if(lineProps == null)
				throw new BaseArgumentNullException("lineProps");

			if(Application.IsPrinting)
				return lineProps.CreatePen(graphics);
			else if(!Application.Settings.Common.ShowLineWidth)
				return lineProps.CreateHairlinePen(lineProps.LineColor);
			return this.CreateZoomScaledPen(lineProps, graphics);
		}
		/// <summary>
		/// DIN styles need the line length, so only a V2DLine gets a patterned pen; other objects
		/// with a DIN style fall through to the plain overload. Standard styles pass the length, or
		/// 0 for non-lines.
		/// </summary>
		public Pen CreateScaledPen(LineProperties lineProps, Graphics graphics,
			V2DObject v2obj)
		{
			if(lineProps == null)
				throw new BaseArgumentNullException("lineProps");

			if(lineProps.LineStyle == LineStyle.DinLineStyle)
			{
				if(v2obj is V2DLine)
				{
					V2DLine v2l = v2obj as V2DLine;
					return this.CreateScaledPen(graphics, lineProps, v2l.Line.Length);
				}
			}
			else if(lineProps.LineStyle == LineStyle.Standard)
			{
				V2DLine v2l = v2obj as V2DLine;
				return this.CreateScaledPen(graphics, lineProps,
					v2l != null ? v2l.Line.Length : 0.0);
			}
			return this.CreateScaledPen(lineProps, graphics);
		}

		/// <summary>
		/// Widths up to 0.01 are hairlines and stay unscaled; larger widths are scaled for the pen
		/// and then restored. Any exception is logged and null returned.
		/// </summary>
		private Pen CreateZoomScaledPen(LineProperties lineProps, Graphics graphics)
		{
			try
			{
				double scale = ((ViewMan2D)ViewMan).Scale;

				// increasing line width with zoom factor
				// maintain line widths, if drawing printed
				// focused visuals to increased zoom rates?
				double worldCoordScaleFactor =
					Util.Max(Util.Abs(coordTrans.ScaleX),
						Util.Abs(coordTrans.ScaleY));

				float unscaledWidth = lineProps.Width;

				Pen pen;
				if(unscaledWidth <= 0.01f)
				{
					// hairline draw - synonymous to standard draw
					pen = lineProps.CreatePen(graphics);
				}
				else
				{
					lineProps.Width = DrawUtil.ComputeAktivViewScaleValue(scale, worldCoordScaleFactor, unscaledWidth);
					pen = lineProps.CreatePen(graphics);
					lineProps.Width = unscaledWidth;
				}
				return pen;
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// Draws all objects in the clip rectangle.
		/// </summary>
		public virtual void DrawAll(Graphics graphics, Rectangle clipRect)
		{
			DrawAll(graphics, clipRect, true);
		}
		/// <summary>
		/// Draws all objects in the clip rectangle. The intersectiontest parameter
		/// regulates, wether BoundingBox interester exclusion is done.
		/// </summary>
		public virtual void DrawAll(Graphics graphics, Rectangle clipRect, bool intersectionTest)
		{
			// Sorts each object's visual list into pale, normal, highlighted and selected layers
			// and draws them in that order, so selected visuals end on top. Selection beats pale
			// and pale beats highlight; while printing, selection and highlight are ignored and
			// IsPale is false, so everything lands in the normal layer.
			try
			{
				if(graphics == null)
					return;
				if(clipRect.IsEmpty)
					return;

				// document object was already deleted
				if((this.view == null) || (this.view.Document == null) || this.view.Document.IsDisposed)
					return;

				ViewMap2D viewMap = this;
				// The clip rectangle is stored in view-manager coordinates for ClipBox while
				// drawing lasts.
				this.clipBoxInTransition =
					new BBox2(viewMap.DCtoViewManC(
					new Point(clipRect.Location.X, clipRect.Location.Y)),
					viewMap.DCtoViewManC(
					new Point(clipRect.Location.X + clipRect.Width, clipRect.Location.Y + clipRect.Height)));

				V2DObjectListCollList paleV2DObjLists = new V2DObjectListCollList();
				V2DObjectListCollList nonselectedV2DObjLists = new V2DObjectListCollList();
				V2DObjectListCollList selectedV2DObjLists = new V2DObjectListCollList();
				V2DObjectListCollList highlightedV2DObjLists = new V2DObjectListCollList();
				foreach(BaseObjectV2DObjectListPair pair in ((ViewMan2D)viewMan).ObjectV2DDictionary)
				{
					BaseObject obj = pair.Key;
					V2DObjectList v2dObjList = pair.Value;

					// Infinite lists are sorted into layers without the visibility test.
					if(v2dObjList.IsInfinite)
					{
						if(obj.IsSelected && !Application.IsPrinting)
						{
							selectedV2DObjLists.Add(v2dObjList);
						}
						else if(this.IsPale(obj))
						{
							paleV2DObjLists.Add(v2dObjList);
						}
						else
						{
							if(obj.IsHighlighted && !Application.IsPrinting)
							{
								highlightedV2DObjLists.Add(v2dObjList);
							}
							else
							{
								nonselectedV2DObjLists.Add(v2dObjList);
							}
						}
						continue;
					}
					
					bool drawAtAll = true;
					// Visibility culling runs only on screen and when intersectionTest is set;
					// printing draws every object.
					if(!Application.IsPrinting && intersectionTest)
					{
						//
						// intersection test. if bounding box of all related v2dObjects
						// not in visible rect: v2dObjs will remain unconsidered
						//
						V2DBoundingBox boundingBox =
							v2dObjList.GetDrawingRect(this.viewMan as ViewMan2D, this);

						drawAtAll = IntersectsWithDrawingRect(clipRect, boundingBox);
					}
					if(drawAtAll)
					{
						// non selected v2dObjects overwrite selected v2dObjects otherwise
						if(obj.IsSelected && !Application.IsPrinting)
						{
							selectedV2DObjLists.Add(v2dObjList);
						}
						else if(this.IsPale(obj))
						{
							paleV2DObjLists.Add(v2dObjList);
						}
						else
						{
							if(obj.IsHighlighted && !Application.IsPrinting)
							{
								highlightedV2DObjLists.Add(v2dObjList);
							}
							else
							{
								nonselectedV2DObjLists.Add(v2dObjList);
							}
						}
					}
				}

				if(paleV2DObjLists.Count > 0)
				{
					foreach(V2DObjectList v2dObjList in paleV2DObjLists)
					{
						foreach(V2DObject v2dObj in v2dObjList)
						{
							v2dObj.Draw(this, graphics, V2DObjectDrawingFlags.Pale);
						}
					}
				}

				// draw nonselected contours
				if(nonselectedV2DObjLists.Count > 0)
				{
					foreach(V2DObjectList v2dObjList in nonselectedV2DObjLists)
					{
						foreach(V2DObject v2dObj in v2dObjList)
						{
							v2dObj.Draw(this, graphics, V2DObjectDrawingFlags.None);
						}
					}
				}

				// draw highlighted contours
				if(highlightedV2DObjLists.Count > 0)
				{
					foreach(V2DObjectList v2dObjList in highlightedV2DObjLists)
					{
						foreach(V2DObject v2dObj in v2dObjList)
						{
							v2dObj.Draw(this, graphics, V2DObjectDrawingFlags.Highlighted);
						}
					}
				}

				// DrawSelectedObjects
				if(selectedV2DObjLists.Count > 0)
				{
					foreach(V2DObjectList v2dObjList in selectedV2DObjLists)
					{
						foreach(V2DObject v2dObj in v2dObjList)
						{
							v2dObj.DrawSelected(this, graphics);
						}
					}
				}
				paleV2DObjLists.Clear();
				nonselectedV2DObjLists.Clear();
				selectedV2DObjLists.Clear();
			}
			finally
			{
				this.clipBoxInTransition = null;
			}
		}
		/// <summary>
		/// The length in the view manager's (drawing) coordinates that one screen pixel spans at
		/// the view's current zoom.
		/// </summary>
		public virtual double GetDistancePerPixel()
		{
			// Measured along x; scaleX 4 gives 0.25.
			return this.DCtoViewManC(new Point(0, 0)).GetDistanceTo(this.DCtoViewManC(new Point(1, 0)));
		}

		public virtual Vector2 DCtoViewManC(Point pixPoint)
		{
			return coordTrans.DCtoViewManC(pixPoint);
		}
		public virtual Point ViewManCtoDC(Vector2 viewManCPoint)
		{
			return coordTrans.ViewManCtoDC(viewManCPoint);
		}
		/// <summary>
		/// Renders the current viewport scaled into the image on a white background by swapping in
		/// a transform fitted to the image size, restored in finally. Throws for a null or
		/// zero-sized image; returns false when drawing throws.
		/// </summary>
		public virtual bool DrawAllToImage(Image image)
		{
			if(image == null)
				throw new BaseArgumentNullException("image");

			if(image.Width == 0 || image.Height == 0)
				throw new BaseInvalidOperationException("Width of image is zero.");

			bool returnValue = true;

			CoordTrans origTrans = this.coordTrans;
			try
			{
				using(Graphics graphics = Graphics.FromImage(image))
				{
					graphics.PageUnit = GraphicsUnit.Pixel;
					Rectangle clipRect = new Rectangle(0,0, image.Width, image.Height);
					Vector2 ocMin, ocMax;
					ViewPortViewManC(out ocMin, out ocMax);
					CoordTrans imageTrans = new CoordTrans(clipRect,
						new Vector3(ocMin), new Vector3(ocMax));

					this.coordTrans = imageTrans;

					graphics.FillRectangle(Brushes.White, clipRect);
					this.DrawAll(graphics, clipRect);
				}
			}
			catch
			{
				returnValue = false;
			}
			finally
			{
				this.coordTrans = origTrans;
			}
			return returnValue;
		}
		/// <summary>
		/// While set, selected objects show no hooks (a preview that moves its objects itself).
		/// </summary>
		public bool DisableHooks { get; set; }

		/// <summary>
		/// Registers hook information for a reshapeable object that has geometry, but only when its
		/// reshape plane, if any, faces the view plane in either direction. Adding the same object
		/// twice makes Dictionary.Add throw, which the empty catch drops, so the first entry stays.
		/// </summary>
		public virtual void ShowHooks(BaseObject hookObject)
		{
			try
			{
				if(this.DisableHooks || (hookObject == null) || !(hookObject is IReshapeable))
					return;

				IReshapeable reshapeable = hookObject as IReshapeable;
				IGeo3D geo3D = reshapeable.GeometricData;
				if(geo3D == null)
					return;
				
				Plane reshapePlane = reshapeable.ReshapePlane;
				if(reshapePlane != null)
				{
					Plane viewPlane = this.ViewMan2D.ViewPlane;
					if( ! viewPlane.Normal.NearEqual(reshapePlane.Normal))
					{
						if( ! viewPlane.Normal.NearEqual(reshapePlane.Normal.Inverted()))
						{
							return;
						}
					}
				}
				
				try
				{
					HookInformation hookInformation =
						new HookInformation(hookObject, geo3D);

					this.objHookInfos.Add(hookObject, hookInformation);
				}
				catch
				{
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}
		public virtual void HideHooks(BaseObject hookObject)
		{
			if(hookObject != null)
			{
			}
		}
		/// <summary>
		/// Builds drag information once per object GUID: coordinate, insert and edge points, each
		/// in its own list. Without coordinate drag points nothing is registered, even if insert or
		/// edge points exist. Each point with a first link point also gets a V2DDragPoint visual,
		/// blue for coordinates, dark cyan for insert, cyan for edges, with a translucent fill
		/// (alpha 75) of the same colour.
		/// </summary>
		public override void ShowDragPoints(BaseObject obj)
		{
			if(!objDragInfos.ContainsKey(obj.ObjectGuid))
			{
				DragPointList coordMoverCoords =
					obj.GetDragPoints(DragPoint.eType.change_coordinates);
				if( (coordMoverCoords == null) || coordMoverCoords.Count < 1)
					return;

				DragInformationList dragInformation = new DragInformationList();

				if(coordMoverCoords != null)
				{
					if(coordMoverCoords.Count > 0)
					{
						DragInformation dragInfo =
							new DragInformation(DragPoint.eType.change_coordinates);
						dragInfo.Points = coordMoverCoords;
						dragInformation.Add(dragInfo);
					}
				}

				DragPointList insertMoverCoords =
					obj.GetDragPoints(DragPoint.eType.insert);
				if(insertMoverCoords != null)
				{
					if(insertMoverCoords.Count > 0)
					{
						DragInformation dragInfo =
							new DragInformation(DragPoint.eType.insert);
						dragInfo.Points = insertMoverCoords;
						dragInformation.Add(dragInfo);
					}
				}

				DragPointList edgeCoords =
					obj.GetDragPoints(DragPoint.eType.change_edge_coordinates);
				if(edgeCoords != null)
				{
					if(edgeCoords.Count > 0)
					{
						DragInformation dragInfo =
							new DragInformation(DragPoint.eType.change_edge_coordinates);
						dragInfo.Points = edgeCoords;
						dragInformation.Add(dragInfo);
					}
				}

				foreach(DragInformation dragInfo in dragInformation)
				{
					foreach(DragPoint dragPoint in dragInfo.Points)
					{
						if(dragPoint.LinkPoint1 != null)
						{
							LineProperties lineProps = new LineProperties();
							FillProperties fillProps = new FillProperties();
							switch(dragInfo.DragType)
							{
								case DragPoint.eType.insert:
									lineProps.LineColor = Color.DarkCyan;
									break;
								case DragPoint.eType.change_edge_coordinates:
									lineProps.LineColor = Color.Cyan;
									break;
								default:
									lineProps.LineColor = Color.Blue;
									break;
							}
							fillProps.FillStyle = FillStyle.Solid;
							fillProps.FillColor = Color.FromArgb(75, lineProps.LineColor);
							V2DDragPoint v2dDragPoint =
								new V2DDragPoint(dragPoint, 0.1, fillProps, lineProps,
									V2DObjectBehaviorFlags.Visible |
									V2DObjectBehaviorFlags.Selectable);
							ViewMan2D.InsertV2DObject(obj, v2dDragPoint); 
						}
					}
				}
				objDragInfos.Add(obj.ObjectGuid, dragInformation);
			}
		}


		/// <summary>
		/// Removes every V2DDragPoint visual of the object from the view manager and forgets its
		/// drag information, so ShowDragPoints builds them anew next time.
		/// </summary>
		public override void HideDragPoints(BaseObject obj)
		{
			if(objDragInfos.ContainsKey(obj.ObjectGuid))
			{
				ViewMan2D.RemoveRepresentation(obj, new List<Type>
					(new Type[]{typeof(V2DDragPoint)}));
				bool removeSucceeds = objDragInfos.Remove(obj.ObjectGuid);
			}
		}
		public virtual Vector2 WorldCtoViewManC(Vector3 wcPoint)
		{
			return this.ToViewManC(wcPoint);
		}
		public virtual Vector3 ViewManCtoWorldC(Vector2 viewManCPoint)
		{
			return this.ToWorldC(viewManCPoint);
		}
		public Vector2 WCtoViewManG(Vector3 wcPoint)
		{
			return this.ToViewManC(wcPoint);
		}
		public Vector3 ViewManGtoWCG(Vector2 viewManCPoint)
		{
			return this.ToWorldC(viewManCPoint);
		}
		// Short forms the cursors, tools and view managers call.
		public Vector2 L(Vector3 wcPoint) { return this.ToViewManC(wcPoint); }
		public Vector2 hm(Vector3 wcPoint) { return this.ToViewManC(wcPoint); }
		public Vector3 F(Vector2 viewManCPoint) { return this.ToWorldC(viewManCPoint); }
		/// <summary>
		/// The z of the view-manager point is dropped.
		/// </summary>
		internal virtual Vector2 ToViewManC(Vector3 wcPoint)
		{
			Vector3 ocPoint = ((ViewMan2D)viewMan).WCtoViewManC(wcPoint);
			return new Vector2(ocPoint.x, ocPoint.y);
		}
		/// <summary>
		/// z is set to 0 before converting back to world.
		/// </summary>
		internal virtual Vector3 ToWorldC(Vector2 viewManCPoint)
		{
			Vector3 P = new Vector3(viewManCPoint.x, viewManCPoint.y, 0.0);
			return ((ViewMan2D)viewMan).ViewManCtoWC(P);
		}
		/// <summary>
		/// Converts the box to pixels, orders the corners, widens by one pixel per side clamped to
		/// 0 and the form's width and height, then tests overlap with the clip. Example: box pixels
		/// (10,40) and (50,20) become the rectangle from (9,19) to (51,41).
		/// </summary>
		internal bool IntersectsWithDrawingRect(Rectangle srcRect, V2DBoundingBox v2dBoundingBox)
		{
			if(srcRect.IsEmpty)
				return false;

			if(v2dBoundingBox == null)
				return false;

			// translates the coordinates of the V2DBoundingBox
			// to device-coordinates
			Point min = ViewManCtoDC(v2dBoundingBox.min);
			Point max = ViewManCtoDC(v2dBoundingBox.max);

			// the device-coordinates bounding box
			Point dracLeftTop =
				new Point(Math.Min(min.X, max.X), Math.Min(min.Y, max.Y));
			Point dracRightBottom =
				new Point(Math.Max(min.X, max.X), Math.Max(min.Y, max.Y));

			// some wideness for the boundarys
			if(dracLeftTop.X > 0)
				dracLeftTop.X -= 1;
			else dracLeftTop.X = 0;

			if(dracLeftTop.Y > 0)
				dracLeftTop.Y = dracLeftTop.Y - 1;
			else dracLeftTop.Y = 0;

			if(dracRightBottom.X < this.viewForm.Width)
				dracRightBottom.X += 1;
			else dracRightBottom.X = this.viewForm.Width;

			if(dracRightBottom.Y < this.viewForm.Height)
				dracRightBottom.Y = dracRightBottom.Y + 1;
			else dracRightBottom.Y = this.viewForm.Height;

			// otherwise return the intersection result
			if(srcRect.IntersectsWith(
				new Rectangle(dracLeftTop,
							new Size(dracRightBottom.X - dracLeftTop.X,
									dracRightBottom.Y - dracLeftTop.Y))))
			{
				return true;
			}

			// otherwise the bounding boxes do not intersect
			return false;
		}
		#endregion
		//
		//===========================================
		#region context menu handlers
		private void HandleSaveContextMenuItem(object sender, EventArgs e)
		{
			ViewMan2D viewMan2D = this.viewMan as ViewMan2D;
			if(viewMan2D != null)
			{
				viewMan2D.SaveSelectedObjectsAsSymbol();
			}
		}
		/// <summary>
		/// Stores the selected symbol inside the selected mesh's file: needs exactly one BSymbol
		/// and one BMeshObject, in either order. The mesh file is read again from disk, its symbol
		/// chunks are replaced after the user agrees, and the file is rewritten; errors are logged.
		/// </summary>
		private void SaveToMeshViewObjectHook(object sender, EventArgs e)
		{
			if(this.view.Document.SelectedObjects.Count != 2)
				return;
			try
			{
				BSymbol symbol = null;
				BMeshObject meshObject = null;
				IBaseObject o1 = view.Document.SelectedObjects[0];
				IBaseObject o2 = view.Document.SelectedObjects[1];

				if(o1 is BSymbol)
				{
					symbol = o1 as BSymbol;
					meshObject = o2 as BMeshObject;
				}
				else
				{
					meshObject = o1 as BMeshObject;
					symbol = o2 as BSymbol;
				}
				if( (symbol == null) || (meshObject == null))
					return;

				ISceneNode sceneNode = meshObject.GetVisualizationObject();
				if((sceneNode == null) || (sceneNode.NonVisualChunks == null))
					return;

				// the symbol is stored into the mesh file itself
				string meshFileName = meshObject.Filename;
				string meshFilePath;
				// Relative names resolve against the default paths for 3D meshes; a missing file
				// ends the method without a message.
				if(PathListItem.IsRelativePath(meshFileName))
					meshFilePath = IOManager.IORegistry[CyFileType.Mesh_3D].DefaultPaths.GetAbsolutePath(meshFileName);
				else
					meshFilePath = meshFileName;
				if(string.IsNullOrEmpty(meshFilePath) || !File.Exists(meshFilePath))
					return;

				// The chunks written back come from this fresh load of the file.
				sceneNode = SceneManager.LoadSceneNode(meshFilePath);
				if(sceneNode == null)
					return;

				V2DObjectList symbolObjects = new V2DObjectList();
				symbolObjects.AddRange(symbol.V2DObjects.Copy());

				// position of the symbol relative to the mesh in the drawing plane
				Transform3D meshTransform = new Transform3D(meshObject.Transformation);
				Transform3D symbolTransform = new Transform3D(symbol.Transformation);
				Vector3 meshOrigin = new Vector3();
				Vector3 symbolOrigin = new Vector3();
				meshOrigin.Transform(meshTransform.Matrix);
				symbolOrigin.Transform(symbolTransform.Matrix);
				// Symbol position relative to the mesh, taken from the images of the origin under
				// both transforms, with z dropped so it lies in the drawing plane.
				Vector3 offset = symbolOrigin - meshOrigin;
				offset.z = 0.0;

				// keep scaling and rotation around the z-axis of the symbol
				Vector3 scaling = new Vector3();
				Vector3 shearing = new Vector3();
				Vector3 rotation = new Vector3();
				Vector3 translation = new Vector3();
				// Only the symbol's scale and z rotation are kept, then the relative offset is
				// added; its other rotation and shear parts are discarded.
				Matrix4.Decompose(symbolTransform.Matrix, scaling, translation, rotation, shearing);
				Matrix4 symbolMatrix = Matrix4.Scaling(scaling.x, scaling.y, scaling.z);
				Matrix4 rotationMatrix = new Matrix4();
				rotationMatrix.InitZRotated(rotation.z);
				symbolMatrix.PostConcat(rotationMatrix);
				symbolMatrix.PostTranslate(offset);

				PersistentSymbol persistentSymbol = new PersistentSymbol(symbolObjects, symbolMatrix, false);

				bool symbolContained = false;
				foreach(FileChunk fileChunkSource in sceneNode.NonVisualChunks)
				{
					if(fileChunkSource == null)
						continue;
					if(fileChunkSource.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL)
					{
						symbolContained = true;
						break;
					}
				}
				if(symbolContained)
				{
					DialogResult diagResult = MessageBox.Show(
						ResourceHelper.GetString(R.contentAlreadyContainesASymbol),
						ResourceHelper.GetString(R.messageBoxCaption),
						MessageBoxButtons.YesNo,
						MessageBoxIcon.Question);
					if(diagResult == DialogResult.No)
						return;
					// Removes backwards so RemoveAt does not shift entries still to be visited;
					// answering No leaves the file untouched.
					for(int i = sceneNode.NonVisualChunks.Count - 1; i >= 0; i--)
					{
						FileChunk fileChunkSource = sceneNode.NonVisualChunks[i];
						if(fileChunkSource == null)
							continue;
						if(fileChunkSource.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL)
						{
							sceneNode.NonVisualChunks.RemoveAt(i);
						}
					}
				}

				FileChunk symbolFileChunk = SymbolWriter.CreateSymbolChunk(persistentSymbol);

				// no symbol chunk, because there are no elements in symbol
				if(symbolFileChunk == null)
				{
					return;
				}

				sceneNode.NonVisualChunks.Add(symbolFileChunk);
				bool written = SceneManager.WriteSceneNode(sceneNode, meshFilePath);
			}
			catch(Exception ex)
			{
				Logging.Log(this,
					R.symbolConvertCreationError,
					ex, LoggingType.Error);
			}
		}
		/// <summary>
		/// Never aborts thumbnail creation.
		/// </summary>
		private bool ThumbnailImageAbort()
		{
			return false;
		}
		#endregion
	}
}
