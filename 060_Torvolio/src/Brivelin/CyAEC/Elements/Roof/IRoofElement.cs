using Brivelin.CyMath;

namespace Brivelin.CyAEC.Elements.Roof
{
	/// <summary>
	/// Interface for stuff which is able to decide whether it's standing on a roof instead of a a normal wall.
	/// </summary>
	public interface IRoofElement
	{
		/// <summary>
		/// Connects the element to the roof crease it stands on; the two callbacks that follow
		/// react to changes of that parent.
		/// </summary>
		void SetParentRoofCrease(RoofCrease roofCrease);

		void OnParentChanged();

		void OnParentRebuilt();

		/// <summary>
		/// Normal pointing away from the roof crease.
		/// </summary>
		Vector3 RefNormal { get; }

		/// <summary>
		/// Offset orthogonal to <see cref="RefNormal"/>
		/// </summary>
		double Width { get; set; }
	}
}
