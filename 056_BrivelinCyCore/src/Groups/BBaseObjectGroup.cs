using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Serialization;

namespace Torvolio.CyCore.Groups
{
	/// <summary>
	/// A placed object group: the group of the objects read from an object group file. Its own
	/// transformation is where the group stands now; the saved group keeps the transformation
	/// the objects were saved with, so that each member can take its coordinates from the saved
	/// placement into the current one when the group is dissolved.
	/// </summary>
	[Serializable]
	public class BBaseObjectGroup : BGroup
	{
		[NonSerialized]
		private PersistentObjectGroup savedGroup;

		public BBaseObjectGroup(Document doc, PersistentObjectGroup savedGroup)
			: base(doc, true)
		{
			this.savedGroup = savedGroup;
		}

		public BBaseObjectGroup(BBaseObjectGroup source)
			: base(source)
		{
			this.savedGroup = source.savedGroup;
		}

		protected BBaseObjectGroup(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The group as it was read from its file (its objects and their saved placement).
		/// </summary>
		public PersistentObjectGroup SavedGroup
		{
			get { return this.savedGroup; }
			set { this.savedGroup = value; }
		}
	}
}
