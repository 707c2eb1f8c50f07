namespace Torvolio.PlugIns.AcpLoader
{
	/// <summary>
	/// Number of file extensions of a loader's file type group (the 3D object loader's group: ACO and LMO).
	/// </summary>
	internal static class GroupDefType
	{
		public const int Group = 2;
	}
}
