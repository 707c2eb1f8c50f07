namespace Brivelin.CyAEC.Elements.TimberConstruction
{
	/// <summary>
	/// Describes the different type of parts usually found in a timper frame wall.
	/// </summary>
	public enum TimberFramePartType
	{
		/// <summary>
		/// A plate located underneath the bottom plate
		/// </summary>
		SillPlate,
		/// <summary>
		/// The plate located at the bottom of the structure
		/// </summary>
		BottomPlate,
		/// <summary>
		/// Vertical parts. 
		/// </summary>
		Stud,
		/// <summary>
		/// The plate located at the top of the structure
		/// </summary>
		TopPlate,
		/// <summary>
		/// Horizontal parts, rotated by 90° so every element is usually using its its thickness to connect the studs
		/// </summary>
		Nogging,
		/// <summary>
		/// A general type of a part that should replace another element. Will be removed during clipping.
		/// </summary>
		Replacement,
		/// <summary>
		/// A part that will not be removed during clipping. Appears bumbed.
		/// </summary>
		AdditionalWood
	}
}
