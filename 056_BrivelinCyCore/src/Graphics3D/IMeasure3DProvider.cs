namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// An object that shows 3D measures and lets them be clicked to edit its lengths.
	/// </summary>
	public interface IMeasure3DProvider
	{
		/// <summary>
		/// Called when one of the object's 3D measures is clicked.
		/// </summary>
		void OnMeasure3DClicked(MeasurePosition measurePos);
	}
}
