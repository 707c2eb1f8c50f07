using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Stands in for a foil whose chunk could not be read (a file of an older, incompatible
	/// version): it takes the objects that follow in the file and keeps the unread foil chunk, so
	/// that saving the document writes it back unchanged.
	/// </summary>
	[Serializable]
	public class BFoilBlackBox : BFoil
	{
		private readonly FileChunk foilChunk;

		public BFoilBlackBox(Document doc, FileChunk foilChunk)
			: base(doc, string.Empty, null)
		{
			this.foilChunk = (FileChunk)foilChunk.Clone();
			foilChunk.Close();
		}

		protected BFoilBlackBox(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.foilChunk = (FileChunk)info.GetValue("FoilChunk", typeof(FileChunk));
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("FoilChunk", this.foilChunk);
		}
	}
}
