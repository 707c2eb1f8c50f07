using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;
using System.Xml.XPath;

namespace Torvolio.PrilaZo.Configuration {
	/// <summary>
	/// A single named setting whose value is kept together with a type code; the type code drives
	/// how the value is written to and read from the text of an "option" XML element.
	/// </summary>
	public class CyConfigOption : CyConfigBase {
		private CyConfigOptionCollection mParent = null;
		/// <summary>
		/// Starts as an empty string so a default-constructed option is typed SystemString.
		/// </summary>
		internal object mValue = string.Empty;
		private CyConfigValueType mValueType = CyConfigValueType.SystemString;

		public CyConfigOption() {
			// The value is still the empty string here, so this always yields SystemString.
			this.mValueType = this.DetermineValueType();
		}


		public CyConfigOption(string itemName, object elementValue, string category)
			: base(itemName, category) {
			Debug.Assert(elementValue != null);
			// A null value is skipped, leaving the empty string and its SystemString type in
			// place.
			if (elementValue != null) {
				this.mValue = elementValue;
				this.mValueType = this.DetermineValueType();
			}
		}


		public CyConfigOption(CyConfigBase element) : base(element) {
			// only the base values are copied here
			Debug.Assert(element != null);
			this.mValueType = this.DetermineValueType();
		}


		public CyConfigOption(CyConfigOption option) : base(option) {
			// this is our copy constructor, the base copies its own items
			this.mValueType = this.DetermineValueType();

			Debug.Assert(option != null);
			if (option != null) {
				this.mValue = option.Value;
				this.mValueType = option.ValueType;
			}
		}


		/// <summary>
		/// Gets or sets the type of the value.
		/// </summary>
		/// <value>The type of the value.</value>
		public CyConfigValueType ValueType {
			get {
				return this.mValueType;
			}
			set {
				// Setting the same type again raises no Changed event.
				if (this.mValueType == value) {
					return;
				}
				this.mValueType = value;
				base.OnChanged(this, new CyConfigOptionEventArgs(this, CyConfigBaseAction.Changed));
			}
		}


		public object Value {
			get {
				return this.mValue;
			}
			set {
				bool comparedUnequal = false;
				IComparable cs1 = this.mValue as IComparable;
				if (cs1 != null) {
					IComparable cs2 = value as IComparable;
					if (cs2 != null) {
						// CompareTo is only trusted when both values have the same runtime type,
						// since comparing, say, an int with a string throws; mixed types fall
						// through to object.Equals.
						if (cs1.GetType().Equals(cs2.GetType())) {
							if (cs1.CompareTo(cs2) == 0) {
								// equal
								return;
							} else {
								// same type but different, skip the equality check
								comparedUnequal = true;
							}
						}
					}
				}

				// Reached when either side is not IComparable or the types differ; an unequal
				// CompareTo skips this so the change is reported even if Equals would say
				// otherwise.
				if (!comparedUnequal && object.Equals(this.mValue, value)) {
					return;
				}

				this.mValue = value;
				// The type is recomputed from the new value, so assigning an int to a string
				// option makes it an Int32 option and it is saved with the new type code.
				this.mValueType = this.DetermineValueType();
				base.OnChanged(this, new CyConfigOptionEventArgs(this, CyConfigBaseAction.Changed));
			}
		}


		/// <summary>
		/// Gets or sets the parent.
		/// </summary>
		/// <value>The parent.</value>
		public CyConfigOptionCollection Parent {
			get {
				return this.mParent;
			}
			set {
				this.mParent = value;
			}
		}


