using System;
namespace Torvolio.PrilaZo.Configuration {

    /// <summary>
    /// Members without explicit values are numbered from zero in declaration order, so inserting or
    /// reordering them changes every later number.
    /// </summary>
    public enum CyConfigValueType {
        /// <summary>
        /// Unknown is zero, the value an unassigned field of this enum holds.
        /// </summary>
        Unknown,
        ///<summary>System.Boolean</summary>
        SystemBoolean,
        ///<summary>System.Byte</summary>
        SystemByte,
        ///<summary>System.Char</summary>
        SystemChar,
        ///<summary>System.DateTime</summary>
        SystemDateTime,
        ///<summary>System.Decimal</summary>
        SystemDecimal,
        ///<summary>System.Double</summary>
        SystemDouble,
        ///<summary>System.Drawing.Color</summary>
        SystemDrawingColor,
        ///<summary>System.Drawing.Point</summary>
        SystemDrawingPoint,
        ///<summary>System.Drawing.PointF</summary>
        SystemDrawingPointF,
        ///<summary>System.Drawing.Rectangle</summary>
        SystemDrawingRectangle,
        ///<summary>System.Drawing.RectangleF</summary>
        SystemDrawingRectangleF,
        ///<summary>System.Drawing.Size</summary>
        SystemDrawingSize,
        ///<summary>System.Drawing.SizeF</summary>
        SystemDrawingSizeF,
        ///<summary>System.Enum</summary>
        SystemEnum,
        ///<summary>System.Guid</summary>
        SystemGuid,
        ///<summary>System.Int16</summary>
        SystemInt16,
        ///<summary>System.Int32</summary>
        SystemInt32,
        ///<summary>System.Int64</summary>
        SystemInt64,
        ///<summary>System.SByte</summary>
        SystemSByte,
        ///<summary>System.Single</summary>
        SystemSingle,
        ///<summary>System.String</summary>
        SystemString,
        ///<summary>System.TimeSpan</summary>
        SystemTimeSpan,
        ///<summary>System.UInt16</summary>
        SystemUInt16,
        ///<summary>System.UInt32</summary>
        SystemUInt32,
        ///<summary>System.UInt64</summary>
        SystemUInt64,
        ///<summary>System.Drawing.Drawing2D.Matrix</summary>
        SystemDrawingDrawing2DMatrix,
        ///<summary>double[]</summary>
        SystemDoubleArray,
        ///<summary>System.Int32[]</summary>
        SystemInt32Array,
        /// <summary>
        /// Explicit values keep these two apart from the sequential range, so adding types above
        /// never collides with them.
        /// </summary>
        CyConfigValueProvider = 111,
        /// <summary>
        /// Marks a null value rather than a type.
        /// </summary>
        NullReference = 666,
        // an option's type is set from its value (CyConfigOption.DetermineValueType), and the callers cast the values
        // read under these names: (string) in 060 CaltaRa.cs and 025 TestDialog.cs ("as string"), "as string" in 060
        // AECMaterialDatabase.cs GetDefaultMaterialName, (int) in 078 RoomPowerEquipment.cs; 063 LineData.cs gives the
        // option typed Int32Array an int[] value
        String = SystemString,
        Reference = SystemString,
        ValueList = SystemInt32,
        Int32Array = SystemInt32Array,
    }
}
