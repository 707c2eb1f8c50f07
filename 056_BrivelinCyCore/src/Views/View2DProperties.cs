using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Views
{
	/// <summary>
	/// The properties of a 2D view (<see cref="BView2D"/>): its name, its scale, how 3D objects are
	/// drawn in it (exact, contour, hidden lines of sections) and, for a section view, the line and
	/// fill of the cut faces.
	/// </summary>
	[Serializable]
	public class View2DProperties : BaseProperties
	{
		private double scale = 100.0;
		private bool sectionView;
		private bool exact3DObjects = true;
		private bool contour3DObjects;
		private bool sectionHiddenLine;
		private LineProperties clipLineProps;
		private FillProperties clipFillProps;

		public View2DProperties(bool isSectionView)
			: base(typeof(BView2D), 0)
		{
			this.sectionView = isSectionView;
		}

		public View2DProperties(View2DProperties source)
			: base(source)
		{
			source.CopyValuesTo(this);
		}

		protected View2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.scale = info.GetDouble("Scale");
			this.sectionView = info.GetBoolean("SectionView");
			this.exact3DObjects = info.GetBoolean("Exact3DObjects");
			this.contour3DObjects = info.GetBoolean("Contour3DObjects");
			this.sectionHiddenLine = info.GetBoolean("SectionHiddenLine");
			this.clipLineProps = (LineProperties)info.GetValue("ClipLineProps", typeof(LineProperties));
			this.clipFillProps = (FillProperties)info.GetValue("ClipFillProps", typeof(FillProperties));
		}

		/// <summary>
		/// The properties list a new 2D view foil is made with: one set of view properties named
		/// <paramref name="name"/> with the scale of the view manager.
		/// </summary>
		public static BasePropertiesCollList CreateDefaultPropertiesList(string name, ViewMan viewMan)
		{
			ViewMan2D viewMan2D = viewMan as ViewMan2D;
			View2DProperties props = new View2DProperties(viewMan is ViewManSection);
			props.ObjectName = name;
			if (viewMan2D != null)
			{
				props.Scale = viewMan2D.Scale;
				props.Exact3DObjects = ((int)viewMan2D.RepresentationFlags & 1) == 1;
				props.Contour3DObjects = ((int)viewMan2D.RepresentationFlags & 2) == 2;
				props.SectionHiddenLine = ((int)viewMan2D.RepresentationFlags & 4) == 4;
			}
			BasePropertiesCollList list = new BasePropertiesCollList(1);
			list.Add(props);
			return list;
		}

		/// <summary>
		/// The scale of the view (1:Scale).
		/// </summary>
		public double Scale
		{
			get { return this.scale; }
			set { this.scale = value; }
		}

		/// <summary>
		/// Reads the scale stored in the defaults of the 2D view properties (key "Scale"); false when the
		/// defaults have no category.
		/// </summary>
		public bool ReadDefaultScale(CyDialogDefaultsEventArgs eventArgs)
		{
			Torvolio.PrilaZo.Configuration.CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			this.scale = category.GetValue("Scale", this.scale);
			return true;
		}

		/// <summary>
		/// True for the view of a section.
		/// </summary>
		public bool SectionView
		{
			get { return this.sectionView; }
			set { this.sectionView = value; }
		}

		public bool Exact3DObjects
		{
			get { return this.exact3DObjects; }
			set { this.exact3DObjects = value; }
		}

		public bool Contour3DObjects
		{
			get { return this.contour3DObjects; }
			set { this.contour3DObjects = value; }
		}

		public bool SectionHiddenLine
		{
			get { return this.sectionHiddenLine; }
			set { this.sectionHiddenLine = value; }
		}

		/// <summary>
		/// The line of the cut faces of a section view.
		/// </summary>
		public LineProperties ClipLineProps
		{
			get { return this.clipLineProps; }
			set { this.clipLineProps = value; }
		}

		/// <summary>
		/// The fill of the cut faces of a section view.
		/// </summary>
		public FillProperties ClipFillProps
		{
			get { return this.clipFillProps; }
			set { this.clipFillProps = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			View2DProperties target = destination as View2DProperties;
			if (target == null || target == this)
			{
				return;
			}
			target.scale = this.scale;
			target.sectionView = this.sectionView;
			target.exact3DObjects = this.exact3DObjects;
			target.contour3DObjects = this.contour3DObjects;
			target.sectionHiddenLine = this.sectionHiddenLine;
			target.clipLineProps = this.clipLineProps;
			target.clipFillProps = this.clipFillProps;
		}

		public override object Clone()
		{
			return new View2DProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Scale", this.scale);
			info.AddValue("SectionView", this.sectionView);
			info.AddValue("Exact3DObjects", this.exact3DObjects);
			info.AddValue("Contour3DObjects", this.contour3DObjects);
			info.AddValue("SectionHiddenLine", this.sectionHiddenLine);
			info.AddValue("ClipLineProps", this.clipLineProps);
			info.AddValue("ClipFillProps", this.clipFillProps);
		}
	}
}
