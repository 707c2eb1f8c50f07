using System;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A one-click tool that chooses a plane and hands it on as its resulting object (the tool
	/// below takes it in OnDataReceived): in 3D views the plane of the face snapped on, in 2D views
	/// the view plane. The plane's Tag holds the clicked point projected onto it. A click that
	/// gives no plane (or, when only horizontal planes count, a sloped one) leaves the tool
	/// waiting for the next click.
	/// </summary>
	public class ToolChoosePlane : ToolOnePoint
	{
		protected bool onlyHorizontal;
		private Plane chosenPlane;

		public ToolChoosePlane(Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText, null, ExclusiveMode.Exclusive)
		{
			this.restrictToWorkingPlane = false;
			this.cursor = new CursorChoosePlane(this);
		}

		public Plane ChosenPlane
		{
			get { return this.chosenPlane; }
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			this.chosenPlane = null;

			if (this.currentViewMap is ViewMap3D)
			{
				SnapInfo info = this.SnapInfo;
				if (info != null)
				{
					// The first snap entry with a plane decides.
					foreach (SnapData snapData in info)
					{
						if (snapData.SnapPlane != null)
						{
							this.chosenPlane = new Plane(snapData.SnapPlane);
							break;
						}
					}
				}
			}
			else if (this.currentViewMap is ViewMap2D)
			{
				this.chosenPlane = new Plane(((ViewMap2D)this.currentViewMap).ViewMan2D.ViewPlane);
			}

			if (this.chosenPlane == null || (this.onlyHorizontal && !this.chosenPlane.Normal.NearEqual(Vector3.unitZ)))
			{
				this.chosenPlane = null;
				return Result.GoOn;
			}

			this.chosenPlane.Tag = this.chosenPlane.Project(this.currentPoint);
			this.resultingObject = this.chosenPlane;
			return Result.Object;
		}
	}
}
