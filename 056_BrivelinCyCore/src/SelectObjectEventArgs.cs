using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Tells which object is being selected or deselected, and where and in which view map the user picked.
	/// </summary>
	public class SelectObjectEventArgs : EventArgs
	{
		private readonly Vector3 bangPoint;
		private readonly IViewMap viewMap;
		private BaseObject baseObject;

		public SelectObjectEventArgs(Vector3 bangPoint, IViewMap viewMap)
		{
			this.bangPoint = bangPoint;
			this.viewMap = viewMap;
		}

		/// <summary>
		/// The object the event is about (the document sets it for each object in turn).
		/// </summary>
		public BaseObject BaseObject
		{
			get { return this.baseObject; }
			set { this.baseObject = value; }
		}

		public Vector3 BangPoint
		{
			get { return this.bangPoint; }
		}

		public IViewMap ViewMap
		{
			get { return this.viewMap; }
		}
	}
}
