using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	#region IRefPointTool Interface
	/// <summary>
	///  This interface provides the 3d reference point, which can be used for the human body to get to the reference point of the tool or its 
	///  transformer.
	/// </summary>
	public interface IRefPointTool
	{
		/// <summary>
		///  Gets the 3d point to which the human body is repositioned.
		/// </summary>
		Vector3 RefPoint{ get; }
	}
	#endregion
}
