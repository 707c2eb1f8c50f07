using System;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.Converter
{
	/// <summary>
	///     Dialog object that carries the converter settings.
	/// </summary>
	public class ObjectPropertiesHandler : CyDialogObject
	{
		/// <summary>
		///     Add settings to data.
		///     Add to dataObjects the derived from CyDialogData class object given.
		/// </summary>
		/// <param name="settings">
		///    Custom data.
		/// </param>
		public ObjectPropertiesHandler (CyDialogData settings)
		{
			// The settings object is added to dataObjects as given.
			dataObjects.Add(settings);
		}
	}
}
