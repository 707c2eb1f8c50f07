/*
 * Exposes the view texts of the core's strings resource as properties. Each property reads its
 * same-named key through ResourceHelper.GetString on every access, and a missing entry gives null.
 */
namespace Torvolio.CyCore.Resources
{
	/// <summary>
	/// Typed access to the texts of the views (drag point tips, file and argument errors) in the strings
	/// resource of the core.
	/// </summary>
	internal static class Strings
	{
		internal static string errorLoadingFile { get { return ResourceHelper.GetString("errorLoadingFile"); } }
		internal static string dragMovePoint { get { return ResourceHelper.GetString("dragMovePoint"); } }
		internal static string dragInsertPoint { get { return ResourceHelper.GetString("dragInsertPoint"); } }
		internal static string dragMoveEdge { get { return ResourceHelper.GetString("dragMoveEdge"); } }
		internal static string dragVariant { get { return ResourceHelper.GetString("dragVariant"); } }
		internal static string dragClick1 { get { return ResourceHelper.GetString("dragClick1"); } }
		internal static string dragClick2 { get { return ResourceHelper.GetString("dragClick2"); } }
		internal static string dragClick2b { get { return ResourceHelper.GetString("dragClick2b"); } }
		/// <summary>
		/// These four texts are fetched the same way as the drag texts. A caller that builds an
		/// error message from one of them gets null if the key is absent, so each key must match
		/// its resource entry exactly.
		/// </summary>
		internal static string VIEW_NULL { get { return ResourceHelper.GetString("VIEW_NULL"); } }
		internal static string PARAM_VIEW_NULL { get { return ResourceHelper.GetString("PARAM_VIEW_NULL"); } }
		internal static string VIEWMAP_NULL { get { return ResourceHelper.GetString("VIEWMAP_NULL"); } }
		internal static string PARAM_BASEOBJ_NULL { get { return ResourceHelper.GetString("PARAM_BASEOBJ_NULL"); } }
	}
}