		internal bool LoadXml(XPathNavigator navigator) {
			// Element names are matched case-insensitively; any other element is left untouched
			// and false is returned.
			if (string.Compare(navigator.Name, "option", true) == 0) {
				XPathNavigator nav = navigator.Clone();
				string innerText = nav.Value;

				if (nav.HasAttributes) {
					XPathNavigator attr = nav.Clone();
					if (attr.MoveToFirstAttribute()) {
						// The first attribute is taken as the name without checking its name in
						// release builds, so "name" must be written first; SaveXml always does
						// that.
						Debug.Assert(attr.Name == "name");
						this.ItemName = attr.Value;

						while (attr.MoveToNextAttribute()) {
							switch (attr.Name) {
								case "category":
									this.Category = attr.Value;
									break;
								case "hidden":
									this.Hidden = XmlConvert.ToBoolean(attr.Value);
									break;
								case "readonly":
									this.ReadOnly = XmlConvert.ToBoolean(attr.Value);
									break;
								case "type":
									// Stored as the integer of the enum, so reordering or
									// renumbering CyConfigValueType changes how existing files are
									// read.
									this.ValueType = (CyConfigValueType)XmlConvert.ToInt32(attr.Value);
									break;
							}
						}
					}
				}

				// get this after the value type is established, otherwise enums don't parse because the underlying value type wasn't known yet
				this.Value = DecodeValue(innerText);
				return true;
			}
			return false;
		}


		internal void SaveXml(XmlDocument xmlDoc, XmlElement xmlParent) {
			Debug.Assert(xmlDoc != null);
			Debug.Assert(xmlParent != null);

			// Errors are logged and swallowed, so a failing option is simply left out of the
			// document.
			try {
				XmlElement xmlOption = xmlDoc.CreateElement("option");
				xmlOption.SetAttribute("name", this.ItemName);
				if (!string.IsNullOrEmpty(this.Category)) {
					xmlOption.SetAttribute("category", this.Category);
				}
				// Hidden and readonly are written only when true; LoadXml leaves the flags
				// unchanged when the attributes are absent.
				if (this.Hidden) {
					xmlOption.SetAttribute("hidden", XmlConvert.ToString(this.Hidden));
				}

				if (this.ReadOnly) {
					xmlOption.SetAttribute("readonly", XmlConvert.ToString(this.ReadOnly));
				}

				xmlOption.SetAttribute("type", XmlConvert.ToString((int)this.ValueType));

				XmlText xmlText = xmlDoc.CreateTextNode("none");
				xmlText.Value = this.EncodeValue();
				xmlOption.AppendChild(xmlText);

				XmlNode xmlInserted = xmlParent.AppendChild(xmlOption);
			} catch (Exception ex) {
				Logging.Log(this, "Error while saving XML.", ex.ToString(), LoggingType.ExceptionCaught);
			}
			return;
		}


		private CyConfigValueType DetermineValueType() {
			object currentValue = this.Value;
			if (currentValue == null) {
				return CyConfigValueType.NullReference;
			}

			Type type = currentValue.GetType();

			// Checked before the name switch because enum types have their own full names; every
			// enum becomes SystemEnum.
			if (type.IsEnum) {
				return CyConfigValueType.SystemEnum;
			}

			// Custom value types are recognised by interface, before the fixed list of framework
			// type names.
			if (currentValue is ICyConfigValueProvider) {
				return CyConfigValueType.CyConfigValueProvider;
			}

			switch (type.FullName) {
				case "System.Drawing.Rectangle":
					return CyConfigValueType.SystemDrawingRectangle;

				case "System.Drawing.RectangleF":
					return CyConfigValueType.SystemDrawingRectangleF;

				case "System.Drawing.Point":
					return CyConfigValueType.SystemDrawingPoint;

				case "System.Drawing.PointF":
					return CyConfigValueType.SystemDrawingPointF;

				case "System.Drawing.Size":
					return CyConfigValueType.SystemDrawingSize;

				case "System.Drawing.SizeF":
					return CyConfigValueType.SystemDrawingSizeF;

				case "System.Drawing.Color":
					return CyConfigValueType.SystemDrawingColor;

				case "System.Drawing.Drawing2D.Matrix":
					return CyConfigValueType.SystemDrawingDrawing2DMatrix;

				case "System.Boolean":
					return CyConfigValueType.SystemBoolean;

				case "System.Byte":
					return CyConfigValueType.SystemByte;

				case "System.SByte":
					return CyConfigValueType.SystemSByte;

				case "System.Char":
					return CyConfigValueType.SystemChar;

				case "System.DateTime":
					return CyConfigValueType.SystemDateTime;

				case "System.TimeSpan":
					return CyConfigValueType.SystemTimeSpan;

				case "System.Enum":
					return CyConfigValueType.SystemEnum;

				case "System.Guid":
					return CyConfigValueType.SystemGuid;

				case "System.Int16":
					return CyConfigValueType.SystemInt16;

				case "System.UInt16":
					return CyConfigValueType.SystemUInt16;

				case "System.Int32":
					return CyConfigValueType.SystemInt32;

				case "System.Int32[]":
					return CyConfigValueType.SystemInt32Array;

				case "System.UInt32":
					return CyConfigValueType.SystemUInt32;

				case "System.Int64":
					return CyConfigValueType.SystemInt64;

				case "System.UInt64":
					return CyConfigValueType.SystemUInt64;

				case "System.Single":
					return CyConfigValueType.SystemSingle;

				case "System.Double":
					return CyConfigValueType.SystemDouble;

				case "System.Double[]":
					return CyConfigValueType.SystemDoubleArray;

				case "System.Decimal":
					return CyConfigValueType.SystemDecimal;

				case "System.String":
					return CyConfigValueType.SystemString;
			}

			// pretty bad
			return CyConfigValueType.Unknown;
		}


