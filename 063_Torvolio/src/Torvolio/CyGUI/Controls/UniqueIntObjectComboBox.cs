using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Represents a combo box for unique objects with integer identifiers.
	/// </summary>
	public class UniqueIntObjectComboBox : UniqueObjectComboBox<int>
	{
		/// <summary>
		/// A non-generic subclass so the designer can place an int-keyed combo box.
		/// </summary>
		public UniqueIntObjectComboBox()
		{
		}
	}
}
