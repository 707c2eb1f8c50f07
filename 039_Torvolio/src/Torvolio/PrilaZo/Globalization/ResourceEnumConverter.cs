/*
 * Converts enum values to and from localized display names read from an IResourceReader, and falls
 * back to the standard EnumConverter parsing when no localized name matches. The constructor
 * builds a reverse map from each standard value's localized name to the value, and the
 * string-parsing methods depend on that map. Enums marked with FlagsAttribute take a separate
 * path: on output, a value that is not a defined member becomes a comma-separated list of the
 * single-bit members it contains; on input, such a list is parsed part by part and the parts are
 * OR-ed together.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;

namespace Torvolio.PrilaZo.Globalization
{
    /// <summary>
    /// Implementation of <see cref="TypeConverter"/> 
    /// that converts enumerations to and from localized names 
    /// read from an <see cref="IResourceReader"/> under the key "TypeName_Value".
    /// <para>This class is suitable as a base class for other 
    /// <see cref="TypeConverter"/>s requiring a resource reader.</para>
    /// </summary>
    public class ResourceEnumConverter
        : EnumConverter
    {
        /// <summary>
        /// Filled only for flag enums, in the order Enum.GetValues returns them, which fixes the
        /// order of names in composed flag strings.
        /// </summary>
        private readonly Array _Values;
        private readonly bool _IsFlagEnum;
        /// <summary>
        /// Maps each localized name back to its enum value; Dictionary.Add throws ArgumentException
        /// if two values resolve to the same name.
        /// </summary>
        private readonly Dictionary<string, object> _EnumValues;
        private readonly IResourceReader _resourceReader;

        /// <summary>
        /// Create a <see cref="ResourceEnumConverter"/>.
        /// </summary>
        /// <param name="type">
        /// The <see cref="Type"/> of the enumeration to convert.
        /// </param>        
        /// <param name="resourceReader">
        /// The reader that supplies the localized names.
        /// </param>
        public ResourceEnumConverter(Type type, IResourceReader resourceReader)
            : base(type) 
        {
            this._resourceReader = resourceReader;
            object[] flagAttrs = type.GetCustomAttributes(typeof(FlagsAttribute), true);
            this._IsFlagEnum = flagAttrs.Length > 0;
            if (this._IsFlagEnum)
            {
                this._Values = Enum.GetValues(type);
            }
            var values = base.GetStandardValues();
            _EnumValues = new Dictionary<string, object>(values.Count);
            foreach (var val in values)
            {
                // EnumToString falls back to the key itself, so every standard value gets an entry
                // even without a resource.
                string description = this.EnumToString(val);
                if (!String.IsNullOrEmpty(description))
                    _EnumValues.Add(description, val);
            }            
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is string)
            {
                // A null result means no match, so the value goes on to the base converter's name
                // parsing.
                object result = _IsFlagEnum ?
                    this.StringToEnumFlags((string)value) :
                    this.StringToEnum((string)value);
                if (result is Enum)
                    return result;
                else
                    return base.ConvertFrom(context, culture, value);
            }
            return base.ConvertFrom(context, culture, value); 
        }
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // A null value or a non-string target goes straight to the base converter.
            if (value != null && destinationType == typeof(string))
            {
                if (this._IsFlagEnum)
                    return EnumFlagsToString(value);                    
                else
                    return this.EnumToString(value);
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        static bool IsSingleFlag(uint x)
        {
            switch (x)
            {
                case 0:
                    return false;
                case 1:
                    return true;
                default:
                    // For example, 4 & 3 == 0 is a single flag, while 6 & 5 == 4 is not.
                    return (x & (x - 1)) == 0; //Tells us if the binary has at most one 1 
            }
        }

        string EnumToString(object value)
        {
            Type type = value.GetType();
            // The key is the type name and the value's ToString joined by an underscore, e.g.
            // Color.Red gives "Color_Red".
            string enumName = String.Format("{0}_{1}",type.Name, value);
            string result = this._resourceReader.ReadString(enumName);
            if( String.IsNullOrEmpty(result) )
                result = enumName;
            return result;
        }

        string EnumFlagsToString(object value)
        {
            // Defined members, including combined members that are declared, are looked up
            // directly rather than split into bits.
            if (Enum.IsDefined(value.GetType(), value))
                return this.EnumToString(value);

            // Convert.ToUInt32 throws OverflowException for negative values or values above
            // uint.MaxValue.
            uint x = Convert.ToUInt32(value);

            string result = null;
            foreach (var val in this._Values)
            {
                uint flagValue = Convert.ToUInt32(val);
                // Multi-bit members are skipped; each single-bit member fully contained in x is
                // added. For Read=1 and Write=2, the value 3 gives "Read, Write".
                if (IsSingleFlag(flagValue) && ((flagValue & x) == flagValue))
                {
                    string desc = this.EnumToString(val);

                    if (result == null)
                        result = desc;
                    else
                        result = string.Format("{0}, {1}", result, desc);
                }
            }

            // This stays null when no single-bit member matches, for example an undefined zero.
            return result;
        }

        object StringToEnum(string str)
        {
            object result;
            // On a miss, TryGetValue leaves result null.
            this._EnumValues.TryGetValue(str, out result);
            return result;
        }

        object StringToEnumFlags(string strValue)
        {
            string[] values = strValue.Split(',');

            uint result = 0;
            foreach(string val in values)
            {
                object obj;
                string s = val.Trim();
                // One unknown part rejects the whole string, so the base converter gets to try it.
                if( !this._EnumValues.TryGetValue(s, out obj) )
                    return null;
                // For "Read, Write", the result is 1 | 2 = 3.
                result |= Convert.ToUInt32(obj);
            }

            return Enum.ToObject(this.EnumType, result);
        }
    }
}
