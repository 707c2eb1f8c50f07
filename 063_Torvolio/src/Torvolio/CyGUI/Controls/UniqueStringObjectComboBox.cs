using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	public class UniqueStringObjectComboBox : UniqueObjectComboBox<string>
	{
		public UniqueStringObjectComboBox()
		{
		}
	}
}
