using System.Runtime.CompilerServices;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Wall
{
	/// <summary>
	/// Order runs Right, Rear, Left, Front; code that relies on these integer values depends on
	/// this order.
	/// </summary>
	public enum WallSideType
	{
		Right,
		Rear,
		Left,
		Front,
		// named by the ACP loader
		Inside,
		Outside,
		// the ArCon import's door side: 024 ArConXmlLoader.ParseDoorInternal sets the door's RefNormal from
		// WallSides[Interior], the same statement as 060 BaseOpening.cs's door creation with WallSides[WallSideType.Left]
		Interior = Left,
		// the dormer's window transfer (029 ToolDormerShapeTransfer.cs) turns the window by 90 degrees less the
		// direction of WallSides[InSide]: the same statement as 060 BaseOpening.cs's window creation and 024
		// ArConXmlLoader.cs's, which both take WallSides[3]
		InSide = Front,
	}
}
