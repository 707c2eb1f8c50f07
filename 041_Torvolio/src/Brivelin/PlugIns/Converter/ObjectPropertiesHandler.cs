using System;
using System.Management;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;

namespace Brivelin.PlugIns.Converter
{
	/// <summary>
	/// Holds Information about the Object to be displayed in the properties dialog
	/// </summary>
	public class ObjectPropertiesHandler : CyDialogObject
	{
		/// <summary>
		/// The settings are kept in the inherited data list, to be used as this object's dialog
		/// data.
		/// </summary>
		public ObjectPropertiesHandler(CyDialogData settings)
		{
			dataObjects.Add(settings);
		}

	}
}
