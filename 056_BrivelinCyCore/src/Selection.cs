using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// One object to select, with its distance from the picked point (0 when it was not picked).
	/// </summary>
	[Serializable]
	public class Selection
	{
		private readonly BaseObject selectedObject;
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

		public BaseObject SelectedObject
		{
			get { return this.selectedObject; }
		}

		public double Distance
		{
			get { return this.distance; }
		}
	}
}
