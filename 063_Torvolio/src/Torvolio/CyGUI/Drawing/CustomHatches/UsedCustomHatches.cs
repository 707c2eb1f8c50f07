using System;
using System.Collections.Generic;

namespace Torvolio.CyGUI.Drawing.CustomHatches
{
	/// <summary>
	/// The custom hatches in use in the application, which the settings keep.
	/// </summary>
	[Serializable()]
	public class UsedCustomHatches : List<CustomHatch>
	{
	}
}
