using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls.AlphaForms
{
	/// <summary>
	/// Specifies the fade type of a fade action.
	/// </summary>
	public enum FadeType
	{
		/// <summary>
		/// Form should fade in.
		/// </summary>
		FadeIn,
		/// <summary>
		/// Form should fade out.
		/// </summary>
		FadeOut,
		// named by the solar widget, each its own
		In,
		Out
	}
}
