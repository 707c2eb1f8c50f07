namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    using System;
    using System.Runtime.Serialization;

    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Serialization;

	using Torvolio.CyMath;

	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Public;

    using Torvolio.CySolid;

    /// <summary>
    /// Frame bar spanning two raster nodes; the node objects themselves never change, only their
    /// values are copied.
    /// </summary>
    [Serializable]
    public abstract class ElementFrame : ElementBase, ICopyable<ElementFrame>
    {
        #region members

        /// <summary>First reference node.</summary>
        protected readonly RasterNode node1;

        /// <summary>Second reference node.</summary>
        protected readonly RasterNode node2;

        #endregion

        #region constructors

        /// <summary>Initializes a new instance of the ElementFrame class.</summary>
        /// <param name="parentFrame">Parent frame.</param>
        public ElementFrame(FrameBase parentFrame) : this(parentFrame, null, null)
        {
        }

        /// <summary>Initializes a new instance of the ElementFrame class.</summary>
        /// <param name="parentFrame">Parent frame.</param>
        /// <param name="node1">First reference node.</param>
        /// <param name="node2">Second reference node.</param>
        public ElementFrame(FrameBase parentFrame, RasterNode node1, RasterNode node2)
            : base(parentFrame, parentFrame.Parent.DefaultFrameProfile)
        {
            // Nodes are copied so the caller's nodes are not shared; missing nodes default to
            // raster positions (0,0) and (1,1).
            if (node1 != null) this.node1 = new RasterNode(node1);
            else               this.node1 = new RasterNode(parentFrame.Parent.Raster, 0, 0);

            if (node2 != null) this.node2 = new RasterNode(node2);
            else               this.node2 = new RasterNode(parentFrame.Parent.Raster, 1, 1);
        }

        /// <summary>Initializes a new instance of the ElementFrame class.</summary>
        /// <param name="source">The source information to be copied from.</param>
        public ElementFrame(ElementFrame source) : base(source)
        {
            if (source == null) throw new BaseArgumentNullException("source");
            this.node1 = new RasterNode(source.node1);
            this.node2 = new RasterNode(source.node2);
        }

        /// <summary>Initializes a new instance of the ElementFrame class with serialized data.</summary>
        /// <param name="info">The serializationInfo from which to retrieve the data.</param>
        /// <param name="context">The source and destination of a given serialized stream.</param>
        protected ElementFrame(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            this.node1 = (RasterNode)info.GetValue("node1", typeof(RasterNode));
            this.node2 = (RasterNode)info.GetValue("node2", typeof(RasterNode));
        }

        #endregion

        #region ICopyable<ElementFrame> Members

        /// <summary>Copies the values from this instance to another.</summary>
        /// <param name="destination">The object the values shall be copied to.</param>
        public void CopyValuesTo(ElementFrame destination)
        {
            if (destination == null) throw new BaseArgumentNullException("destination");
            if (destination == this) return;
            // Goes through the virtual CopyValuesFrom so that overrides in derived classes run.
            destination.CopyValuesFrom(this);
        }

        /// <summary>Copies the values from the source to this instance.</summary>
        /// <param name="source">The object the values be copied from.</param>
        public virtual void CopyValuesFrom(ElementFrame source)
        {
            if (source == null) throw new BaseArgumentNullException("source");
            if (source == this) return;

            base.CopyValuesFrom(source);
            // Copied into the existing node objects because the fields are readonly, so references
            // held elsewhere see the change.
            this.node1.CopyValuesFrom(source.node1);
            this.node2.CopyValuesFrom(source.node2);
        }

        #endregion

        #region ISerializable Members

        /// <summary>Implements the ISerializable interface and returns the data needed to serialize the object.</summary>
        /// <param name="info">The serializationInfo to populate with data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("node1", this.node1);
            info.AddValue("node2", this.node2);
        }

        #endregion

        #region properties

        /// <summary>Gets the first reference node.</summary>
        public RasterNode Node1
        {
            get { return this.node1; }
        }

        /// <summary>Gets the second reference node.</summary>
        public RasterNode Node2
        {
            get { return this.node2; }
        }

        #endregion
    }
}
