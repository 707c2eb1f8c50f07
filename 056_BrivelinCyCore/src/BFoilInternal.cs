using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A foil the program keeps for its own objects; the user can't pick its objects.
	/// </summary>
	[Serializable]
	public class BFoilInternal : BFoil
	{
		public BFoilInternal(Document doc, string name, WorkingPlane workingPlane)
			: base(doc, name, workingPlane, false)
		{
		}

		public BFoilInternal(BFoilInternal source)
			: base(source)
		{
		}

		protected BFoilInternal(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
