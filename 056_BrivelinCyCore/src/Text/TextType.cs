namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// Whether a text is drawn in the plan (2D) or stands in the model (3D).
	/// </summary>
	public enum TextType
	{
		TwoD,
		ThreeD
	}
}
