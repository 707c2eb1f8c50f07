/*
 * Holds how the snap points of a 3D view are drawn and moves these five values between the dialog,
 * the configuration, binary serialization and a ViewMap3D. The copy constructor and Clone both go
 * through CopyValuesTo. ReadDefaults and WriteDefaults map each field to its own configuration
 * key. The serialization constructor reads back the keys that GetObjectData writes. ApplyToViewMap
 * hands the values to a view, turning each Color into a Color4.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// How the snap points of a 3D view are drawn: shown or not, their radius, colour, colour when
	/// highlighted, and transparency.
	/// </summary>
	[Serializable]
	public class Snap3dSettings : BaseProperties, ICyDialogDefaultsProvider
	{
		private bool visible = true;
		private int radius = 4;
		private Color color = Color.Blue;
		private Color highlightColor = Color.Red;
		private double transparency = 0.0;

		public Snap3dSettings()
			: base(typeof(BView3D), 0)
		{
		}

		public Snap3dSettings(Snap3dSettings source)
			: base(source)
		{
			// CopyValuesTo also runs the base class copy, so the base part and these fields are
			// both taken from source here.
			source.CopyValuesTo(this);
		}

		protected Snap3dSettings(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.visible = info.GetBoolean("Visible");
			this.radius = info.GetInt32("Radius");
			this.color = (Color)info.GetValue("Color", typeof(Color));
			this.highlightColor = (Color)info.GetValue("HighlightColor", typeof(Color));
			this.transparency = info.GetDouble("Transparency");
		}

		public bool SnapPointsVisible
		{
			get { return this.visible; }
			set { this.visible = value; }
		}

		/// <summary>The radius of a snap point (pixels).</summary>
		public int SnapPointDrawingRadius
		{
			get { return this.radius; }
			set { this.radius = value; }
		}

		public Color SnapPointColor
		{
			get { return this.color; }
			set { this.color = value; }
		}

		public Color SnapPointHighlightColor
		{
			get { return this.highlightColor; }
			set { this.highlightColor = value; }
		}

		/// <summary>0 opaque ... 1 invisible.</summary>
		public double SnapPointTransparency
		{
			get { return this.transparency; }
			set { this.transparency = value; }
		}

		/// <summary>
		/// A null view is skipped without an error.
		/// </summary>
		public void ApplyToViewMap(ViewMap3D viewMap)
		{
			if (viewMap == null)
			{
				return;
			}
			viewMap.SnapPointsVisible = this.visible;
			viewMap.SnapPointDrawingRadius = this.radius;
			viewMap.SnapPointColor = new Color4(this.color);
			viewMap.SnapPointHighlightColor = new Color4(this.highlightColor);
			viewMap.SnapPointTransparency = this.transparency;
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			// Each key gets the current field as its fallback value, so a fresh object falls back
			// to its field defaults.
			this.visible = category.GetValue<bool>("SnapPointsVisible", this.visible);
			this.radius = category.GetValue<int>("SnapPointRadius", this.radius);
			// Colours are kept in the configuration as ARGB ints, so Color.Blue is stored as
			// -16776961. Color.FromArgb brings it back as an unnamed colour, which Equals does not
			// match to Color.Blue.
			this.color = Color.FromArgb(category.GetValue<int>("SnapPointColor", this.color.ToArgb()));
			this.highlightColor = Color.FromArgb(category.GetValue<int>("SnapPointHighlightColor", this.highlightColor.ToArgb()));
			this.transparency = category.GetValue<double>("SnapPointTransparency", this.transparency);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			category.SetValue("SnapPointsVisible", this.visible);
			category.SetValue("SnapPointRadius", this.radius);
			category.SetValue("SnapPointColor", this.color.ToArgb());
			category.SetValue("SnapPointHighlightColor", this.highlightColor.ToArgb());
			category.SetValue("SnapPointTransparency", this.transparency);
			// Unlike ReadDefaults, this does not return a fixed true: the result is whatever
			// PersistChanges reports.
			return category.Configuration.PersistChanges();
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			Snap3dSettings target = destination as Snap3dSettings;
			// A destination of another type, or this object itself, receives only the base copy
			// made above.
			if (target == null || target == this)
			{
				return;
			}
			target.visible = this.visible;
			target.radius = this.radius;
			target.color = this.color;
			target.highlightColor = this.highlightColor;
			target.transparency = this.transparency;
		}

		public override object Clone()
		{
			return new Snap3dSettings(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// These keys are not the configuration keys ("Visible", not "SnapPointsVisible"). They
			// must stay equal to the ones the serialization constructor reads.
			info.AddValue("Visible", this.visible);
			info.AddValue("Radius", this.radius);
			info.AddValue("Color", this.color);
			info.AddValue("HighlightColor", this.highlightColor);
			info.AddValue("Transparency", this.transparency);
		}
	}
}
