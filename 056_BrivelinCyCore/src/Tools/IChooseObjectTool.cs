using System;

namespace Torvolio.CyCore.Tools
{
    /// <summary>
    /// Exposes detection arguments and a settable current object for tools that choose a
    /// BaseObject.
    /// </summary>
    public interface IChooseObjectTool
    {
        /// <summary>
        /// Gets the Arguments which use to analyse the BaseObjects in Model and Child3D.
        /// </summary>
        ObjectDetectionArgs DetectionArgs { get; }

        /// <summary>
        /// Gets/Sets the Current Object in the Tool
        /// </summary>
        BaseObject CurrentObject { get; set; }
    }
}
