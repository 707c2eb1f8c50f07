using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// Target wall options
    /// </summary>
    public class TargetWallOptionsData : CyDialogData
    {
        #region fields

        private bool assignInnerWalls;
        private bool assignPartialOuter;
        private bool assignOuterWalls;
        private bool assignCompleteInnerWalls;

        #endregion

        #region construction

        /// <summary>
        /// Constructor
        /// </summary>
        public TargetWallOptionsData()
        {
            // By default every kind of wall receives the assignment.
            this.assignInnerWalls = true;
            this.assignPartialOuter = true;
            this.assignOuterWalls = true;
            this.assignCompleteInnerWalls = true;
        }

        /// <summary>
        /// Copyconstructor
        /// </summary>
        /// <param name="source">The source object to be copied</param>
        public TargetWallOptionsData(TargetWallOptionsData source)
            : base(source)
        {
            if (source == null)
            {
                // The base copy runs before this check, so a null source may already fail inside
                // the base constructor.
                throw new BaseArgumentNullException("source");
            }

            source.CopyValuesTo(this);
        }

        #endregion

        #region properties

        /// <summary>
        /// Gets/Sets if we assign to inner walls
        /// </summary>
        public bool AssignInnerWalls
        {
            get { return this.assignInnerWalls; }
            set { this.assignInnerWalls = value; }
        }

        /// <summary>
        /// Gets/Sets if we assign to partial outer walls
        /// </summary>
        public bool AssignPartialOuter
        {
            get { return this.assignPartialOuter; }
            set { this.assignPartialOuter = value; }
        }

        /// <summary>
        /// Gets/Sets if we assign to outer walls
        /// </summary>
        public bool AssignOuterWalls
        {
            get { return this.assignOuterWalls; }
            set { this.assignOuterWalls = value; }
        }

        /// <summary>
        /// Gets/Sets if we assign to inner walls that are complete (not partial).
        /// </summary>
        public bool AssignCompleteInnerWalls
        {
            get { return this.assignCompleteInnerWalls; }
            set { this.assignCompleteInnerWalls = value; }
        }
        #endregion

        #region methods

        /// <summary>
        /// Copies current values to destination.
        /// </summary>
        /// <param name="destination">Destination</param>
        /// <exception cref="BaseArgumentNullException">Thrown if parameter <paramref name="destination"/> 
        /// is null.</exception>
        /// <exception cref="BaseArgumentException">Thrown if parameter
        /// <paramref name="destination"/> has not type 'TargetWallOptionsData'.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            // Copying onto itself is a no-op.
            if (destination == this)
            {
                return;
            }

            TargetWallOptionsData dest = destination as TargetWallOptionsData;
            if (dest == null)
            {
                throw new BaseArgumentException("Parameter has not type 'TargetWallOptionsData'.", nameof(destination));
            }

            // This resolves to the private typed overload, not to this method again.
            this.CopyValuesTo(dest);
        }

        /// <summary>
        /// Clones current object.
        /// </summary>
        /// <returns>The copy of current object</returns>
        public override object Clone()
        {
            TargetWallOptionsData clone = new TargetWallOptionsData(this);
            // The parent is not copied by the copy constructor, so it is set here.
            clone.Parent = this.Parent;
            return clone;
        }

        private void CopyValuesTo(TargetWallOptionsData dest)
        {
            dest.assignInnerWalls = this.assignInnerWalls;
            dest.assignPartialOuter = this.assignPartialOuter;
            dest.assignOuterWalls = this.assignOuterWalls;
            dest.assignCompleteInnerWalls = this.assignCompleteInnerWalls;
        }


        #endregion
    }
}
