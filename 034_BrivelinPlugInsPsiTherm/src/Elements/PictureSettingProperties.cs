using System;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Which kinds of objects the printed pictures of a detail show
	/// (PsiDetailElement.SetVisibleObjectTypesByPictureSettingProperties); each flag stands for one
	/// object type of the detail or of the drawing.
	/// </summary>
	[Serializable]
	public class PictureSettingProperties
	{
		public bool SuperElementPoly { get; set; } = true;
		public bool SuperElementRect { get; set; } = true;
		public bool BoundaryElement { get; set; } = true;
		public bool PsiColorElement { get; set; } = true;
		public bool UvValueSectionElement { get; set; } = true;
		public bool TemperatureLabel { get; set; } = true;
		public bool ColorBarElement { get; set; } = true;
		public bool HeatSourceElement { get; set; } = true;
		public bool PsiDetailElement { get; set; }
		public bool PsiIsoElement { get; set; } = true;
		public bool PsiNetElement { get; set; }
		public bool HeatFlowArrowElement { get; set; }
		public bool HeatFlowColorElement { get; set; }
		public bool HeatFlowIsoElement { get; set; }
		public bool BoundaryLegendElement { get; set; } = true;
		public bool MaterialLegendElement { get; set; } = true;
		public bool BaseLine { get; set; } = true;
		public bool GuideLine { get; set; }
		public bool BText { get; set; } = true;
		public bool Measure { get; set; } = true;

		/// <summary>
		/// A copy with the same flags.
		/// </summary>
		public PictureSettingProperties Clone()
		{
			return (PictureSettingProperties)MemberwiseClone();
		}
	}
}
