using Torvolio.CyMath;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// An object with texts that follow it (measure values, labels): for each text index it gives
	/// the text, its position, angle and alignment.
	/// </summary>
	public interface IChildTextProvider
	{
		string GetAutoText(int childTextIndex);

		Vector3 GetAutoPosition(int childTextIndex);

		double GetAutoAngle(int childTextIndex);

		HAlignment GetAutoHAlign(int childTextIndex);

		VAlignment GetAutoVAlign(int childTextIndex);
	}
}
