using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Sections
{
	/// <summary>
	/// The properties of a section (<see cref="BSection"/>): its name (e.g. "A"), how deep it looks
	/// behind the section line, the height it covers from its bottom level, and the line of the
	/// section line in the plan.
	/// </summary>
	[Serializable]
	public class SectionProperties : BaseProperties, ICyDialogDefaultsProvider
	{
		private double depth = 10.0;
		private double height = 10.0;
		private double bottomLevel = -1.0;
		private LineProperties lineProps = new LineProperties();

		public SectionProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
			this.ObjectName = "A";
			this.lineProps.LineColor = Color.Black;
		}

		public SectionProperties(SectionProperties source)
			: base(source)
		{
			source.CopyValuesTo(this);
		}

		protected SectionProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.depth = info.GetDouble("Depth");
			this.height = info.GetDouble("Height");
			this.bottomLevel = info.GetDouble("BottomLevel");
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
		}

		/// <summary>How far the section looks behind its line (world units).</summary>
		public double Depth
		{
			get { return this.depth; }
			set { this.depth = value; }
		}

		/// <summary>The height the section covers above its bottom level (world units).</summary>
		public double Height
		{
			get { return this.height; }
			set { this.height = value; }
		}

		/// <summary>The lowest level the section covers (world z).</summary>
		public double BottomLevel
		{
			get { return this.bottomLevel; }
			set { this.bottomLevel = value; }
		}

		/// <summary>The line of the section line in the plan.</summary>
		public LineProperties LineProps
		{
			get { return this.lineProps; }
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			this.depth = category.GetValue<double>("Depth", this.depth);
			this.height = category.GetValue<double>("Height", this.height);
			this.bottomLevel = category.GetValue<double>("BottomLevel", this.bottomLevel);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			category.SetValue("Depth", this.depth);
			category.SetValue("Height", this.height);
			category.SetValue("BottomLevel", this.bottomLevel);
			return category.Configuration.PersistChanges();
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			SectionProperties target = destination as SectionProperties;
			if (target == null || target == this)
			{
				return;
			}
			target.depth = this.depth;
			target.height = this.height;
			target.bottomLevel = this.bottomLevel;
			target.lineProps = (LineProperties)this.lineProps.Clone();
		}

		public override object Clone()
		{
			return new SectionProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Depth", this.depth);
			info.AddValue("Height", this.height);
			info.AddValue("BottomLevel", this.bottomLevel);
			info.AddValue("LineProps", this.lineProps);
		}
	}
}
