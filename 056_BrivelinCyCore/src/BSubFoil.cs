using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A foil held inside another foil (a sub-foil of a foil shell); it is a foil of its own for
	/// its objects, shown as a child of its parent foil.
	/// </summary>
	[Serializable]
	public class BSubFoil : BFoil
	{
		public BSubFoil(Document doc, string name, WorkingPlane workingPlane, bool selectable)
			: base(doc, name, workingPlane, selectable)
		{
		}

		public BSubFoil(BSubFoil source)
			: base(source)
		{
		}

		protected BSubFoil(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The name of the sub-foil as a group of its parent foil: the foil's name.
		/// </summary>
		protected string groupName
		{
			get { return this.Name; }
			set { this.Name = value; }
		}
	}
}
