namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    using System;
    using System.IO;
    using System.Runtime.Serialization;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.IO;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyVisu;
    using Torvolio.CyVisu.Public;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;

    /// <summary>
    /// Represents a opening element that can be attached to an opening construction.
    /// </summary>
    [Serializable]
    public class OpeningHandle : FittingBase
    {
        /// <summary>
        /// The default fitment file.
        /// </summary>
        private string defaultFile = Path.Combine(IOManager.IOCategories[AECCategoryType.Fittings].DefaultPaths[0].Path, "Feg02.cyg");

        /// <summary>Initializes a new instance of the OpeningHandle class.</summary>
        /// <param name="parentCasement">The parent casement.</param>
        public OpeningHandle(Casement parentCasement)
            : base(parentCasement)
        {
			// New handles start with the default fitment file and do not check that the file
			// exists.
			this.fitmentFile = this.defaultFile;
        }

        /// <summary>Initializes a new instance of the OpeningHandle class.</summary>
        /// <param name="srcInfo">The source information to be copied from.</param>
        public OpeningHandle(OpeningHandle srcInfo)
            : base(srcInfo)
        {
            // The file path is copied as it is, without the existence fallback that the
            // FitmentFile setter applies.
            this.fitmentFile = srcInfo.fitmentFile;
        }

        /// <summary>
        /// Initializes a new instance of the OpeningHandle class with serialized data.
        /// </summary>
        /// <param name="info">The serializationInfo from which to retrieve the data.</param>
        /// <param name="context">The source and destination of a given serialized stream.</param>
        public OpeningHandle(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // A deserialized path is not checked, so a file moved since saving reaches
            // LoadSceneNode unchanged.
            this.fitmentFile = info.GetString("fitmentFile");
        }

        /// <summary>Creates a new <see cref="OpeningHandle"/> that is a copy of the current instance.</summary>
        /// <returns>A new <see cref="OpeningHandle"/> that is a copy of this instance.</returns>
        public override object Clone()
        {
            return new OpeningHandle(this);
        }

        /// <summary>
        /// Empty on purpose: the handle geometry comes from the loaded scene node, not from
        /// computed outlines.
        /// </summary>
        protected internal override void ComputeGeometry()
        {
        }

        protected internal override void LoadFitmentObject()
        {
			// Loads the scene node from the current fitmentFile; what happens when the load fails
			// depends on SceneManager.
			this.loadedFitting = SceneManager.LoadSceneNode(this.fitmentFile);
		}

        /// <summary>
        /// Gets or sets the fitment file.
        /// </summary>
        public override string FitmentFile
        {
            get
            {
                return base.FitmentFile;
            }
            set
            {
                // Null, empty or non-existent paths fall back to defaultFile, so the stored path
                // always names either an existing file or the default.
                this.fitmentFile = value;
                if (string.IsNullOrEmpty(this.fitmentFile) || !File.Exists(this.fitmentFile))
                {
                    this.fitmentFile = this.defaultFile;
                }
            }
        }
    }
}
