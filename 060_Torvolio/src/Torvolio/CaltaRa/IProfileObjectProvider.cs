using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using static Torvolio.CyMath.Util;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// An element part whose cross section the profile control edits: a 2D profile or a 3D object
	/// file, with the size of one node and the plane the profile lies in.
	/// </summary>
	public interface IProfileObjectProvider
	{
		Profile2 Profile { get; }

		ProfileType ProfileType { get; set; }

		/// <summary>
		/// The 3D object file used when ProfileType is Object3D.
		/// </summary>
		string ObjectFile { get; set; }

		string DefaultObjectFile { get; }

		/// <summary>
		/// Set to load the object file again after it has been changed.
		/// </summary>
		bool ReloadObject { get; set; }

		bool Allow3DObject { get; }

		Vector3 NodeSize { get; }

		AxisType PlanePosition { get; }
	}
}
