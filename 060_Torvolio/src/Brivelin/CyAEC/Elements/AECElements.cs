namespace Brivelin.CyAEC.Elements
{
	/// <summary>
	/// Defines how a length is to be calculated
	/// </summary>
	public enum FloorLengthType
	{
		/// <summary>
		/// Outline is the only defined way to calculate a floor length.
		/// </summary>
		Outline
	}

	/// <summary>
	/// The positioning mode of the grid origin point
	/// </summary>
	public enum GridPosition
	{
		/// <summary>
		/// The origin point is positioned before the first element.
		/// </summary>
		First,
		/// <summary>
		/// The origin point is positioned somewhere inside the grid.
		/// </summary>
		Inside,
		/// <summary>
		/// The origin point is positioned after the last element.
		/// </summary>
		Last
	}

	/// <summary>
	/// Define constants for defining what to display in <see cref="EdgeProfileInfo.EditInteractive(out bool)"/>.
	/// </summary>
	public enum DisplayOption
	{
		/// <summary>
		/// Display top marker and profile.
		/// </summary>
		All,
		/// <summary>
		/// Display only the marker.
		/// </summary>
		Marker,
		/// <summary>
		/// Display only the profile.
		/// </summary>
		Profiles,
	}

    /// <summary>
    /// Builds solar plants either on a roof crease or on a flat polygon.
    /// </summary>
    public interface ISolarPlantBuilder
    {
        /// <summary>
        /// x, y and numberOfModulesToRemove all default to zero when they are not given.
        /// </summary>
        void BuildRoofPlant(CyCore.Document activeDocument, Roof.RoofCrease roofCrease, int x = 0, int y = 0, int numberOfModulesToRemove = 0);

        /// <summary>
        /// The position and the two directions define the plane in which the flat roof plant is
        /// laid out.
        /// </summary>
        void BuildFlatRoofPlant(CyCore.Document activeDocument, CyMath.Geo3D.Poly3Ex poly, CyMath.Vector3 position, CyMath.Vector3 xDirection, CyMath.Vector3 yDirection);

        /// <summary>
        /// Wind and snow loads describe the site for later plant calculations.
        /// </summary>
        void SetLocationData(CyCore.Document activeDocument, BaseWindLoadData windloadData, BaseSnowLoadData snowLoadData);
    }
}
