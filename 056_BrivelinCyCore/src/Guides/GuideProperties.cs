/*
 * Holds the settings that new guides take: the guide kind, the line type, how far the line
 * reaches, and the line properties. A new instance starts as a straight guide drawn with the line
 * pen, extended through both points, with a DodgerBlue line. Copies go through CopyValuesTo, which
 * clones the line properties so that two instances never share one. ReadDefaults and WriteDefaults
 * exchange the three enums and the line colour with a configuration category as integers, and
 * serialization stores all four fields by key.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// The properties of guides (<see cref="BGuide"/>): their kind, how far they reach and the
	/// line they are drawn with.
	/// </summary>
	[Serializable]
	public class GuideProperties : BaseProperties, ICyDialogDefaultsProvider
	{
		private GuideType guideType = GuideType.Straight;
		private GuideLineType lineType = GuideLineType.LinePen;
		private GuideLineExtensionType extensionType = GuideLineExtensionType.StraightLineTwoPointExtended;
		private LineProperties lineProps = new LineProperties();

		public GuideProperties()
			: base(typeof(BGuide), 0)
		{
			this.lineProps.LineColor = Color.DodgerBlue;
		}

		public GuideProperties(GuideProperties source)
			: base(source)
		{
			// The copy constructor relies on CopyValuesTo to take over the fields and clone the
			// line properties.
			source.CopyValuesTo(this);
		}

		protected GuideProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// These keys must match the names written in GetObjectData.
			this.guideType = (GuideType)info.GetValue("GuideType", typeof(GuideType));
			this.lineType = (GuideLineType)info.GetValue("LineType", typeof(GuideLineType));
			this.extensionType = (GuideLineExtensionType)info.GetValue("ExtensionType", typeof(GuideLineExtensionType));
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
		}

		public GuideType GuideType
		{
			get { return this.guideType; }
			set { this.guideType = value; }
		}

		public GuideLineType LineType
		{
			get { return this.lineType; }
			set { this.lineType = value; }
		}

		public GuideLineExtensionType ExtensionType
		{
			get { return this.extensionType; }
			set { this.extensionType = value; }
		}

		/// <summary>
		/// The line guides are drawn with.
		/// </summary>
		public LineProperties LineProps
		{
			// There is no setter; callers change the returned instance in place.
			get { return this.lineProps; }
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			// Each stored integer is cast back to its enum, and the current value is passed as the
			// fallback.
			this.guideType = (GuideType)category.GetValue<int>("GuideType", (int)this.guideType);
			this.lineType = (GuideLineType)category.GetValue<int>("LineType", (int)this.lineType);
			this.extensionType = (GuideLineExtensionType)category.GetValue<int>("ExtensionType", (int)this.extensionType);
			// The colour is stored as an ARGB integer and read back with Color.FromArgb; it is the
			// only line property kept in the defaults.
			this.lineProps.LineColor = Color.FromArgb(category.GetValue<int>("LineColor", this.lineProps.LineColor.ToArgb()));
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			category.SetValue("GuideType", (int)this.guideType);
			category.SetValue("LineType", (int)this.lineType);
			category.SetValue("ExtensionType", (int)this.extensionType);
			category.SetValue("LineColor", this.lineProps.LineColor.ToArgb());
			// The result reports whether the configuration could persist the new values.
			return category.Configuration.PersistChanges();
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			GuideProperties target = destination as GuideProperties;
			// A destination of another type receives only the base values, and copying onto itself
			// is skipped.
			if (target == null || target == this)
			{
				return;
			}
			target.guideType = this.guideType;
			target.lineType = this.lineType;
			target.extensionType = this.extensionType;
			target.lineProps = (LineProperties)this.lineProps.Clone();
		}

		public override object Clone()
		{
			// Cloning uses the copy constructor, so the clone gets its own line properties.
			return new GuideProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("GuideType", this.guideType);
			info.AddValue("LineType", this.lineType);
			info.AddValue("ExtensionType", this.extensionType);
			info.AddValue("LineProps", this.lineProps);
		}
	}
}
