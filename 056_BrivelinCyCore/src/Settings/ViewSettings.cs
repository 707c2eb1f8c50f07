/*
 * Holds the display settings of a 3D view: the display mode, the background mode, a single
 * background colour, four gradient colours and an image file. These values are carried between the
 * dialog, the configuration, binary serialization and a ViewMap3D. Copying and Clone go through
 * CopyValuesTo. The configuration keeps enums and colours as ints, while serialization stores them
 * as objects under matching keys. ApplyToViewMap sets every value on the view and ends with the
 * background mode.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The display settings of a 3D view: how objects are drawn and what is drawn behind them (a
	/// colour, a gradient of four colours or an image).
	/// </summary>
	[Serializable]
	public class ViewSettings : BaseProperties, ICyDialogDefaultsProvider
	{
		private DisplayMode displayMode = DisplayMode.GouraudTextured;
		private BackgroundMode backgroundMode = BackgroundMode.SingleColor;
		private Color backgroundColor = Color.White;
		private Color topColor = Color.FromArgb(160, 190, 230);
		private Color highColor = Color.FromArgb(210, 225, 245);
		private Color lowColor = Color.FromArgb(200, 200, 190);
		private Color bottomColor = Color.FromArgb(120, 120, 110);
		/// <summary>
		/// The setter and ReadDefaults both turn null into an empty string, so code reading this
		/// field can test for emptiness without a null check.
		/// </summary>
		private string backgroundImage = string.Empty;

		public ViewSettings()
			: base(typeof(BView3D), 0)
		{
		}

		public ViewSettings(ViewSettings source)
			: base(source)
		{
			// CopyValuesTo chains to the base copy first, so this one call fills the base part and
			// the display fields from source.
			source.CopyValuesTo(this);
		}

		protected ViewSettings(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// The enums come back here as boxed values, unlike in the configuration, where they
			// are kept as plain ints.
			this.displayMode = (DisplayMode)info.GetValue("DisplayMode", typeof(DisplayMode));
			this.backgroundMode = (BackgroundMode)info.GetValue("BackgroundMode", typeof(BackgroundMode));
			this.backgroundColor = (Color)info.GetValue("BackgroundColor", typeof(Color));
			this.topColor = (Color)info.GetValue("TopColor", typeof(Color));
			this.highColor = (Color)info.GetValue("HighColor", typeof(Color));
			this.lowColor = (Color)info.GetValue("LowColor", typeof(Color));
			this.bottomColor = (Color)info.GetValue("BottomColor", typeof(Color));
			this.backgroundImage = info.GetString("BackgroundImage");
		}

		public DisplayMode DisplayMode
		{
			get { return this.displayMode; }
			set { this.displayMode = value; }
		}

		public BackgroundMode BackgroundMode
		{
			get { return this.backgroundMode; }
			set { this.backgroundMode = value; }
		}

		public Color BackgroundColor
		{
			get { return this.backgroundColor; }
			set { this.backgroundColor = value; }
		}

		public Color TopColor
		{
			get { return this.topColor; }
			set { this.topColor = value; }
		}

		public Color HighColor
		{
			get { return this.highColor; }
			set { this.highColor = value; }
		}

		public Color LowColor
		{
			get { return this.lowColor; }
			set { this.lowColor = value; }
		}

		public Color BottomColor
		{
			get { return this.bottomColor; }
			set { this.bottomColor = value; }
		}

		/// <summary>
		/// The file of the background image; empty for none.
		/// </summary>
		public string BackgroundImage
		{
			get { return this.backgroundImage; }
			// A null value is stored as an empty string, which means no image.
			set { this.backgroundImage = value ?? string.Empty; }
		}

		/// <summary>
		/// Gives the view its display mode, background mode, colours and image.
		/// </summary>
		public void ApplyToViewMap(ViewMap3D viewMap)
		{
			// A null view is skipped without an error.
			if (viewMap == null)
			{
				return;
			}
			viewMap.DisplayMode = this.displayMode;
			viewMap.BackgroundColor = new Color4(this.backgroundColor);
			viewMap.BackgroundTopColor = new Color4(this.topColor);
			viewMap.BackgroundHighColor = new Color4(this.highColor);
			viewMap.BackgroundLowColor = new Color4(this.lowColor);
			viewMap.BackgroundBottomColor = new Color4(this.bottomColor);
			viewMap.BackgroundImageFileName = this.backgroundImage;
			// The mode is set only after every colour and the image name are in place, so the view
			// already holds all the values that any of the modes can use.
			viewMap.BackgroundMode = this.backgroundMode;
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			// Enums are stored by their numeric value, so reordering the members of DisplayMode or
			// BackgroundMode changes what entries already written will mean.
			this.displayMode = (DisplayMode)category.GetValue<int>("DisplayMode", (int)this.displayMode);
			this.backgroundMode = (BackgroundMode)category.GetValue<int>("BackgroundMode", (int)this.backgroundMode);
			// Colours are kept as ARGB ints. For example, the default top colour (160,190,230)
			// with alpha 255 is 0xFFA0BEE6, which is written as -6242586 and read back through
			// FromArgb with the same value.
			this.backgroundColor = Color.FromArgb(category.GetValue<int>("BackgroundColor", this.backgroundColor.ToArgb()));
			this.topColor = Color.FromArgb(category.GetValue<int>("TopColor", this.topColor.ToArgb()));
			this.highColor = Color.FromArgb(category.GetValue<int>("HighColor", this.highColor.ToArgb()));
			this.lowColor = Color.FromArgb(category.GetValue<int>("LowColor", this.lowColor.ToArgb()));
			this.bottomColor = Color.FromArgb(category.GetValue<int>("BottomColor", this.bottomColor.ToArgb()));
			// The null check keeps the field non-null even if the configuration returns null.
			this.backgroundImage = category.GetValue<string>("BackgroundImage", this.backgroundImage) ?? string.Empty;
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			category.SetValue("DisplayMode", (int)this.displayMode);
			category.SetValue("BackgroundMode", (int)this.backgroundMode);
			category.SetValue("BackgroundColor", this.backgroundColor.ToArgb());
			category.SetValue("TopColor", this.topColor.ToArgb());
			category.SetValue("HighColor", this.highColor.ToArgb());
			category.SetValue("LowColor", this.lowColor.ToArgb());
			category.SetValue("BottomColor", this.bottomColor.ToArgb());
			category.SetValue("BackgroundImage", this.backgroundImage);
			return category.Configuration.PersistChanges();
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			// The base copy runs before the type check, so it is called for every destination,
			// including this object itself.
			base.CopyValuesTo(destination);
			ViewSettings target = destination as ViewSettings;
			if (target == null || target == this)
			{
				return;
			}
			// Colours and the image name are value types or immutable strings, so plain assignment
			// gives the target its own values.
			target.displayMode = this.displayMode;
			target.backgroundMode = this.backgroundMode;
			target.backgroundColor = this.backgroundColor;
			target.topColor = this.topColor;
			target.highColor = this.highColor;
			target.lowColor = this.lowColor;
			target.bottomColor = this.bottomColor;
			target.backgroundImage = this.backgroundImage;
		}

		public override object Clone()
		{
			// The result is always a ViewSettings, even when Clone is called on a derived type
			// that does not override it.
			return new ViewSettings(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// Each key here must match the one the serialization constructor reads, or
			// deserializing will fail to find it.
			info.AddValue("DisplayMode", this.displayMode);
			info.AddValue("BackgroundMode", this.backgroundMode);
			info.AddValue("BackgroundColor", this.backgroundColor);
			info.AddValue("TopColor", this.topColor);
			info.AddValue("HighColor", this.highColor);
			info.AddValue("LowColor", this.lowColor);
			info.AddValue("BottomColor", this.bottomColor);
			info.AddValue("BackgroundImage", this.backgroundImage);
		}
	}
}
