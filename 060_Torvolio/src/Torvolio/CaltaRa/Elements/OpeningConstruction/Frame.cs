using System;
using System.Linq;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Grids;
using Torvolio.CyVisu.Collections;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid;
using Torvolio.CyVisu;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    #region Frame
    [Serializable]
    public class Frame : FrameBase, ICopyable<Frame>
    {
        #region Declarations
        private string name;
        #endregion

        #region Constructors
        public Frame(Construction parentConstruction, Profile defaultProfile) : base(parentConstruction, defaultProfile)
        {
            // A new frame starts with an empty name and an empty polygon shape, so ApplyParameters
            // has a contour to clone.
            this.name = "";
            this.shape = new ShapePoly();
        }
        public Frame(Frame source) : base(source)
        {
            if (source == null) { throw new BaseArgumentNullException("source"); }
            this.name = source.name;
        }
        /// <summary>
        /// Constructor for deserialization
        /// </summary>
        protected Frame(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            // The "name" key must match the one written in GetObjectData, or deserialization
            // fails.
            this.name = info.GetString("name");
        }
        #endregion

        #region ICopyable methods
        public override object Clone()
        {
            return new Frame(this);
        }
        public void CopyValuesTo(Frame destination)
        {
            if (destination == null) { throw new BaseArgumentNullException("destination"); }
            // Copying onto itself is skipped, since there would be nothing to change.
            if (destination == this) { return; }
            destination.CopyValuesFrom(this);
        }
        /// <summary>
        /// Copies all values from the source.
        /// </summary>
        /// <param name="source">Source object which values are copied.</param>
        public void CopyValuesFrom(Frame source)
        {
            if (source == null) { throw new BaseArgumentNullException("source"); }
            if (source == this) { return; }

            // Base values are copied first, then the name, which is the only field this class
            // adds.
            base.CopyValuesFrom(source);
            this.name = source.name;
        }
        #endregion

        #region Serialization
        /// <summary>
        /// ISerializable-Implementierung
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("name", this.name);
        }
        #endregion

        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        /// <summary>
        /// Applies the given parameters to this frame.
        /// </summary>
        /// <param name="parameters"></param>
        public void ApplyParameters(ParameterList parameters)
        {
            // The contour is cloned before any parameter is applied, so every failure path below
            // can restore the outline exactly as it was on entry.
            Poly2 oldFrameContour = (Poly2)this.shape.Contour.Clone();

            //Apply parameters
            foreach (Parameter par in parameters)
            {
                // Only frame parameters are applied here; other parameter kinds in the list are
                // left untouched and keep their Handled state.
                if (par is ParameterFrame)
                {
                    applyFrameParameter(par);
                }
            }
            //Check whether there are unhandled frame parameters.
            if (parameters.ContainsUnhandledFrameParameters())
            {
                //If there are unhandled frame parameters, they all affected the outer frame breadth
                //and couln´t be applied to the frame.
                foreach (Parameter par in parameters)
                {
                    // Each unapplied frame parameter is reported once by name, then marked handled
                    // so a later check does not report it again.
                    if (!par.Handled && par is ParameterFrame)
                    {
                        this.parent.AddErrorMessage(string.Format(ResourceHelper.GetString("msgFrameParameterNotApplied"), par.Name));
                        par.Handled = true; //Avoid displaying message twice.
                    }
                }
            }
            if (!this.shape.Contour.IsValid)
            {
                //Use old shape in case of invalid polygon.
                this.parent.AddErrorMessage(ResourceHelper.GetString("msgBadFrameParameter"));
                // The outline is restored in place rather than replaced, so references to this
                // contour object stay valid.
                this.shape.Contour.CopyValuesFrom(oldFrameContour);
                return;
            }
            try
            {
                //Creating Innerframe
                Poly2 innerContour = this.CreateInnerContour();

                // The edit is rejected when no inner contour can be built, when it is invalid, or
                // when it coincides with the outer contour, which would leave no frame width.
                if (innerContour == null || !innerContour.IsValid || innerContour.NearEqual(this.shape.Contour))
                {
                    this.parent.AddErrorMessage(ResourceHelper.GetString("msgBadFrameParameter"));
                    this.shape.Contour.CopyValuesFrom(oldFrameContour);
                }
            }
            catch (Exception ex)
            {
                // Any exception while building the inner contour is logged and treated like an
                // invalid shape, so the caller never sees it and the old outline is kept.
                Logging.Log(this, "ApplyParameters", ex, LoggingType.Error);
                this.parent.AddErrorMessage(ResourceHelper.GetString("msgBadFrameParameter"));
                this.shape.Contour.CopyValuesFrom(oldFrameContour);
            }
        }

        /// <summary>
        /// Trys to apply the specified parameter to the current frame.
        /// </summary>
        /// <param name="par">The parameter.</param>
        private void applyFrameParameter(Parameter par)
        {
            ParameterFrame param = par as ParameterFrame;
            if (param == null) { return; }

            // The parameter's node is mapped onto the raster, and candidates are matched against
            // that raster point, not against the raw node.
            Vector2 raster = this.parent.Raster.GetRasterPoint(par.Node0);
            Vector2 framePosScaled = param.GetFramePosScaled();
            Vector2 nearestPoint;
            var points = new Vector2List();
            bool isHorizontal = param.IsHorizontal;

            //Suche nach Punkten die auf die gleiche Linie liegen wie der zu verschiebende Punkt.
            foreach (Vector2 point in this.shape.Contour.Points)
            {
                if (isHorizontal)
                {
                    //Du suchst dir alle Punkte raus an denen y identisch ist.
                    if (Util.NearEqual(raster.y, point.y) && !point.NearEqual(raster))
                    {
                        points.Add(point);
                    }
                }
                else
                {
                    //Du suchst dir alle Punkte raus an denen x identisch ist.
                    if (Util.NearEqual(raster.x, point.x) && !point.NearEqual(raster))
                    {
                        points.Add(point);
                    }
                }
            }

            // With no corner on that line, the parameter stays unhandled and ApplyParameters
            // reports it.
            if (points.Count == 0) { return; }

            //Wenn diese Funktion einen Punkt "nearestPoint" zurück gibt,
            //ist dieser Punkt der nächste Punkt zu framePosScaled.
            if (points.Count == 1)
            {
                nearestPoint = points[0];
            }
            else
            {
                // With several candidates, the corner closest to the scaled frame position is
                // moved.
                nearestPoint = points.GetNearestPoint(framePosScaled);
            }

            if (nearestPoint == null) { return; } //Es wurde kein Punkt gefunden, oder keine Punkte übergeben.

            Vector2 framePosChanged = param.GetFramePosChanged();
            // The contour's own point object is overwritten in place, so the change takes effect
            // in the outline without rebuilding it.
            nearestPoint.CopyValuesFrom(framePosChanged); //Überschreiben des gefundenen Punktes mit dem Korrigierten Punkt.

            //At this point unnecessary will cause in problems later, because
            //a parameter based on such a corner can only be moved depending
            //on the associated neighboor side.
            this.shape.Contour.RemoveDuplicates();

            // Handled is set only after a corner was actually moved; every early return leaves it
            // false.
            par.Handled = true; //Set Handled to true, so the other parameters now, that this parameter was successfully applied.
        }
    }
    #endregion
}
