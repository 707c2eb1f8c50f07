using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using System.Collections.Generic;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    /// <summary>
    /// Plant-specific extension to the solar plant properties; it computes and checks mounting and
    /// edits the module layout.
    /// </summary>
    public interface IExtendedPlantProperties
    {
        /// <summary>
        /// Computes the mounting from the rafter axes, offset by parentDepthOffset and placed with
        /// the given transformation.
        /// </summary>
        void ComputeMountingResult(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, Line3List rafterAxes, double parentDepthOffset, Matrix4 transformation);

        /// <summary>
        /// Takes the same inputs as ComputeMountingResult and checks an existing mounting result
        /// against them.
        /// </summary>
        void CheckMountingResult(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, Line3List rafterAxes, double parentDepthOffset, Matrix4 transformation);
        /// <summary>
        /// applyToGivenProps chooses whether the changes are written back into the passed
        /// properties objects.
        /// </summary>
        void UpdateProperties(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, bool applyToGivenProps);
        /// <summary>
        /// fromRafter chooses whether the X offset is measured from a rafter.
        /// </summary>
        double CalculatePanelOffsetX(Matrix4 transform, double translationX, double panelWidth, bool fromRafter);

        /// <summary>
        /// This method edits the grid, that describes which modules are on and which modules are not on
        /// </summary>
        /// <param name="mountingGrid">A two dimensional array, that will describe the modullayout</param>
        void EditMountingGridAllocation(MountingGridFieldFlags[,] mountingGrid);

        /// <summary>
        /// This is called, when the plantProps are changed
        /// </summary>
        void PlantChanged();

        /// <summary>
        /// Axis type the panels are mounted on.
        /// </summary>
        eRoofCreaseAxisType MountingType { get; }

        double OffsetZ { get; }

        Vector3 CursorOffset { get; }

        /// <summary>
        /// True when an optimal laying should be calculated.
        /// </summary>
        bool CalculateOptLaying { get; }
        bool AllowContextProfilePlan { get; }

        /// <summary>
        /// A method, that will be called by the base solar plant rebuild method before everything else is done in the rebuild method
        /// </summary>
        void BeforeRebuild(Line3List rafterAxes, Matrix4 transformation);

        /// <summary>
        /// Returns a list of indizies, where no panels should be ordered
        /// </summary>
        List<int[]> InvalidIndizies { get; }


        /// <summary>
        /// Fills in a module that is missing, using the given panel properties.
        /// </summary>
        void ReplaceMissingModule(BaseSolarPanelProperties panelProps);

        /// <summary>
        /// Calculates the vertical and horizontal overhang
        /// </summary>
        /// <param name="realDistance">the real distance to the side in mm</param>
        /// <param name="vertical">true if the overhang for the vertical lath should be calculated otherwise the overhang for the horizontal lath will be calculated</param>
        /// <returns>the overhang value in mm</returns>
        double CalculateOverhang(double realDistance, bool vertical);

        /// <summary>
        /// A method, that creates the profile plan depending on the profile plan type that has been selected
        /// </summary>
        void CreateProfilePlan();
        
        /// <summary>
        /// A method, that opens the InputModulLayout form, in which a modullayout can be drawn
        /// </summary>
        void EditModulLayout();
    }


}
