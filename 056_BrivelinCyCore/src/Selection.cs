using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// One object to select, with its distance from the picked point (0 when it was not picked).
	/// </summary>
	[Serializable]
	public class Selection
	{
		private BaseObject selectedObject;
		private readonly double distance;

		public Selection(BaseObject selectedObject)
			: this(selectedObject, 0.0)
		{
		}

		public Selection(BaseObject selectedObject, double distance)
		{
			this.selectedObject = selectedObject;
			this.distance = distance;
		}

		/// <summary>
		/// The object to select; a handler of the selection may hand the selection on to another
		/// object (e.g. a grid to its picked row).
		/// </summary>
		public BaseObject SelectedObject
		{
			get { return this.selectedObject; }
			set { this.selectedObject = value; }
		}

		public double Distance
		{
			get { return this.distance; }
		}
	}
}
