/*
 * Adds a level value to the wall property set, so strip foundation properties can be copied,
 * cloned, serialized and edited as a length. The copy constructor, Clone and CopyValuesTo all
 * carry level along with the base values. Serialization stores it under the key "Level", and the
 * deserializing constructor reads it back from that key.
 */
using Brivelin.CyAEC.Elements.Wall;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using System;
using System.Runtime.Serialization;

namespace Brivelin.CyAEC.Elements.Foundation
{
    [Serializable]
    [ClassVersion(VERSION)]
    public class BaseStripFoundationProperties : BaseWallProperties
    {
        #region fields

        private double level;

        #endregion fields

        #region constants

        private const int VERSION = 4;

        #endregion constants

        #region constructors

        public BaseStripFoundationProperties(Type baseObjectType, int subType, bool createDefaultMaterials)
            : base(baseObjectType, subType, createDefaultMaterials)
        {
        }

        public BaseStripFoundationProperties(BaseStripFoundationProperties source)
            : base(source)
        {
            level = source.level;
        }

        protected BaseStripFoundationProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // If the serialized data has no "Level" entry, GetDouble throws. The empty catch then
            // leaves level at 0, so such streams still load.
            try
            {
                level = info.GetDouble(nameof(Level));
            }
            catch
            {
            }
        }

        #endregion constructors

        #region methods

        #region public methods

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null) { throw new BaseArgumentNullException(nameof(destination)); }
            if (destination == this) { return; }
            var destinationFoundationProperties = destination as BaseStripFoundationProperties;
            // A destination of any other type is rejected here, before any base values are copied.
            // That also means the cast result used below is never null.
            if (destination is BaseStripFoundationProperties == false) { throw new BaseArgumentException("Parameter has not type 'BaseStripFoundationProperties'.", nameof(destination)); }
            base.CopyValuesTo(destination);
            destinationFoundationProperties.level = level;
        }

        #endregion public methods

        #endregion methods

        #region properties

        #region public properties

        [AssignableProperty(typeof(ResourceHelper), "strLevel", AssignablePropertyType.DoubleLength)]
        public double Level
        {
            get { return level; }
            set { level = value; }
        }

        #endregion public properties

        #endregion properties

        #region ISerializable Members

        public override object Clone()
        {
            return new BaseStripFoundationProperties(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Sets the stored class version to 4 before the base class writes its data.
            DataVersion = VERSION;
            base.GetObjectData(info, context);
            info.AddValue(nameof(Level), level);
        }

        #endregion ISerializable Members
    }
}
