using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;

namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// Class to create formulas and intermediary results of volumetric bodies.
	/// </summary>
	public sealed class FormulaCreator
	{
		#region ---- Constructor ------------------------------------------------

		/// <summary>
		/// Private constructor, only static access is allowed.
		/// </summary>
		private FormulaCreator()
		{
		}
		#endregion ---- Constructor ------------------------------------------------

		#region ---- Private member variables ------------------------------------------------

		/// <summary>
		/// Holds the settings.
		/// </summary>
		private static readonly SettingsContainer container = new SettingsContainer();
		#endregion ---- Private member variables ------------------------------------------------

		#region ---- Public properties ------------------------------------------------

		/// <summary>
		/// Formula settings for created results.
		/// </summary>
		public static FormulaCreatorSettings Settings
		{
			// The settings object is a single shared instance; changes to it affect all later
			// results.
			get { return container.FormulaSettings; }
		}

		/// <summary>
		/// Dissection settings for created results.
		/// </summary>
		public static DissectionSettings DissectionSettings
		{
			get { return container.DissectionSettings; }
		}
		#endregion ---- Public properties ------------------------------------------------

		#region ---- Public methods ------------------------------------------------

		/// <summary>
		/// Creates an area result for the given polygon. The polygon's outer contour must be
		/// valid and must not have a zero area.
		/// </summary>
		/// <param name="polygon">polygon to create area of</param>
		/// <returns>area result, <c>null</c> if the polygon does not pass checks</returns>
		public static AreaResult CreateAreaResult(Poly3Ex polygon)
		{
			// Throws if the polygon is null or has no contours; only the outer contour, index 0,
			// is checked.
			if (Util.NearZero(polygon.Contours[0].Area) || !polygon.Contours[0].IsValid)
			{
				return null;
			}

			// Always dissects, because createFormula needs the dissection result.
			AreaResult res = new AreaResult(polygon, true);
			res.createFormula(container.FormulaSettings);
			return res;
		}

		/// <summary>
		/// Creates an area result for the given polygons. Each polygon's outer contour must be
		/// valid and must not have a zero area.
		/// </summary>
		/// <param name="polygons">polygons to create area of</param>
		/// <returns>area result, <c>null</c> if a polygon does not pass checks</returns>
		public static AreaResult CreateAreaResult(Poly3ExList polygons)
		{
			// A single failing polygon rejects the whole list; a null list throws.
			foreach (Poly3Ex polygon in polygons)
			{
				if (Util.NearZero(polygon.Contours[0].Area) || !polygon.Contours[0].IsValid)
				{
					return null;
				}
			}
			// Always dissects, because createFormula needs the dissection result.
			AreaResult res = new AreaResult(polygons, true);
			res.createFormula(container.FormulaSettings);
			return res;
		}

		/// <summary>
		/// Creates a length result for the given solids, according to the given settings. 
		/// </summary>
		/// <param name="polygon">polygon to create length of</param>
		/// <returns>length result, <c>null</c> if creation failed.</returns>
		public static LengthResult CreateLengthResult(Poly3 polygon)
		{
			LengthResult res = new LengthResult(polygon);
			res.createFormula(container.FormulaSettings);
			return res;
		}

		/// <summary>
		/// Creates a length result for the given solids, according to the given settings. 
		/// </summary>
		/// <param name="polygons">polygons to create length of</param>
		/// <returns>length result, <c>null</c> if creation failed.</returns>
		public static LengthResult CreateLengthResult(Poly3List polygons)
		{
			LengthResult res = new LengthResult(polygons);
			res.createFormula(container.FormulaSettings);
			return res;
		}

		/// <summary>
		/// Creates a volume result for the given solid.
		/// </summary>
		/// <param name="solid">solid to create volume of</param>
		/// <returns>volume result, <c>null</c> if solid was <c>null</c> or empty</returns>
		public static VolumeResult CreateVolumeResult(Solid solid)
		{
			// Empty solids give null instead of an empty result.
			if (solid == null || solid.IsEmpty)
			{
				return null;
			}
			VolumeResult res = new VolumeResult(solid, true);
			res.createFormula(container.FormulaSettings);
			return res;
		}

		#endregion ---- Public methods ------------------------------------------------

		#region ---- Nested types ------------------------------------------------

		/// <summary>
		/// Container of the formula and dissection settings.
		/// </summary>
		private sealed class SettingsContainer
		{
			/// <summary>
			/// Created once with defaults; ReadDefaults can overwrite the values later.
			/// </summary>
			private readonly FormulaCreatorSettings formulaSettings = new FormulaCreatorSettings();
			private readonly DissectionSettings dissectionSettings = new DissectionSettings();

			/// <summary>
			/// Formula settings.
			/// </summary>
			public FormulaCreatorSettings FormulaSettings
			{
				get { return formulaSettings; }
			}

			/// <summary>
			/// Dissection settings.
			/// </summary>
			public DissectionSettings DissectionSettings
			{
				get { return dissectionSettings; }
			}
		}

		#endregion ---- Nested types ------------------------------------------------
	}
}
