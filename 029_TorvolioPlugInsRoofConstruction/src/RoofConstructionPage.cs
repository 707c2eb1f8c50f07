using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.RoofConstruction
{
	/// <summary>
	/// The roof dialog's node for the roof's sections: the section pages hang under it; it shows no
	/// fields of its own.
	/// </summary>
	public class RoofConstructionPage : CyUserDialogPage
	{
		public RoofConstructionPage(bool preInitialize) : base()
		{
			string text = ResourceHelper.GetString("strRoofConstructionPage");
			// With preInitialize the title is taken over in PostInitialize, as the other pages do.
			if (preInitialize)
			{
				preInitialized = true;
				preInitSize = Size;
				preInitText = text;
			}
			else
			{
				Text = text;
			}
		}
	}
}
