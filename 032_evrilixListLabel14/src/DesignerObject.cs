using System;
using System.ComponentModel;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// A designer object registered with the component; the engine's extension layer pulls the
	/// registered objects one by one through IDesignerObjectEnumeration.
	/// </summary>
	[ToolboxItem(false)]
	public class DesignerObject : System.ComponentModel.Component
	{
	}
}
