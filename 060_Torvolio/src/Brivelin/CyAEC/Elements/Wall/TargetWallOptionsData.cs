/*
 * Dialog data holding four wall assignment flags, all true by default. The copy constructor,
 * CopyValuesTo and Clone all copy the flags through the private CopyTo, field by field. Clone also
 * carries Parent over to the copy.
 */
using System;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;

namespace Brivelin.CyAEC.Elements.Wall
{
    public class TargetWallOptionsData : CyDialogData
    {
        bool assignInnerWalls;
        bool assignPartialOuter;
        bool assignOuterWalls;
        bool assignCompleteInnerWalls;

        #region Ctor, Dtor

        /// <summary>
        /// All four flags start enabled.
        /// </summary>
        public TargetWallOptionsData()
        {
            this.assignInnerWalls = true;
            this.assignPartialOuter = true;
            this.assignOuterWalls = true;
            this.assignCompleteInnerWalls = true;
        }

        /// <summary>
        /// Throws for a null source; otherwise the four flags are copied from it through CopyTo.
        /// </summary>
        public TargetWallOptionsData(TargetWallOptionsData source) : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            source.CopyTo(this);
        }
        #endregion

        #region Public Properties

        public bool AssignInnerWalls
        {
            get { return assignInnerWalls; }
            set { assignInnerWalls = value; }
        }

        public bool AssignPartialOuter
        {
            get { return assignPartialOuter; }
            set { assignPartialOuter = value; }
        }

        public bool AssignOuterWalls
        {
            get { return assignOuterWalls; }
            set { assignOuterWalls = value; }
        }

        public bool AssignCompleteInnerWalls
        {
            get { return assignCompleteInnerWalls; }
            set { assignCompleteInnerWalls = value; }
        }
        #endregion

        #region Implementation of ICloneable

        /// <summary>
        /// Copies data to given instance.
        /// </summary>
        /// <param name="destination">The object to be the destination for the data.
        /// </param>
        /// <exception cref="BaseArgumentNullException">If 'destination' is null.</exception>
        /// <exception cref="BaseArgumentException">If 'destination' is not of type 'TargetWallOptionsData'.
        /// </exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            // Copying to itself changes nothing, so it returns early.
            if (destination == this)
                return;

            TargetWallOptionsData dwd = destination as TargetWallOptionsData;
            if (dwd == null)
                throw new BaseArgumentException("Parameter has not type 'TargetWallOptionsData'.",
                    "destination");

            CopyTo(dwd);
        }

        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>A new object that is a copy of this instance.</returns>
        public override object Clone()
        {
            // The copy constructor copies the flags; Parent is set separately by the object
            // initializer.
            return new TargetWallOptionsData(this) { Parent = this.Parent };
        }

        /// <summary>
        /// Copies only the four flags; a new field has to be added here to reach the copy
        /// constructor, CopyValuesTo and Clone.
        /// </summary>
        private void CopyTo(TargetWallOptionsData destination)
        {
            destination.assignInnerWalls = assignInnerWalls;
            destination.assignPartialOuter = assignPartialOuter;
            destination.assignOuterWalls = assignOuterWalls;
            destination.assignCompleteInnerWalls = assignCompleteInnerWalls;

        }
        #endregion
    }
}
