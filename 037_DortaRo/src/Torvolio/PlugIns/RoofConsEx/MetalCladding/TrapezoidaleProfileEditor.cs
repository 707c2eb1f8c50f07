/*
 * Gives the profile editor form its public constructor, which only creates the designer-laid-out
 * controls; the sample coordinates arrive later, when Load fires.
 */
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Infragistics.Win.UltraWinEditors;
using System.Windows.Forms;
using WPoly2 = Torvolio.CyMath.Geo2D.Poly2;
using WVector2 = Torvolio.CyMath.Vector2;


namespace Torvolio.PlugIns.RoofConsEx.MetalCladding
{
	public partial class TrapezoidaleProfileEditor : System.Windows.Forms.Form
	{
		/// <summary>
		/// c'tor
		/// </summary>
		public TrapezoidaleProfileEditor()
		{
			this.InitializeComponent();
		}
	}
}
