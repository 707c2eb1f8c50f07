using Torvolio.CyCore;
using Torvolio.CyMath;

namespace Brivelin.PlugIns.SurfaceEditor.Tools
{
	/// <summary>
	/// What the tools started above a surface tool hand on to it: the plane the surface lies in and
	/// the object whose outline trims it (none when the surface is free).
	/// </summary>
	public class ToolSurfaceGroup
	{
		public class Data
		{
			public Data(Plane plane, BaseObject objTrimLoop)
			{
				this.Plane = plane;
				this.ObjTrimLoop = objTrimLoop;
			}

			public Plane Plane { get; }

			public BaseObject ObjTrimLoop { get; }
		}
	}
}
