using System;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// Runs the sun over the day in a 3D view to show the shadows: moving the mouse across the
	/// view sets the time of day (left edge midnight, right edge the next midnight) of the view's
	/// sun data, and the view is lit by the sun (or the moon) of that time. A click keeps the time
	/// and the sun in the view's sun data; cancelling gives the view its light back.
	/// </summary>
	public class ShadowSimTool : Tool
	{
		private readonly ViewMap3D viewMap3D;
		private readonly SunAndMoonData sunData;
		private readonly SunAndMoonData simulatedSun;

		public ShadowSimTool(Document doc, IView view, BFoil foil)
			: base(doc, foil, null, null, ExclusiveMode.Nestable)
		{
			this.restrictToWorkingPlane = false;
			this.flags |= ToolFlags.NoPointConstruction;

			this.viewMap3D = view != null ? view.ViewMap as ViewMap3D : null;
			if (this.viewMap3D == null)
			{
				return;
			}
			// the view's own sun, else the one of the visualisation settings
			BView3D viewFoil = this.viewMap3D.ViewFoil as BView3D;
			this.sunData = viewFoil != null ? viewFoil.SunAndMoonProps : null;
			if (this.sunData == null)
			{
				this.sunData = Application.VisuSettings.SunAndMoon;
			}
			if (this.sunData != null)
			{
				this.simulatedSun = new SunAndMoonData(this.sunData);
				this.simulatedSun.Enabled = true;
			}
		}

		/// <summary>
		/// True when the tool has a 3D view and sun data to simulate with.
		/// </summary>
		public bool HasValidData
		{
			get { return this.viewMap3D != null && this.simulatedSun != null; }
		}

		public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnMouseMove(sender, e, viewMap);
			if (!this.HasValidData || viewMap != this.viewMap3D || this.viewMap3D.ViewForm == null)
			{
				return result;
			}

			int width = this.viewMap3D.ViewForm.ClientSize.Width;
			if (width <= 0)
			{
				return result;
			}
			double hours = 24.0 * Math.Max(0, Math.Min(e.X, width)) / width;
			this.simulatedSun.DateTime = this.sunData.DateTime.Date.AddHours(hours);
			this.simulatedSun.ApplyToViewMap(this.viewMap3D);
			this.viewMap3D.ViewForm.Invalidate();
			Application.StatusbarText = this.simulatedSun.DateTime.ToString("g");
			return result;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			if (this.HasValidData)
			{
				// the view keeps the sun of the chosen time
				this.sunData.DateTime = this.simulatedSun.DateTime;
				this.sunData.Enabled = true;
			}
			return Result.Done;
		}

		public override void OnDeactivate(Result result)
		{
			base.OnDeactivate(result);
			if (this.HasValidData)
			{
				// kept (Done) or not, the view is lit by its own sun data again
				this.sunData.ApplyToViewMap(this.viewMap3D);
				if (this.viewMap3D.ViewForm != null)
				{
					this.viewMap3D.ViewForm.Invalidate();
				}
			}
		}
	}
}
