/*
 * Holds the settings of a facade column element and adds a texture transform for the profile to
 * the base column properties. The transform is written under the key "texTransformProfile" and
 * read back with a fallback to a new Transform3D when the key cannot be read. The copy constructor
 * builds a new Transform3D from the source's, so the two objects do not hold the same reference.
 */
using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Pyramid;
using Brivelin.CyAEC.Elements.Slab;
using Brivelin.CyAEC.Elements.Wall;
using Brivelin.CyCore;
using Brivelin.CyCore.Glue;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Interfaces;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Util;
using Brivelin.PrilaZo;
using System.Windows.Forms;

namespace Brivelin.CyAEC.Elements.Wall.FacadeGrid
{
	[Serializable]
	public class FacadeWallColumnElementProperties : BaseGridColumnElementProperties
	{
        /// <summary>
        /// Binds these properties to FacadeWallColumnElement with subtype 0.
        /// </summary>
        public FacadeWallColumnElementProperties() : base(typeof(FacadeWallColumnElement), 0)
        {
        }

        public FacadeWallColumnElementProperties(FacadeWallColumnElementProperties source) : base(source)
		{
			// A null transform on the source yields a new default Transform3D instead of a null
			// field.
			textureTransformProfile = source.textureTransformProfile != null ? new Transform3D(source.textureTransformProfile) : new Transform3D();
			source.CopyOwnValuesTo(this);
		}

		protected FacadeWallColumnElementProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			try
			{
				// Data without this key makes GetValue throw; the catch turns that into a default
				// transform, so such files still load.
				textureTransformProfile = (Transform3D)info.GetValue("texTransformProfile", typeof(Transform3D));
			}
			catch
			{
				textureTransformProfile = new Transform3D();
			}
		}

        public FacadeWallColumnElementProperties(Type type, int subType) : base(type, subType)
        {
        }

        /// <summary>
        /// A null destination throws and copying onto itself returns at once. A destination of
        /// another type makes the cast below throw InvalidCastException.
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
			base.CopyValuesTo(destination);
			FacadeWallColumnElementProperties baseGridRowElementProperties = (FacadeWallColumnElementProperties)destination;
			if (baseGridRowElementProperties == null)
			{
				throw new BaseArgumentException("Parameter has not type 'BaseGridRowElementProperties'.", "destination");
			}
			CopyOwnValuesTo(baseGridRowElementProperties);
		}

		private void CopyOwnValuesTo(FacadeWallColumnElementProperties destination)
		{
		}

		public override object Clone()
		{
			return new FacadeWallColumnElementProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// The key must match the one read in the deserialization constructor.
			info.AddValue("texTransformProfile", textureTransformProfile);
		}

		private Transform3D textureTransformProfile;
	}
}
