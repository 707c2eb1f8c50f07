using Brivelin.CyAEC.Elements.Roof;
using Brivelin.CyCore;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CySolid;
using System;
using System.Collections.Generic;

namespace Brivelin.CyAEC.Elements.RoofPanels
{
    /// <summary>
    /// Extra mounting behaviour for a solar plant, used during computing, checking and rebuilding.
    /// </summary>
    public interface IExtendedPlantProperties
    {
        #region properties

        /// <summary>
        ///  how the modules are attached to axes, (on what axes) given in eRoofCreaseAxisType enum
        /// </summary>
        eRoofCreaseAxisType MountingType { get; }

        /// <summary>
        ///  the distance between module and roof
        /// </summary>
        double OffsetZ { get; }

        Vector3 CursorOffset { get; }

        bool CalculateOptLaying { get; }

        /// <summary>
        /// This property can be used to disable the creation of profile plan subsolids. When it is false, it forces profile plan creation via SolarProfilePlanManager,
        /// else it enables/disables the creation depending on Environment.MachineName
        /// </summary>
        bool AllowContextProfilePlan { get; }
        #endregion properties

        #region methods

        /// <summary>
        /// Computes where the modules are mounted, using the rafter axes and the transformation of
        /// the parent.
        /// </summary>
        void ComputeMountingResult(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, Line3List rafterAxes, double parentDepthOffset, Matrix4 transformation);

        /// <summary>
        /// Takes the same arguments as ComputeMountingResult so that a computed layout can be
        /// checked.
        /// </summary>
        void CheckMountingResult(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, Line3List rafterAxes, double parentDepthOffset, Matrix4 transformation);

        /// <summary>
        /// When applyToGivenProps is true, the results are written into the panel and plant
        /// properties that were passed in.
        /// </summary>
        void UpdateProperties(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, bool applyToGivenProps);

        double CalculatePanelOffsetX(Matrix4 transform, double translationX, double panelWidth, bool fromRafter);

        /// <summary>
        /// Called before a rebuild with the same axes and transformation that the mounting uses.
        /// </summary>
        void BeforeRebuild(Line3List rafterAxes, Matrix4 transformation);

        void EditModulLayout();

        /// <summary>
        /// Each array holds the index of one invalid position.
        /// </summary>
        List<int[]> InvalidIndizies { get; }

        /// <summary>
        /// Each cell of the grid holds the flags of one module position.
        /// </summary>
        void EditMountingGridAllocation(MountingGridFieldFlags[,] mountingGrid);

        void PlantChanged();

        void ReplaceMissingModule(BaseSolarPanelProperties panelProps);

        double CalculateOverhang(double realDistance, bool vertical);

        void CreateProfilePlan();

        #endregion methods
    }

    /// <summary>
    /// A cell can carry more than one flag, so a user override can be stored alongside the
    /// automatic value.
    /// </summary>
    [Flags]
    public enum MountingGridFieldFlags
    {
        None = 0,
        /// <summary>
        /// a module SHOULD be placed here
        /// </summary>
        AutoNoElement = 1 << 0,
        /// <summary>
        /// user decided that here shallt be a module
        /// </summary>
        UserSetElement = 1 << 1,
        /// <summary>
        /// manual set ignore-flag
        /// </summary>
        UserNoElement = 1 << 2,
    }
}
