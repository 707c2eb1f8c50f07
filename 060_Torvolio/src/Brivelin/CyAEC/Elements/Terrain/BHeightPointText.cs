using Brivelin.CyCore;
using Brivelin.CyCore.Attributes;
using Brivelin.CyCore.Text;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Elements.Generic;
using System;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace Brivelin.CyAEC.Elements.Terrain
{
    /// <summary>
    /// Represents a text reference to a height level.
    /// </summary>
	[Serializable]
	public class BHeightPointText : BChildText
	{
        /// <summary>
        /// Initializes a new instance of the <see cref="BHeightPointText"/> class.
        /// </summary>
        /// <param name="doc">Document.</param>
        /// <param name="parentObject">Parent.</param>
        /// <param name="view">View.</param>
        /// <param name="properties">Associated properties.</param>
		public BHeightPointText(Document doc, BaseObject parentObject, IView view, TextProperties properties)
			: base(doc, parentObject, view, properties, true, typeof(BHeightPointText), 0)
		{
		}

        /// <summary>
        /// Initializes a new instance of the <see cref="BHeightPointText"/> class from passed parameters.
        /// </summary>
        /// <param name="source"><see cref="BHeightPointText"/> object to copy values from.</param>
		public BHeightPointText(BHeightPointText source)
			: base(source)
		{
		}

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        /// <param name="info">Serialization information.</param>
        /// <param name="context">Streaming context.</param>
		protected BHeightPointText(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

        /// <inheritdoc/>
		#region ICloneable Members
		public override object Clone()
		{
			BHeightPointText result = new BHeightPointText(this);
			// A clone gets a new identity, while CloneUndo keeps the same identity so undo
			// restores the same object.
			result.objectGuid = Guid.NewGuid();
			return result;
		}
		#endregion

        /// <inheritdoc/>
		public override object CloneUndo()
		{
			return new BHeightPointText(this);
		}

        /// <inheritdoc/>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            // Cases that are not handled fall back to the base type names.
            switch (nameCase)
            {
                case TypeNameCase.singular:
                    return ResourceHelper.GetString("strTerrainHeightTextSingular");
                case TypeNameCase.plural:
                    return ResourceHelper.GetString("strTerrainHeightPlural");
                case TypeNameCase.genetive:
                    return ResourceHelper.GetString("strTerrainHeightGenitive");
                default:
                    return base.GetTypeName(nameCase);
            }
        }
        
        /// <inheritdoc/>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);            
        }

        /// <summary>
        /// Height labels take no part in hit detection when snapping.
        /// </summary>
        public static SnapOptions SnapOptions
        {
            get
            {
                return SnapOptions.NoHitDetection;
            }
        }
    }
}
