namespace Torvolio.CyCore.Tools
{
	using System;
	using Torvolio.CyMath;

	/// <summary>
	/// Arguments of NestToolPointRelativeTo.OnSurfaceUnderCursor: the object under the cursor
	/// (data) and the cursor point the tool has at that moment.
	/// </summary>
	public class EventArgsRelativeTo : EventArgs
	{
		public object data;
		public Vector3 point;

		public EventArgsRelativeTo(object data, Vector3 point)
		{
			this.data = data;
			this.point = point;
		}
	}
}
