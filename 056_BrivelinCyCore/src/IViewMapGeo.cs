using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A view map of a geometry document (2D plan or 3D scene): it takes the view's mouse, key and
	/// drag events for the tools, picks and snaps objects, and zooms and pans the view.
	/// </summary>
	public interface IViewMapGeo : IViewMap
	{
		/// <summary>
		/// True while the tool cursor is not drawn in the view.
		/// </summary>
		bool IsCursorCleared { get; set; }

		/// <summary>
		/// The point at which the tool cursor was last drawn.
		/// </summary>
		Vector3 LastPointDrawn { get; set; }

		/// <summary>
		/// The snap result the tool cursor was last drawn with.
		/// </summary>
		SnapInfo CursorSnapInfo { get; set; }

		void InitViewMap(Vector3 wcMin, Vector3 wcMax);

		void RefreshDragInfoMouseDown(object sender, MouseEventArgs e);

		Ray GetViewRay(Point pixPoint);

		Ray GetViewRay(Vector3 worldPoint);

		bool Snap(Vector3 point, SnapInfo snapInfo);

		bool SelectByPoint(Vector3 point, SelectionList selectedObjects);

		bool SelectByRect(BBox2 selectionRect, SelectionList selectedObjects);

		IMaterial MaterialUnderCursor(Point point, ref Transform3D texTrans);

		BaseObjectCollList ObjectsUnderCursor(Point point, ObjectDetectionArgs args);

		BaseObjectCollList ObjectsUnderCursor(Vector3 point, ObjectDetectionArgs args);

		IBaseObject ObjectUnderCursor(Point point, ObjectDetectionArgs args);

		IBaseObject ObjectUnderCursor(Vector3 point, ObjectDetectionArgs args);

		bool IsValid(IViewMapGeo startViewMap, Tool tool);

		void ZoomFactor(double factor, bool immediateUpdate);

		void ZoomIn();

		void ZoomOut();

		void PanStepX(int panStep, bool immediateUpdate);

		void PanStepY(int panStep, bool immediateUpdate);

		void ShowDragPoints(BaseObject obj);

		void HideDragPoints(BaseObject obj);

		void OnPaint(object sender, PaintEventArgs e);

		void OnMouseEnter(object sender, EventArgs e);

		void OnMouseLeave(object sender, EventArgs e);

		void OnMouseMove(object sender, MouseEventArgs e);

		void OnMouseDown(object sender, MouseEventArgs e);

		void OnMouseUp(object sender, MouseEventArgs e, ContextMenu contextMenu);

		void OnMouseWheel(object sender, MouseEventArgs e);

		void OnDoubleClick(object sender, EventArgs e);

		void OnKeyDown(object sender, KeyEventArgs e);

		void OnKeyUp(object sender, KeyEventArgs e);

		bool ProcessDialogKey(Keys keyData);

		/// <summary>
		/// Starts the tool that places the given file (object, symbol, material...) in this view.
		/// </summary>
		void StartInsertionTool(string fileName, CyFileType fileType, int keyState);

		void OnDragDrop(object sender, DragEventArgs e);

		void OnDragEnter(object sender, DragEventArgs e);

		void OnDragLeave(object sender, EventArgs e);

		void OnDragOver(object sender, DragEventArgs e);

		void OnDragGiveFeedback(object sender, GiveFeedbackEventArgs e);

		void OnQueryContinueDrag(object sender, QueryContinueDragEventArgs e);

		void OnFormTimer(object sender, EventArgs e);

		void OnPrintPage(object sender, PrintPageEventArgs e);

		void OnClosing(object sender, CancelEventArgs e);

		void OnClosed(object sender, EventArgs e);

		void OnVisibleChanged(object sender, EventArgs e);

		void OnActivated(object sender, EventArgs e);

		void OnDeactivated(object sender, EventArgs e);
	}
}
