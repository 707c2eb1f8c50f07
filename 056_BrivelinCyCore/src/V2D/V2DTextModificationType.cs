namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// How a run of characters of a <see cref="V2DText"/> is changed.
	/// </summary>
	public enum V2DTextModificationType
	{
		/// <summary>Drawn as the rest of the text.</summary>
		Normal,
		/// <summary>Raised and smaller.</summary>
		Superscript,
		/// <summary>Lowered and smaller.</summary>
		Subscript,
		/// <summary>Stacked script (fraction-like): drawn smaller on the middle line.</summary>
		Script,
		/// <summary>Drawn at the scale of the modification.</summary>
		SetScale,
		/// <summary>Drawn at the scale of the modification in height only.</summary>
		HtScale
	}
}
