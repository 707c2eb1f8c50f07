using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		The properties of a <see cref="RasterObject"/>: a copy of the construction's raster.
	/// </summary>
	[Serializable]
	public class RasterProperties : ConstructionPartProperties<Raster>
	{
		public RasterProperties(Raster raster) : base(typeof(RasterObject), 0, raster)
		{
		}

		public RasterProperties(RasterProperties source) : base(source)
		{
		}

		protected RasterProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public Raster Raster
		{
			get { return this.part; }
		}
	}
}
