/*
 * Gives the quantity code read-only access to the formula and log texts in the core's strings
 * resource. Each property passes its own name as the key to ResourceHelper.GetString, which looks
 * it up through the single shared ResourceHelper instance. Nothing is cached here, so every read
 * repeats the lookup for the current UI culture. A key with no entry yields null rather than an
 * exception.
 */
namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// Typed access to the texts of the quantity formulas (format strings of the formula parts and
	/// the log texts when no formula is found) in the strings resource of the core.
	/// </summary>
	internal static class Resources
	{
		/// <summary>
		/// Each key string must stay identical to its property name and its resource entry;
		/// renaming one without the others makes that property return null.
		/// </summary>
		internal static string FORMULA_LENGTH { get { return ResourceHelper.GetString("FORMULA_LENGTH"); } }
		internal static string FORMULA_ADD { get { return ResourceHelper.GetString("FORMULA_ADD"); } }
		internal static string FORMULA_PRISM_VOL_STYLE { get { return ResourceHelper.GetString("FORMULA_PRISM_VOL_STYLE"); } }
		internal static string FORMULA_PYRAMID_VOL_LENGTH_STYLE { get { return ResourceHelper.GetString("FORMULA_PYRAMID_VOL_LENGTH_STYLE"); } }
		internal static string FORMULA_PYRAMID_VOL_ANGLE_STYLE { get { return ResourceHelper.GetString("FORMULA_PYRAMID_VOL_ANGLE_STYLE"); } }
		internal static string FORMULA_CONE_VOL_LENGTH_STYLE { get { return ResourceHelper.GetString("FORMULA_CONE_VOL_LENGTH_STYLE"); } }
		internal static string FORMULA_CONE_VOL_ANGLE_STYLE { get { return ResourceHelper.GetString("FORMULA_CONE_VOL_ANGLE_STYLE"); } }
		/// <summary>
		/// The FORMSTAMP_LOG keys are matched character for character, so they must keep their
		/// spelling exactly as it stands.
		/// </summary>
		internal static string FORMSTAMP_LOG_TITLE { get { return ResourceHelper.GetString("FORMSTAMP_LOG_TITLE"); } }
		internal static string FORMSTAMP_LOG_NOVOLFORM { get { return ResourceHelper.GetString("FORMSTAMP_LOG_NOVOLFORM"); } }
		internal static string FORMSTAMP_LOG_WRONGNORMAL_VOLFORM { get { return ResourceHelper.GetString("FORMSTAMP_LOG_WRONGNORMAL_VOLFORM"); } }
		internal static string FORMSTAMP_LOG_UNREACHBLE_VOLFORM { get { return ResourceHelper.GetString("FORMSTAMP_LOG_UNREACHBLE_VOLFORM"); } }
		internal static string FORMSTAMP_LOG_UNREACHBLE_PRISM_VOLFORM { get { return ResourceHelper.GetString("FORMSTAMP_LOG_UNREACHBLE_PRISM_VOLFORM"); } }
		internal static string FORMSTAMP_LOG_UNREACHBLE_CONE_VOLFORM { get { return ResourceHelper.GetString("FORMSTAMP_LOG_UNREACHBLE_CONE_VOLFORM"); } }
	}
}