		/// <summary>
		/// Encodes the value.
		/// </summary>
		/// <returns></returns>
		private string EncodeValue() {
			if (this.Value == null) {
				return string.Empty;
			}

			switch (this.ValueType) {
				case CyConfigValueType.SystemBoolean:
					return XmlConvert.ToString((bool)this.Value);
				case CyConfigValueType.SystemByte:
					return XmlConvert.ToString((byte)this.Value);
				case CyConfigValueType.SystemChar:
					return XmlConvert.ToString((char)this.Value);
				case CyConfigValueType.SystemDateTime:
					return XmlConvert.ToString((DateTime)this.Value, XmlDateTimeSerializationMode.Unspecified);
				case CyConfigValueType.SystemDecimal:
					return XmlConvert.ToString((decimal)this.Value);
				case CyConfigValueType.SystemDouble:
					return XmlConvert.ToString((double)this.Value);
				case CyConfigValueType.SystemDrawingColor: {
						Color c = (Color)this.mValue;
						// Written as A;R;G;B in decimal, for example 255;255;0;0, so named colours
						// lose their name and reload as plain ARGB values.
						return string.Format("{0};{1};{2};{3}", c.A, c.R, c.G, c.B);
					}
				case CyConfigValueType.SystemDrawingPoint: {
						Point p = (Point)this.mValue;
						return string.Format("{0};{1}", p.X, p.Y);
					}
				case CyConfigValueType.SystemDrawingPointF: {
						PointF p = (PointF)this.mValue;
						// Float parts go through XmlConvert so the text does not depend on the
						// current culture; integer parts use plain formatting.
						return string.Format("{0};{1}", XmlConvert.ToString(p.X), XmlConvert.ToString(p.Y));
					}
				case CyConfigValueType.SystemDrawingRectangle: {
						Rectangle r = (Rectangle)this.mValue;
						return string.Format("{0};{1};{2};{3}", r.X, r.Y, r.Width, r.Height);
					}
				case CyConfigValueType.SystemDrawingRectangleF: {
						RectangleF r = (RectangleF)this.mValue;
						return string.Format("{0};{1};{2};{3}", XmlConvert.ToString(r.X), XmlConvert.ToString(r.Y), XmlConvert.ToString(r.Width), XmlConvert.ToString(r.Height));
					}
				case CyConfigValueType.SystemDrawingSize: {
						Size s = (Size)this.mValue;
						return string.Format("{0};{1}", s.Width, s.Height);
					}
				case CyConfigValueType.SystemDrawingSizeF: {
						SizeF s = (SizeF)this.mValue;
						return string.Format("{0};{1}", XmlConvert.ToString(s.Width), XmlConvert.ToString(s.Height));
					}
				case CyConfigValueType.SystemEnum: {
						Type enumType = this.Value.GetType();
						// Written as type description, separator, then the enum's name text, for
						// example a flags value gives several names joined by commas.
						return string.Format("{0}{1}{2}", Serialization.Util.GetSmartTypeDescription(enumType), CyConfig.EnumValueSeparator, this.Value);
					}
				case CyConfigValueType.SystemGuid:
					return XmlConvert.ToString((Guid)this.Value);
				case CyConfigValueType.SystemInt16:
					return XmlConvert.ToString((Int16)this.Value);
				case CyConfigValueType.SystemInt32:
					return XmlConvert.ToString((Int32)this.Value);
				case CyConfigValueType.SystemInt64:
					return XmlConvert.ToString((Int64)this.Value);
				case CyConfigValueType.SystemSByte:
					return XmlConvert.ToString((SByte)this.Value);
				case CyConfigValueType.SystemSingle:
					return XmlConvert.ToString((float)this.Value);
				case CyConfigValueType.SystemString:
					return (string)this.Value;
				case CyConfigValueType.SystemTimeSpan:
					return XmlConvert.ToString((TimeSpan)this.Value);
				case CyConfigValueType.SystemUInt16:
					return XmlConvert.ToString((UInt16)this.Value);
				case CyConfigValueType.SystemUInt32:
					return XmlConvert.ToString((UInt32)this.Value);
				case CyConfigValueType.SystemUInt64:
					return XmlConvert.ToString((UInt64)this.Value);
				case CyConfigValueType.SystemDrawingDrawing2DMatrix: {
						float[] m = ((Matrix)this.Value).Elements;
						// A Matrix always has six elements, so m[0] exists and the result holds
						// six comma-separated numbers.
						System.Text.StringBuilder sb = new System.Text.StringBuilder(XmlConvert.ToString(m[0]));
						for (int i = 1; i < m.Length; i++) {
							sb.Append(',');
							sb.Append(XmlConvert.ToString(m[i]));
						}
						return sb.ToString();
					}
				case CyConfigValueType.SystemDoubleArray: {
						double[] ary = this.Value as double[];
						// A null or empty array is written as an empty string.
						if (ary == null || ary.Length < 1) {
							return string.Empty;
						}

						System.Text.StringBuilder result = new System.Text.StringBuilder(XmlConvert.ToString(ary[0]));
						for (int i = 1; i < ary.Length; ++i) {
							result.Append(',').Append(XmlConvert.ToString(ary[i]));
						}
						return result.ToString();
					}
				case CyConfigValueType.SystemInt32Array: {
						int[] ary = this.Value as int[];
						if (ary == null || ary.Length < 1) {
							return string.Empty;
						}

						System.Text.StringBuilder result = new System.Text.StringBuilder(XmlConvert.ToString(ary[0]));
						for (int i = 1; i < ary.Length; ++i) {
							result.Append(',').Append(XmlConvert.ToString(ary[i]));
						}
						return result.ToString();
					}
				case CyConfigValueType.CyConfigValueProvider: {
						ICyConfigValueProvider provider = this.Value as ICyConfigValueProvider;
						if (provider == null) {
							return string.Empty;
						}
						string assemblyName = Serialization.Util.GetSmartTypeDescription(this.Value.GetType());
						// could be a comma (xml attribute) or semi-colon, but typically would be a semi-colon in this case because 
						//  the other properties of the value will be separated by semi-colon, so to keep consistency
						string customValueStr = provider.ValuesToString();
						// The type description and the provider's text are joined by ';';
						// DecodeValue splits on ';' and needs exactly two parts, so the provider
						// text itself must contain no ';'.
						return assemblyName + ';' + customValueStr;
					}
				case CyConfigValueType.NullReference:
					return null;
			}
			return string.Empty;
		}


