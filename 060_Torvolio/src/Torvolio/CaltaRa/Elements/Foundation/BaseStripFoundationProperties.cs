/*
 * Extends the wall property set with one extra value, a level, and carries it through every copy
 * path: the copy constructor, CopyValuesTo, Clone and binary serialization under the key "Level".
 * All other values are left to BaseWallProperties.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;

namespace Torvolio.CaltaRa.Elements.Foundation
{
    [Serializable]
    [ClassVersion(4)]
    public class BaseStripFoundationProperties : BaseWallProperties
    {
        /// <summary>
        /// Defaults to 0.0 and stays 0.0 when serialized data has no Level entry.
        /// </summary>
        private double level;
        private const int CURRENT_VERSION = 4;

        public BaseStripFoundationProperties(Type baseObjectType, int subType, bool createDefaultMaterials)
                    : base(baseObjectType, subType, createDefaultMaterials)
        {
        }

        /// <summary>
        /// Lets the base copy the wall values, then copies the level directly.
        /// </summary>
        public BaseStripFoundationProperties(BaseStripFoundationProperties source) : base(source)
        {
            this.level = source.level;
        }
        /// <summary>
        /// A missing Level entry throws inside GetDouble; the catch leaves level at 0.0 so older
        /// data still loads.
        /// </summary>
        protected BaseStripFoundationProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
            try
            {
                this.level = info.GetDouble("Level");
            }
            catch
            {
                // OK; for upwards compatiblity
            }
        }

        /// <summary>
        /// Checks the destination type before the base copies anything, so a wrong type throws
        /// without partial changes; the level is copied after the base values.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null) throw new BaseArgumentNullException("destination");
            if (destination == this) return;

            BaseStripFoundationProperties newData = destination as BaseStripFoundationProperties;
            if (!(destination is BaseStripFoundationProperties))
                throw new BaseArgumentException("Parameter has not type 'BaseStripFoundationProperties'.", "destination");

            base.CopyValuesTo(destination);
            newData.level = this.level;
        }

        #region -> level
        [AssignableProperty(typeof(ResourceHelper), "strLevel", AssignablePropertyType.Numeric | AssignablePropertyType.Length)]
        public double Level
        {
            get
            {
                return (double)level;
            }
            set
            {
                level = value;
            }
        }
        #endregion
        #region method - ICloneable Members

        /// <summary>
        /// Uses the copy constructor, so the clone has the same wall values and level.
        /// </summary>
        public override object Clone()
        {
            return new BaseStripFoundationProperties(this);

        }

        #endregion

        #region method - ISerializable Members

        /// <summary>
        /// DataVersion is set to 4 before the base writes its values; the Level key must match the
        /// one read in the deserializing constructor.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            DataVersion = 4;
            base.GetObjectData(info, context);
            info.AddValue("Level", this.level);

        }

        #endregion
    }
}
