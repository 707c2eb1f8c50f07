using System;
using System.Collections.Generic;

namespace Torvolio.CyGUI.Drawing.CustomHatches
{
	/// <summary>
	/// A custom hatch: the designs drawn one over the other in a fill of style CustomHatch.
	/// </summary>
	[Serializable()]
	public class CustomHatch
	{
		private List<CustomHatchDesign> cHatchDesignList = new List<CustomHatchDesign>();

		public CustomHatch()
		{
		}

		/// <summary>
		/// Create a copy of source.
		/// </summary>
		public CustomHatch(CustomHatch source)
		{
			CopyValuesFrom(source);
		}

		public List<CustomHatchDesign> CHatchDesignList
		{
			get { return cHatchDesignList; }
		}

		public void CopyValuesFrom(CustomHatch source)
		{
			List<CustomHatchDesign> designs = new List<CustomHatchDesign>();
			foreach (CustomHatchDesign design in source.cHatchDesignList)
				designs.Add(new CustomHatchDesign(design));
			cHatchDesignList = designs;
		}
	}
}
