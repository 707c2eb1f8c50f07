using System;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.Preview;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The visualisation settings of the program (<see cref="Application.VisuSettings"/>): the
	/// defaults every new 3D view starts with (display and background, snap points, sun and moon,
	/// raytracing, walkthrough). Each part is a dialog data object of the settings dialog and reads
	/// its defaults from the configuration. Made for a preview control, it holds the preview's
	/// display and snap settings and gives them back with <see cref="ApplyToPreview"/>.
	/// </summary>
	public class VisuSettings : CyDialogObject
	{
		private readonly ViewSettings view = new ViewSettings();
		private readonly Snap3dSettings snap3d = new Snap3dSettings();
		private readonly SunAndMoonData sunAndMoon = new SunAndMoonData();
		private readonly RaytraceSettings raytrace = new RaytraceSettings();
		private readonly WalkthroughSettings walkthrough = new WalkthroughSettings();

		public VisuSettings()
		{
			this.dataObjects.Add(this.view);
			this.dataObjects.Add(this.snap3d);
			this.dataObjects.Add(this.sunAndMoon);
			this.dataObjects.Add(this.raytrace);
			this.dataObjects.Add(this.walkthrough);
		}

		/// <summary>
		/// The settings of a preview control: display and background, and snap points.
		/// </summary>
		public VisuSettings(TorvolioPreview preview)
		{
			this.dataObjects.Add(this.view);
			this.dataObjects.Add(this.snap3d);
			if (preview == null)
			{
				return;
			}
			this.view.DisplayMode = preview.DisplayMode;
			this.view.BackgroundMode = preview.BackgroundMode;
			this.view.BackgroundColor = preview.BackgroundColor;
			this.view.TopColor = preview.BackgroundTopColor;
			this.view.HighColor = preview.BackgroundHighColor;
			this.view.LowColor = preview.BackgroundLowColor;
			this.view.BottomColor = preview.BackgroundBottomColor;
			this.snap3d.SnapPointsVisible = preview.SnapPointsVisible;
			this.snap3d.SnapPointDrawingRadius = preview.SnapPointRadius;
			this.snap3d.SnapPointColor = preview.SnapPointColor;
			this.snap3d.SnapPointHighlightColor = preview.SnapPointHighlightColor;
			this.snap3d.SnapPointTransparency = preview.SnapPointTransparency;
		}

		public ViewSettings View
		{
			get { return this.view; }
		}

		public Snap3dSettings Snap3d
		{
			get { return this.snap3d; }
		}

		public SunAndMoonData SunAndMoon
		{
			get { return this.sunAndMoon; }
		}

		public RaytraceSettings Raytrace
		{
			get { return this.raytrace; }
		}

		public WalkthroughSettings Walkthrough
		{
			get { return this.walkthrough; }
		}

		/// <summary>
		/// Reads the defaults of every part (a part never written keeps its values).
		/// </summary>
		public void ReadDefaults()
		{
			foreach (CyDialogData settings in this.dataObjects)
			{
				ICyDialogDefaultsProvider provider = settings as ICyDialogDefaultsProvider;
				if (provider != null)
				{
					provider.ReadDefaults(new CyDialogDefaultsEventArgs(settings, false));
				}
			}
		}

		/// <summary>
		/// Gives a preview control the display, background and snap point settings.
		/// </summary>
		public void ApplyToPreview(TorvolioPreview preview)
		{
			if (preview == null)
			{
				return;
			}
			preview.DisplayMode = this.view.DisplayMode;
			preview.BackgroundColor = this.view.BackgroundColor;
			preview.BackgroundTopColor = this.view.TopColor;
			preview.BackgroundHighColor = this.view.HighColor;
			preview.BackgroundLowColor = this.view.LowColor;
			preview.BackgroundBottomColor = this.view.BottomColor;
			preview.BackgroundMode = this.view.BackgroundMode;
			preview.SnapPointsVisible = this.snap3d.SnapPointsVisible;
			preview.SnapPointRadius = this.snap3d.SnapPointDrawingRadius;
			preview.SnapPointColor = this.snap3d.SnapPointColor;
			preview.SnapPointHighlightColor = this.snap3d.SnapPointHighlightColor;
			preview.SnapPointTransparency = this.snap3d.SnapPointTransparency;
			preview.Invalidate();
		}
	}
}
