using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The link between a view (window) and a view manager: it draws the view manager's
	/// representation of the document in the view and converts between world and device points.
	/// </summary>
	public interface IViewMap
	{
		IView View { get; }

		Form ViewForm { get; }

		ViewMan ViewMan { get; }

		/// <summary>
		/// The foil of the view (view-specific objects).
		/// </summary>
		BView ViewFoil { get; set; }

		BFoil ActiveFoil { get; set; }

		ToolStack ToolStack { get; }

		void UpdateView(ViewUpdateReason reason, IViewMap viewMap);

		void UpdateView(ViewUpdateReason reason, IViewMap viewMap, Graphics graphics);

		Vector3 DCtoWC(Point pixPoint);

		Point WCtoDC(Vector3 worldPoint);

		void ZoomAll();

		void ShowAll();

		Image GetImage(int width, int height);

		void Print();

		void OnSizeChanged(object sender, System.EventArgs e);
	}
}