		/// <summary>
		/// Decodes the value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		private object DecodeValue(string value) {
			switch (this.ValueType) {
				case CyConfigValueType.SystemBoolean:
					return XmlConvert.ToBoolean(value);
				case CyConfigValueType.SystemByte:
					return XmlConvert.ToByte(value);
				case CyConfigValueType.SystemChar:
					return XmlConvert.ToChar(value);
				case CyConfigValueType.SystemDateTime:
					return XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Unspecified);
				case CyConfigValueType.SystemDecimal:
					return XmlConvert.ToDecimal(value);
				case CyConfigValueType.SystemDouble:
					return XmlConvert.ToDouble(value);
				case CyConfigValueType.SystemDrawingColor: {
						// the saved format is: a;b;c;d, so split that
						string[] split = value.Split(';');
						// A single part is read as a colour name; three parts are RGB with full
						// alpha, four parts are ARGB as written by EncodeValue.
						if (split.Length == 1) {
							// compatible with the older format that stored the name
							return Color.FromName(value);
						} else if (split.Length == 3) {
							return Color.FromArgb(XmlConvert.ToInt32(split[0]),
								XmlConvert.ToInt32(split[1]),
								XmlConvert.ToInt32(split[2]));
						} else if (split.Length == 4) {
							return Color.FromArgb(XmlConvert.ToInt32(split[0]),
								XmlConvert.ToInt32(split[1]),
								XmlConvert.ToInt32(split[2]),
								XmlConvert.ToInt32(split[3]));
						}

						// fallback
						return TypeDescriptor.GetConverter(typeof(Color)).ConvertFromString(value);
					}
				case CyConfigValueType.SystemDrawingPoint: {
						// bah, well, the saved format is: a;b, split again
						string[] split = value.Split(';');
						if (split.Length == 2) {
							return new Point(XmlConvert.ToInt32(split[0]),
								XmlConvert.ToInt32(split[1]));
						}

						// fallback
						return TypeDescriptor.GetConverter(typeof(Point)).ConvertFromString(value);
					}
				case CyConfigValueType.SystemDrawingPointF: {
						// the saved format is: a;b, split again
						string[] split = value.Split(';');
						if (split.Length == 2) {
							return new PointF(XmlConvert.ToSingle(split[0]),
								XmlConvert.ToSingle(split[1]));
						}
						// we should fall back to the toString from the converter, so PointF(X, Y),
						//  we can try to decode that (we cannot assume the locale formatting is XmlConvert's)
						try {
							int posX = value.IndexOf("X=");
							int posY = value.IndexOf("Y=");
							if (posX >= 0 && posY >= 0) {
								// Reads the "{X=1.5, Y=2}" style text: the value starts right
								// after "X=" and stops before ", Y=", and the last
								// character '}' is dropped from Y.
								string valueX = value.Substring(posX + 2, posY - 4 - posX);
								string valueY = value.Substring(posY + 2, (value.Length - 1) - 2 - posY);
								// XmlConvert accepts only '.' decimals, so culture-formatted text
								// lands in the catch and then in the converter.
								return new PointF(XmlConvert.ToSingle(valueX), XmlConvert.ToSingle(valueY));
							}
						} catch (Exception ex) {
							Logging.Log(this, "DecodeValue error from TypeConverter.", ex, LoggingType.ExceptionCaught);
						}
						// fallback
						return TypeDescriptor.GetConverter(typeof(PointF)).ConvertFromString(value);
					}
				case CyConfigValueType.SystemDrawingRectangle: {
						string[] split = value.Split(';');
						Debug.Assert(split.Length == 4);
						if (split.Length == 4) {
							return new Rectangle(XmlConvert.ToInt32(split[0]),
								XmlConvert.ToInt32(split[1]),
								XmlConvert.ToInt32(split[2]),
								XmlConvert.ToInt32(split[3]));
						}

						// fallback
						return TypeDescriptor.GetConverter(typeof(Rectangle)).ConvertFromString(value);
					}
				case CyConfigValueType.SystemDrawingRectangleF: {
						// the saved format is: a;b;c;d, split again
						string[] split = value.Split(';');
						if (split.Length == 4) {
							return new RectangleF(XmlConvert.ToSingle(split[0]),
								XmlConvert.ToSingle(split[1]),
								XmlConvert.ToSingle(split[2]),
								XmlConvert.ToSingle(split[3]));
						}
						// we should fall back to the toString from the converter, so RectangleF(X, Y, W, H),
						//  we can try to decode that (we cannot assume the locale formatting is XmlConvert's)
						try {
							int posX = value.IndexOf("X=");
							int posY = value.IndexOf("Y=");
							int posWidth = value.IndexOf("Width=");
							int posHeight = value.IndexOf("Height=");
							if (posX >= 0 && posY >= 0 && posWidth >= 0 && posHeight >= 0) {
								// Reads "{X=..,Y=..,Width=..,Height=..}"; each value starts right
								// after its label and stops before the next comma.
								string valueX = value.Substring(posX + 2, posY - 3 - posX);
								string valueY = value.Substring(posY + 2, posWidth - 3 - posY);
								string valueW = value.Substring(posWidth + 6, posHeight - 7 - posWidth);
								string valueH = value.Substring(posHeight + 7, (value.Length - 1) - 7 - posHeight);
								return new RectangleF(XmlConvert.ToSingle(valueX), XmlConvert.ToSingle(valueY), XmlConvert.ToSingle(valueW), XmlConvert.ToSingle(valueH));
							}
						} catch (Exception ex) {
							Logging.Log(this, "DecodeValue error from TypeConverter.", ex, LoggingType.ExceptionCaught);
						}
						// fallback
						return TypeDescriptor.GetConverter(typeof(RectangleF)).ConvertFromString(value);
					}
				case CyConfigValueType.SystemDrawingSize: {
						// bah, well, the saved format is: a;b, split again
						string[] split = value.Split(';');
						if (split.Length == 2) {
							return new Size(XmlConvert.ToInt32(split[0]),
								XmlConvert.ToInt32(split[1]));
						}

						// fallback
						return TypeDescriptor.GetConverter(typeof(Size)).ConvertFromString(value);
					}
				case CyConfigValueType.SystemDrawingSizeF: {
						// bah, well, the saved format is: a;b, split again
						string[] split = value.Split(';');
						if (split.Length == 2) {
							return new SizeF(XmlConvert.ToSingle(split[0]),
								XmlConvert.ToSingle(split[1]));
						}

						// fallback
						return TypeDescriptor.GetConverter(typeof(SizeF)).ConvertFromString(value);
					}
				case CyConfigValueType.SystemEnum: {
						// the only way to serialize the enum is by its type and value, so
						//  the string holds both, separated by the enum value separator
						string[] split = value.Split(new char[] { CyConfig.EnumValueSeparator });
						// The separator must occur exactly once; otherwise the value becomes null
						// rather than throwing.
						if (split.Length != 2) {
							return null;
						}

						// An unresolvable type gives null instead of an exception, so an option
						// whose enum type cannot be loaded reads back as null.
						Type underlyingType = Type.GetType(split[0], false, false);
						if (underlyingType != null) {
							return Enum.Parse(underlyingType, split[1]);
						} else {
							return null;
						}
					}
				case CyConfigValueType.SystemGuid:
					return XmlConvert.ToGuid(value);
				case CyConfigValueType.SystemInt16:
					return XmlConvert.ToInt16(value);
				case CyConfigValueType.SystemInt32:
					return XmlConvert.ToInt32(value);
				case CyConfigValueType.SystemInt64:
					return XmlConvert.ToInt64(value);
				case CyConfigValueType.SystemSByte:
					return XmlConvert.ToSByte(value);
				case CyConfigValueType.SystemSingle:
					return XmlConvert.ToSingle(value);
				case CyConfigValueType.SystemString:
					return value;
				case CyConfigValueType.SystemTimeSpan:
					return XmlConvert.ToTimeSpan(value);
				case CyConfigValueType.SystemUInt16:
					return XmlConvert.ToUInt16(value);
				case CyConfigValueType.SystemUInt32:
					return XmlConvert.ToUInt32(value);
				case CyConfigValueType.SystemUInt64:
					return XmlConvert.ToUInt64(value);
				case CyConfigValueType.SystemDrawingDrawing2DMatrix: {
						// we use a pattern of m1,m2,m3... to store the elements
						float[] m = new float[6];

						string[] s = value.Split(new char[] { ',' });
						for (int i = 0; i < s.Length; ++i) {
							m[i] = XmlConvert.ToSingle(s[i]);
						}
						return new Matrix(m[0], m[1], m[2], m[3], m[4], m[5]);
					}
				case CyConfigValueType.SystemDoubleArray: {
						string[] segments = value.Split(new char[] { ',' });
						// An empty string, as written for an empty array, reads back as an
						// empty array.
						if (value.Length != 0) {
							double[] ret = new double[segments.Length];
							for (int i = 0; i < segments.Length; i++) {
								ret[i] = XmlConvert.ToDouble(segments[i]);
							}
							return ret;
						} else {
							return new double[0];
						}
					}
				case CyConfigValueType.SystemInt32Array: {
						string[] segments = value.Split(new char[] { ',' });
						if (value.Length != 0) {
							int[] ret = new int[segments.Length];
							for (int i = 0; i < segments.Length; i++) {
								ret[i] = XmlConvert.ToInt32(segments[i]);
							}
							return ret;
						} else {
							return new int[0];
						}
					}
				case CyConfigValueType.CyConfigValueProvider: {
						// to create an instance of our abstract class that we need to initialize with a string, we
						//  need to do two things: first, we need to know what type of object it was so we can create an
						//  instance of it..we save it in this manner:     assemblyQualifiedType + ';' + customValueStr; 
						//  where the customValueStr is defined by that custom value class itself
						string[] val = value.Split(new char[] { ';' });
						if (val.Length != 2) {
							return null;
						}
						// Activator.CreateInstance needs a public parameterless constructor on the
						// provider type.
						Type t = Type.GetType(val[0]);
						object ret = Activator.CreateInstance(t);
						ICyConfigValueProvider p = ret as ICyConfigValueProvider;
						if (p != null) {
							p.InitializeWithString(val[1]);
						}
						return ret;
					}
				case CyConfigValueType.NullReference:
					return null;
			}
			return null;
		}


		#region CyConfigBase Members
		/// <summary>
		/// Gets a full path that represents the position of this item within the structure.
		/// </summary>
		/// <value></value>
		public override string FullPath {
			get {
				// Without a parent the path is just this item's own path; with one it is the
				// parent path, the delimiter, then this item's path.
				if (this.mParent == null) {
					return base.FullPath;
				}
				string result = this.mParent.FullPath;
				if (result == null) {
					result = base.FullPath;
				} else {
					result += CyConfig.DefaultPathSeparator + base.FullPath;
				}
				return result;
			}
		}


		/// <summary>
		/// Gets the configuration that this item belongs to.
		/// </summary>
		/// <value>The configuration.</value>
		public override CyConfig Configuration {
			get {
				// The parent's configuration wins over the one held in the base.
				if (this.mParent != null) {
					return this.mParent.Configuration;
				} else {
					return base.Configuration;
				}
			}
		}


		/// <summary>
		/// Creates a new object that is a copy of the current instance. (We need to overide this method here to create a CyConfigOption and not a CyConfigBase!)
		/// </summary>
		/// <returns>
		/// A new object that is a copy of this instance.
		/// </returns>
		public override object Clone() {
			CyConfigOption option = new CyConfigOption(this);
			// The copy starts with no pending change, so cloning does not mark it as modified.
			option.ResetChanged();
			return option;
		}
		#endregion
	}
}
