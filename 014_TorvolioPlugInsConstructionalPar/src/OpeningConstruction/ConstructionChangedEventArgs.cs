using System;

namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
	/// <summary>
	/// event data describing what has changed in an opening construction
	/// </summary>
	public class ConstructionChangedEventArgs : EventArgs   {

		/// <summary>
		/// flags
		/// </summary>
		[Flags]
		public enum ConstructionChangedFlags   {
			/// <summary>
			/// rebuild the whole construction
			/// </summary>
			RebuildConstruction = 0x0001,
			/// <summary>
			/// material count has changed which means
			///  ConstructionControl has to create new Item and ItemControl objects
			/// </summary>
			MaterialCountChanged = 0x0002,
			/// <summary>
			/// material property has changed
			/// </summary>
			MaterialChanged = 0x0004,
			/// <summary>
			/// material transformation has changed
			/// </summary>
			TextureTransformed = 0x0008
		}
		
		private readonly Torvolio.CaltaRa.Elements.OpeningConstruction.Construction construction;
		private readonly ConstructionChangedFlags	flags;

		/// <summary>
		/// Passing false yields no flags at all, so every property reports false, not only
		/// RebuildConstruction.
		/// </summary>
		internal ConstructionChangedEventArgs(Torvolio.CaltaRa.Elements.OpeningConstruction.Construction c, bool rebuild)
		: this(c, rebuild ? ConstructionChangedFlags.RebuildConstruction : 0)   {
		}

		/// <summary>
		/// Flags may be combined, e.g. MaterialChanged | TextureTransformed makes both of those
		/// properties true while the others stay false.
		/// </summary>
		internal ConstructionChangedEventArgs(Torvolio.CaltaRa.Elements.OpeningConstruction.Construction c, 
			ConstructionChangedFlags flag)   {

			construction = c;
			flags = flag;
		}

		/// <summary>
		/// construction from which this EventArgs was initialized
		/// </summary>
		public Torvolio.CaltaRa.Elements.OpeningConstruction.Construction Construction   {
			get   {   return construction;	}
		}

		/// <summary>
		/// should the construction be fully rebuild?
		/// </summary>
		public bool RebuildConstruction   {
			// Each property tests its single flag, so the result does not depend on which other
			// flags are set.
			get   {   return Torvolio.PrilaZo.FlagSet.AllFlagsSet(flags, ConstructionChangedFlags.RebuildConstruction);	}
		}

		/// <summary>
		/// material count has changed which means
		///  ConstructionControl has to create new Item and ItemControl objects
		/// </summary>
		public bool MaterialCountChanged   {
			  get   {   return Torvolio.PrilaZo.FlagSet.AllFlagsSet(flags, ConstructionChangedFlags.MaterialCountChanged);	}
		}

		/// <summary>
		/// material used to paint a construction changed
		/// </summary>
		public bool MaterialChanged    {
			get   {   return Torvolio.PrilaZo.FlagSet.AllFlagsSet(flags, ConstructionChangedFlags.MaterialChanged);	}
		}

		/// <summary>
		/// texture mapping has changed
		/// </summary>
		public bool TextureTransformed   {
			get   {   return Torvolio.PrilaZo.FlagSet.AllFlagsSet(flags, ConstructionChangedFlags.TextureTransformed);	}
		}
	}
}
