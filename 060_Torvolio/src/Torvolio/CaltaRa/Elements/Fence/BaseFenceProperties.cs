/*
 * Fence variant of the railing properties. It points the object file at a catalog fence model,
 * turns off the handrail, and adds a minimum height that is copied, cloned and serialized together
 * with the inherited values. Every segment it creates is a FenceSegment. It builds either the
 * default segment or one segment per path piece, and it reuses and regenerates existing segments
 * unless the user has edited them.
 */
using System;
using System.IO;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Torvolio.CyCore;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Fence
{

    [Serializable]
    public class BaseFenceProperties : BaseRailingProperties
    {

        /// <summary>
        /// Starts at the height left by base construction and is serialized under the key
        /// "minHeight".
        /// </summary>
        double minHeight;
        public BaseFenceProperties(System.Type type, int subType, bool createDefaultMaterials)
            : base(type, subType, createDefaultMaterials)
        {
            // These run after the base constructor, so they override whatever it set; minHeight
            // copies height as it stands at this point.
            objFile = System.IO.Path.Combine(GlobalConfig.CatalogPath, "Objects\\Aussen\\Garten\\Zaeune\\Zaun1.cyg");
            minHeight = height;
            WithHandrail = false;
        }

        public BaseFenceProperties(System.Type type, bool createDefaultMaterials)
            : this(type, 0, createDefaultMaterials)
        {
        }

        /// <summary>
        /// The base copies the railing values first; the fence-only value is then copied from
        /// source into this instance.
        /// </summary>
        public BaseFenceProperties(BaseFenceProperties source)
            : base(source)
        {
            source.CopyFenceValues(this);
        }
        /// <summary>
        /// The key read here must match the one GetObjectData writes.
        /// </summary>
        protected BaseFenceProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            minHeight = info.GetDouble("minHeight");
        }


        public double MinHeight
        {
            get { return minHeight; }
            set { minHeight = value; }
        }

        /// <summary>
        /// Adds no pages of its own. Listeners of the adding and added events supply the pages;
        /// both events get the same arguments and fire in that order.
        /// </summary>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventargs = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(eventargs);
            FireAddedDialogPages(eventargs);

            return true;
        }

        /// <summary>
        /// Goes through the copy constructor, so minHeight is kept in the clone.
        /// </summary>
        public override object Clone()
        {
            return new BaseFenceProperties(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("minHeight", minHeight);
        }

        public override void CreateDefaultSegment()
        {
            // The default segment is a box of SegmentLength by depth by Height, lying along the X
            // axis from the origin, with index 0 and path index 0.
            DefaultSegment = new FenceSegment(new Vector3(SegmentLength, depth, Height)
                                        , new Line3(new Vector3(), new Vector3(SegmentLength, 0, 0))
                                          , 0
                                          , 0
                                          , this, SegmentPosition.Inside);
            // Subtype 1 gives the horizontal grid filling the default frame layout.
            if (subType == 1)
            {
                DefaultSegment.Filling.HorizontalGrid.FrameLayout = FrameType.Default;
            }
        }

        /// <summary>
        /// When createNew is false, the segment at Segments[pathIndex][index] must already exist
        /// and be a FenceSegment. Its content is rebuilt to the line's length unless UserChanged is
        /// set, which keeps user edits. For example, a line of length 2.5 yields content of 2.5 by
        /// depth by height.
        /// </summary>
        protected override PathSegment AddPathSegment(Line3 line3, int index, int pathIndex, bool createNew, double width, SegmentPosition segPos = SegmentPosition.Inside)
        {

            FenceSegment segment;
            if (!createNew)
            {

                segment = (FenceSegment)((List<PathSegment>)this.Segments[pathIndex])[index];
                if (!(segment.UserChanged))
                {
                    segment.CreateContent(new Vector3(line3.Length, depth, height), this, segPos, index, pathIndex);
                }
            }
            else
            {
                segment = new FenceSegment(new Vector3(line3.Length, depth, height)
                                            , line3
                                            , index
                                            , pathIndex
                                            , this, segPos);
            }
            return segment;
        }

        /// <summary>
        /// A null destination throws and copying onto itself does nothing. Inherited values are
        /// always copied; minHeight is copied only when the destination is itself fence properties.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
            {
                return;
            }
            if ((BaseRailingProperties)destination == null)
            {
                throw new BaseArgumentException("Parameter has not type 'BaseHandrailProperties'.", "destination");
            }

            base.CopyValuesTo(destination);

            BaseFenceProperties paraSource = destination as BaseFenceProperties;
            if (paraSource != null)
            {
                this.CopyFenceValues(paraSource);
            }
        }


        private void CopyFenceValues(BaseFenceProperties b)
        {
            b.minHeight = minHeight;
        }

        protected override void CopyDefaultSegment(BaseRailingProperties target)
        {
            // The target gets a new FenceSegment built from this default segment rather than
            // sharing the same instance.
            target.DefaultSegment = new FenceSegment(DefaultSegment);
        }
        protected override void Initialize()
        {
            // Cleared before base.Initialize runs, so the flag is already false during base
            // initialization.
            this.WithHandrail = false;
            base.Initialize();
        }
    }
}
