using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The foil that holds the objects of the building shell; its name is its working plane's name.
	/// </summary>
	[Serializable]
	public class BFoilShell : BFoil
	{
		public BFoilShell(Document doc, WorkingPlane workingPlane)
			: base(doc, workingPlane != null ? workingPlane.Name : string.Empty, workingPlane, true)
		{
		}

		public BFoilShell(BFoilShell source)
			: base(source)
		{
		}

		protected BFoilShell(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
