namespace Torvolio.CyCore.Measurement
{
	public static partial class Measures
	{
		private static readonly Measure3D measure3DObject = new Measure3D();

		/// <summary>
		/// The 3D measure of the highlighted segment of a path object (one at a time).
		/// </summary>
		public static Measure3D Measure3DObject
		{
			get { return measure3DObject; }
		}
	}
}
