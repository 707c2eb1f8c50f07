using System.Windows.Forms.Design;

namespace Torvolio.CyGUI.Controls.Design
{
	/// <summary>
	/// Design-time designer of the NumericEditor control.
	/// </summary>
	internal class NumericEditorDesigner : ControlDesigner
	{
	}
}
