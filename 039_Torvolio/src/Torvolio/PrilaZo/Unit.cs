using System;
using System.Collections.Generic;
using System.Xml;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;
namespace Torvolio.PrilaZo {
	/// <summary>
	/// Describes a unit.
	/// </summary>
	public class Unit : ICloneable {
		#region Class constants
		/// <summary>
		/// The minimum difference for imperial fractions rounding (cca. 1/10 000")
		/// </summary>
		private const double MinimumImperialFractionalResolution = 0.0001d;
		/// <summary>
		/// Feet and inches may be separated by a dash or a space.
		/// </summary>
		private static readonly char[] imperialFeetInchSeparators = new char[] { '-', ' ' };
		private static readonly char[] numericCharacters = new char[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9' };

		private static readonly char imperialFractionMark = '/';

		#endregion Class constants
		
		#region Private  members
		private UnitType type;

		private string localizedName;
		/// <summary>
		/// These are description IDs, not collection positions. The indexer is used with a byte ID
		/// here and with an int position in the int overload.
		/// </summary>
		private byte defaultDescriptionID;
		private byte presentationDescriptionID;
		private readonly UnitDescriptionCollection descriptions;
		#endregion // Private  members

		#region Construction, destruction
		/// <summary>
		///  Initializes an instances of the <see cref="Unit"/> class.
		/// </summary>
		/// <param name="type">One of the members from <see cref="UnitType"/> enum.</param>
		public Unit(UnitType type) {
			this.type = type;
			this.localizedName = String.Empty;
			this.descriptions = new UnitDescriptionCollection();
		}

		/// <summary>
		///  Initializes an instances of the <see cref="Unit"/> class as copy of another instance.
		/// </summary>
		/// <param name="source">The <see cref="Unit"/> instance to copy.</param>
		public Unit(Unit source) {
			this.type = source.type;
			this.localizedName = source.localizedName;
			this.defaultDescriptionID = source.defaultDescriptionID;
			this.presentationDescriptionID = source.presentationDescriptionID;

			// Create Descriptions as independent copy of the source instance.
			this.descriptions = (UnitDescriptionCollection)source.descriptions.Clone();
		}
		#endregion // Construction, destruction

		#region ICloneable Members
		/// <summary>
		///  Clones a Unit and all its data.
		/// </summary>
		public object Clone() {
			return new Unit(this);
		}
		#endregion // ICloneable Members

		#region Public static properties
		/// <summary>
		/// Flags define special behavior for the unit.
		/// You probably want to set this to <see cref="UnitFlags"/>.AskForFraction
		/// to make sure you can enter imperial distances in any accuracy.
		/// Note that you also may select a certain precision by setting the <see cref="Precision"/>
		/// property.
		/// </summary>
		/// <seealso cref="Precision"/>
		public static UnitFlags Flags = UnitFlags.None;

		/// <summary>
		/// Controls the highest accuracy for imperial fractions.
		/// If you want to be able to select imperial distances in any accuracy you should
		/// set the <see cref="Flags"/> property to <see cref="UnitFlags"/>.AskForFraction and
		/// set this property to e.g. <see cref="FractionalPrecision"/>.SixtyFourth.
		/// </summary>
		/// <seealso cref="Flags"/>
		public static FractionalPrecision Precision = FractionalPrecision.SixtyFourth;
		#endregion Public static properties

		#region Public properies
		/// <summary>
		/// Gets the unit type.
		/// </summary>
		/// <value>One of the members from <see cref="UnitType"/>.</value>
		public UnitType Type {
			get { return type; }
		}
		/// <summary>
		/// Gets the localized name.
		/// </summary>
		/// <value>The localized name corresponding to the current TORVOLIO thread locale.</value>
		public string LocalizedName {
			get { return localizedName; }
		}
		/// <summary>
		/// Gets the collection with available description.
		/// </summary>
		/// <value>The collection with available description.</value>
		public UnitDescriptionCollection Descriptions {
			get { return descriptions; }
		} 
		/// <summary>
		/// true to truncate instead of round imperial fractions for the next formatting call.
		/// </summary>
		public bool UseWrongImperialFraction { get; set; }
		#endregion // Public properies
		
		#region Public properies - private
		/// <summary>
		/// Gets the default unit description.
		/// </summary>
		/// <value>An instance of <see cref="UnitDescription"/>.</value>
		public UnitDescription DefaultDescription {
			get { return descriptions[this.defaultDescriptionID]; }
		}
		/// <summary>
		/// Gets the default unit description.
		/// </summary>
		/// <value>An instance of <see cref="UnitDescription"/>.</value>
		public UnitDescription PresentationDescription {
			get { return descriptions[this.presentationDescriptionID]; }
		}

		/// <summary>
		/// True when presenting unit description is the same as the default unit description.
		/// </summary>
		public bool PresentingDefaultDescription {
			get { return this.defaultDescriptionID == this.presentationDescriptionID; }
		}

		/// <summary>
		/// Pre 6.0 CADuceus API method will perform errors if the TORVOLIO unit is not presenting a unit description
		/// with factor that can be safely divided. This will always work.
		/// </summary>
		public bool PresentingFactorIsSafelyDivisible {
			get {
				double factor = this.PresentationDescription.Factor;
				return (
					   factor == 1000000.0d
					|| factor == 100000.0d
					|| factor == 10000.0d
					|| factor == 1000.0d
					|| factor == 100.0d
					|| factor == 10.0d
					|| factor == 1.0d
					|| factor == 0.1d
					|| factor == 0.01d
					|| factor == 0.001d
					|| factor == 0.0001d
					|| factor == 0.00001d
					|| factor == 0.000001d
					|| factor == 0.0000001d);
			}
		}

		/// <summary>
		/// true if the presentation value should be displayed in ft, inch combination.
		/// </summary>
		public bool ShouldBeFormattedImperial {
			get {
				// A length unit that presents inch or feet should use the imperial format,
				// or otherwise different rules apply.
				if (this.type != UnitType.Length) {
					return false;
				}
				// Per the comments below, ID 4 is feet and ID 5 is inches. Any other presentation
				// is never imperial.
				if (this.presentationDescriptionID != 4 && this.presentationDescriptionID != 5) {
					// not feet or inches
					return false;
				}
				else {
					// feet or inches
					if ((Unit.Flags & UnitFlags.UseImperialFormat) == UnitFlags.UseImperialFormat) {
						return true;
					}
					// Combining feet and inches applies only to the feet description.
					if ((Unit.Flags & UnitFlags.CombineFeetInch) == UnitFlags.CombineFeetInch && this.presentationDescriptionID == 4) {
						return true;
					}
				}
				return false;
			}
		}
		#endregion // Public properies

		#region Public methods
		/// <summary>
		/// Gets the default value from presentation value.
		/// </summary>
		/// <param name="presentationValue">The value to be converted to default value.</param>
		/// <returns>Default value.</returns>
		public double GetDefaultValue(double presentationValue) {
			if (defaultDescriptionID == presentationDescriptionID) {
				return presentationValue;
			}

			// Factor is presentation units per default unit. For example, with factor 1000 a
			// presentation value of 2500 gives 2.5.
			double result = presentationValue / PresentationDescription.Factor;

			return result;
		}

		/// <summary>
		/// Gets the presentation value from default value.
		/// </summary>
		/// <param name="defaultValue">The value to be converted to presentation value.</param>
		/// <returns>Presentation value.</returns>
		public double GetPresentationValue(double defaultValue) {
			if (defaultDescriptionID == presentationDescriptionID) {
				return defaultValue;
			}
			
			double result = defaultValue * PresentationDescription.Factor;

			return result;
		}

		/// <summary>
		/// Sets the current presented unit description according to its ID.
		/// </summary>
		/// <param name="descriptionID">Presented unit description ID.</param>
		public void SetPresentationDescription(byte descriptionID) {
			// The byte overload looks a description up by its ID.
			if (descriptions[descriptionID] != null) {
				this.presentationDescriptionID = descriptionID;
			}
		}

		/// <summary>
		/// Sets the current presented unit description according to its index in the collection of all descriptions.
		/// </summary>
		/// <param name="index">Presented unit description index.</param>
		public void SetPresentationDescription(int index) {
			// The int overload looks a description up by its position and stores that
			// description's ID.
			if (descriptions[index] != null) {
				this.presentationDescriptionID = descriptions[index].ID;
			}
		}

		/// <summary>
		/// Reads the unit descriptions.
		/// </summary>
		/// <param name="unitConfig">Holds information about all known units and its descriptions.</param>
		public void ReadDescriptions(CyConfig unitConfig) {
			// Read the localized unit name (e.g. "Length")
			CyConfigCategory unitCategory = unitConfig.Categories[this.type.ToString()];
			if (unitCategory != null) {
				CyConfigOption opt = unitCategory.Options["LocalizedName"];
				if (opt != null && opt.Value != null) {
					this.localizedName = (string)opt.Value;
				}
				else {
					this.localizedName = this.type.ToString();
				}

				// Read the unit descriptions.
				foreach (CyConfigCategory category in unitCategory.Categories) {
					bool valid = true;

					// Item name (e.g. "Meter")
					string itemName = category.ItemName;

					// ID
					byte id = 0;
					opt = category.Options["ID"];
					if (opt != null && opt.Value != null) {
						// The option value must be a boxed byte. Any other boxed type makes this
						// unboxing cast throw.
						id = (byte)opt.Value;
					}
					else {
						valid = false;
					}

					// Token
					string token = "-";
					opt = category.Options["Token"];
					if (opt != null && opt.Value != null) {
						token = (string)opt.Value;
					}
					else {
						valid = false;
					}

					// Localized name (if available)
					string localizedName = itemName;
					opt = category.Options["LocalizedName"];
					if (opt != null && opt.Value != null) {
						localizedName = (string)opt.Value;
					}

					// Factor
					double factor = 1.0d;
					opt = category.Options["Factor"];
					if (opt != null && opt.Value != null) {
						factor = (double)opt.Value;
					}
					else {
						valid = false;
					}

					// Decimal places
					int presentationDecimalPlaces = 0;
					opt = category.Options["DecimalPlaces"];
					if (opt != null && opt.Value != null) {
						presentationDecimalPlaces = (int)opt.Value;
					}
					else {
						valid = false;
					}

					int localMinDecPlace = presentationDecimalPlaces;
					opt = category.Options["MinDecimalPlaces"];
					if (opt != null && opt.Value != null) {
						localMinDecPlace = (int)opt.Value;
					}

					int localMaxDecPlace = presentationDecimalPlaces;
					opt = category.Options["MaxDecimalPlaces"];
					if (opt != null && opt.Value != null) {
						localMaxDecPlace = (int)opt.Value;
					}

					// Create a new instance if succeseded.
					if (valid) {
						// A description is added only if ID, Token, Factor and DecimalPlaces were
						// all present. Missing min or max decimal places fall back to
						// DecimalPlaces.
						descriptions.Add(new UnitDescription(id, itemName, token, localizedName, factor, presentationDecimalPlaces, localMinDecPlace, localMaxDecPlace));

						// Determine default value (unit factor = 1)
						if (factor == 1.0d) {
							// The last valid description with factor 1 becomes the default. If
							// there is none, the default ID stays at its previous value.
							defaultDescriptionID = id;
						}
					}
				}
				// After reading, the presented description is the default, or the one the unit's
				// PresentationID names (e.g. degrees for angles the model holds in radians).
				presentationDescriptionID = defaultDescriptionID;
				opt = unitCategory.Options["PresentationID"];
				if (opt != null && opt.Value != null) {
					this.SetPresentationDescription((byte)opt.Value);
				}
			}
		}

		/// <summary>
		/// Copies properties of this Unit instance to another instance.
		/// </summary>
		/// <param name="destUnit">The desination instance.</param>
		public void CopyValuesTo(Unit destUnit) {
			if (destUnit == null) {
				return;
			}
			destUnit.type = this.type;
			destUnit.localizedName = this.localizedName;
			destUnit.defaultDescriptionID = this.defaultDescriptionID;
			destUnit.presentationDescriptionID = this.presentationDescriptionID;

			// Copy Descriptions.
			if (destUnit.descriptions.Count != this.descriptions.Count) {
				destUnit.descriptions.Clear();
				foreach (UnitDescription desc in this.descriptions) {
					destUnit.descriptions.Add(new UnitDescription(desc));
				}
			}
			else {
				for (int i = 0; i < this.descriptions.Count; i++) {
					this.descriptions[i].CopyValuesTo(destUnit.descriptions[i]);
				}
			}
		}

		/// <summary>
		/// Copies properties from a foreign source unit.
		/// </summary>
		/// <param name="sourceUnit">The source unit.</param>
		public void CopyValuesFrom(Unit sourceUnit) {
			if (sourceUnit == null) {
				return;
			}
			this.type = sourceUnit.type;
			this.localizedName = sourceUnit.localizedName;
			this.defaultDescriptionID = sourceUnit.defaultDescriptionID;
			this.presentationDescriptionID= sourceUnit.presentationDescriptionID;

			// Copy Descriptions.
			if (this.descriptions.Count != sourceUnit.descriptions.Count) {
				this.descriptions.Clear();
				foreach (UnitDescription desc in sourceUnit.descriptions) {
					this.descriptions.Add(new UnitDescription(desc));
				}
			}
			else {
				for (int i = 0; i < sourceUnit.descriptions.Count; i++) {
					this.descriptions[i].CopyValuesFrom(sourceUnit.descriptions[i]);
				}
			}
		}

		#region Value formatting/parsing
		/// <summary>
		/// Formats a value.
		/// </summary>
		/// <param name="defaultValue">The default value to be formatted.</param>
		/// <param name="addUnitToken">whether to add the unit token at the end.</param>
		public string FormatValue(double defaultValue, bool addUnitToken) {
			return this.FormatValue(defaultValue, addUnitToken, -1);
		}

		/// <summary>
		/// Formats a value.
		/// </summary>
		/// <param name="defaultValue">The default value to be formatted.</param>
		/// <param name="addUnitToken">whether to add the unit token at the end.</param>
		/// <param name="maxDecimalPlaces">max decimal places, -1 to use default value</param>
		public string FormatValue(double defaultValue, bool addUnitToken, int maxDecimalPlaces) {
			double dValue = this.GetPresentationValue(defaultValue);
			string returnValue = null;

			if (this.type == UnitType.Length) {
				// A combined feet-inch string carries its own ' and '' marks, so the unit token is
				// suppressed.
				if ((Unit.Flags & UnitFlags.CombineFeetInch) == UnitFlags.CombineFeetInch && this.presentationDescriptionID == 4) {
					addUnitToken = false;
				}

				// Use a special format for presentig feet/inch values,
				// or otherwise different rules apply.
				if (this.presentationDescriptionID == 4 || this.presentationDescriptionID == 5) {
					// feet or inches
					if ((Unit.Flags & UnitFlags.UseImperialFormat) == UnitFlags.UseImperialFormat) {
						returnValue = this.FormatImperialValue(dValue, addUnitToken);
					}
					else {
						if (this.presentationDescriptionID == 4 && (Unit.Flags & UnitFlags.CombineFeetInch) == UnitFlags.CombineFeetInch) {
							// For example, 5.25 ft gives 5 feet and 0.25 × 12 = 3 inches,
							// formatted as 5'-3''.
							string sign = dValue < 0 ? "-" : string.Empty;
							double feet = Math.Floor(Math.Abs(dValue));
							double inches = (Math.Abs(dValue) - feet);
							inches *= 12.0d;
							returnValue = string.Format("{0}{1}'-{2}''", sign, feet, this.FormatNormalValue(inches, maxDecimalPlaces));
						}
					}
				}
				// default: everything has to be formatted normally
				if (string.IsNullOrEmpty(returnValue)) {
					returnValue = this.FormatNormalValue(dValue, maxDecimalPlaces);
				}
			}
			else {
				returnValue = this.FormatNormalValue(dValue, maxDecimalPlaces);
			}

			// add the unit token at the end
			if (addUnitToken) {
				returnValue += " " + this.PresentationDescription.Token;
			}

			return returnValue;
		}

		private string FormatNormalValue(double d, int maxDecimalPlaces) {
			// A value of -1 or any negative number uses the description's MaxDecimalPlaces.
			int parseDecimalPlaces = maxDecimalPlaces >= 0 ? maxDecimalPlaces : this.PresentationDescription.MaxDecimalPlaces;
			string maxExpression = string.Format("f{0}", parseDecimalPlaces);
			string result = d.ToString(maxExpression);

			// delete empty zeros
			for (; parseDecimalPlaces > this.PresentationDescription.MinDecimalPlaces; parseDecimalPlaces--) {
				// only trailing zeros are removed
				if (!result.EndsWith("0")) {
					break;
				}
				// some cultures show comma as decimal seperator,
				// in this case the separator has to be removed as well
				if (result.EndsWith(",0") || result.EndsWith(".0")) {
					result = result.Remove(result.Length - 2);
				}
				else {
					result = result.Remove(result.Length - 1);
				}
			}
			return result;
		}

		private string FormatImperialValue(double d, bool shortendDescription) {
			string result;
			// The sign is split off so that Floor works on the magnitude. Otherwise -5.25 would
			// floor to -6.
			string sign = d < 0 ? "-" : string.Empty;
			d = Math.Abs(d);
			if (UseWrongImperialFraction) {
				d = Math.Round(d, this.PresentationDescription.MaxDecimalPlaces);
			}
			if (this.presentationDescriptionID == 4 && (Unit.Flags & UnitFlags.CombineFeetInch) == UnitFlags.CombineFeetInch) {
				// feet + inch
				double feet = Math.Floor(d);

				// For example, 5.3 ft gives 5 feet and 3.6 inches. The 0.6 inch fraction at 64ths
				// rounds to 38/64, which reduces to 19/32, giving 5'-3 19/32''.
				double inches = (d - feet) * 12;
				double inches2 = Math.Floor(inches);

				double fraction = inches - inches2;
				if (fraction < MinimumImperialFractionalResolution) {
					// no inch fraction
					result = string.Format("{0}{1}'-{2}''", sign, feet, inches2);
				}
				else {
					// A fraction that rounds up to a whole inch (for example 0.995 × 64 ≈ 64) is
					// carried into the inch count.
					if (CreateFraction(fraction, UseWrongImperialFraction) == "1") {
						//wrong fraction
						inches2++;
						fraction = 0;
						if (inches2 >= 12) {
							feet++;
							inches2 -= 12;
						}
					}
					result = string.Format("{0}{1}'-{2} {3}''", sign, feet, inches2, CreateFraction(fraction, UseWrongImperialFraction));
				}
			}
			else {
				// only feet or only inch
				double main = Math.Floor(d);

				double fraction = d - main;
				if (fraction < MinimumImperialFractionalResolution) {
					// no inch fraction
					result = string.Format("{0}{1}{2}", sign, main, this.FindUnitToken(shortendDescription));
				}
				else if (CreateFraction(fraction, UseWrongImperialFraction) == "1") {
					result = string.Format("{0}{1}{2}", sign, main + 1, this.FindUnitToken(shortendDescription));
				}
				else {
					result = string.Format("{0}{1} {2}{3}", sign, main, CreateFraction(fraction, UseWrongImperialFraction), this.FindUnitToken(shortendDescription));
				}
			}
			// The truncation flag applies to one formatting call only and is reset here.
			UseWrongImperialFraction = false;
			return result;
		}

		private string FindUnitToken(bool shortend) {
			if (shortend) {
				return "";
			}
			if (this.presentationDescriptionID == 4) {
				return "'";
			}
			if (this.presentationDescriptionID == 5) {
				return "''";
			}
			return "";
		}

		private static string CreateFraction(double d, bool wrong) {
			// The Precision enum value is used as the denominator.
			int max = (int)Unit.Precision;

			int parity;

			if (wrong) {
				parity = (int)(d * max); // absolutely wrong, don't use it! Unknown places will be lost!
			}
			else {
				parity = (int)Math.Round(d * max, 0); // these errors are not so dramatic, but difficult to spot: distance error ±0.005''
			}

			// A fraction that rounds to zero yields an empty string, not "0".
			if (parity <= 0) {
				return string.Empty;
			}

			if (max == parity) {
				return "1";
			}

			// Reduces by halving. For example, 48/64 becomes 24/32, then 12/16, 6/8 and 3/4.
			// Parity is positive here, so the loop ends.
			while (parity % 2 == 0) {
				parity = parity / 2;
				max = max / 2;
			}
			return string.Format("{0}/{1}", parity, max);
		}

		private static bool CanParseFraction(string fractionString) {
			if (string.IsNullOrEmpty(fractionString)) {
				return false;
			}
			int pos = fractionString.IndexOf(imperialFractionMark);
			// Requires text on both sides of the slash, so "/4" and "3/" are rejected.
			return (pos > 0 && pos < fractionString.Length - 1);
		}

		/// <summary>
		/// Parses imperial string.
		/// </summary>
		/// <returns>default value</returns>
		public double ParseDecimalString(string valueString) {
			// Commas are turned into points, and XmlConvert parses independent of culture.
			// Unparsable input is logged and returns 0.
			valueString = valueString.Replace(",", ".");
			double dRetVal = 0d;

			// needed to work around an issue on some systems with german language settings and ' quotes
			if (valueString.Contains("\"")) {
				valueString = valueString.Replace("\"", "");
			}

			try {
				dRetVal = System.Xml.XmlConvert.ToDouble(valueString);
			} catch (Exception exc) {
				Logging.Log(this, "ParseDecimalString", exc, LoggingType.ExceptionCaught);
			}
			return dRetVal;
		}

		/// <summary>
		/// Parses imperial string.
		/// </summary>
		/// <returns>default value</returns>
		public double ParseImperialString(string valueString) {
			if (string.IsNullOrEmpty(valueString)) {
				return 0d;
			}
			valueString = valueString.Trim();

			// check for negative values. XmlConvert can't parse negative imperial values
			bool isNegat = valueString.StartsWith("-");
			if (isNegat) {
				valueString = valueString.Remove(0, 1);
			}

			// check for feet-inch-string
			bool foundDash = valueString.IndexOf('-') > 0;
			valueString = valueString.Replace("'", "");
			// For example, "5'-3 1/2" becomes "5-3 1/2", split into 5, 3 and 1/2, giving 5 +
			// 3.5/12.
			string[] seperatedValuesString = valueString.Split(imperialFeetInchSeparators);

			// convert distance parts to double, fractions or integer values
			List<double> listD = new List<double>(3);
			foreach (string seperatedValueString in seperatedValuesString) {
				// Empty or non-numeric parts, such as a trailing inch mark, are skipped.
				if (!string.IsNullOrEmpty(seperatedValueString) && seperatedValueString.IndexOfAny(numericCharacters) >= 0) {
					double dPart;
					if (CanParseFraction(seperatedValueString)) {
						dPart = ParseFraction(seperatedValueString);
					}
					else {
						dPart = ParseDecimalString(seperatedValueString);
					}
					listD.Add(dPart);
				}
			}

			// calculate get distance
			double dRetVal = 0.0d;
			try {
				if (listD.Count == 1) {
					dRetVal = listD[0];
				}
				else if (listD.Count == 2) {
					if (foundDash) {
						// With a dash, the first part is feet and the second is inches. Without
						// one, "3 1/2" is read as a whole plus a fraction, giving 3.5.
						dRetVal = listD[0] + listD[1] / 12.0d;
					}
					else {
						dRetVal = listD[0] + listD[1];
					}
				}
				else if (listD.Count == 3 & foundDash) {
					dRetVal = listD[0] + (listD[1] + listD[2]) / 12.0d;
				}
				if (isNegat) {
					dRetVal *= -1;
				}
			} catch (Exception exc) {
				Logging.Log(null, "ParseImperialString", exc, LoggingType.ExceptionCaught);
			}
			return dRetVal;
		}

		private static double ParseFraction(string fractionString) {
			int pos = fractionString.IndexOf(imperialFractionMark);
			if (pos <= 0 || pos >= fractionString.Length - 1) {
				return 0.0d;
			}
			try {
				string numerator = fractionString.Substring(0, pos);
				pos++;
				string denominator = fractionString.Substring(pos, fractionString.Length - pos);

				int num = int.Parse(numerator);
				int den = int.Parse(denominator);

				// For example, "3/4" gives 0.75. A zero denominator produces infinity or NaN
				// rather than an exception.
				return Math.Round((double)num, 0) / Math.Round((double)den, 0);
			} catch (Exception exc) {
				Logging.Log(null, "ParseFraction", exc, LoggingType.ExceptionCaught);
			}
			return 0.0d;
		}
		#endregion Value formatting/parsing

		/// <summary>
		/// Creates a dummy unit for uninitialized TORVOLIO dimensions.
		/// </summary>
		public static Unit CreateDummyUnit() {
			Unit unit = new Unit(UnitType.Common);
			// One description with ID 0 and factor 1, so it is both default and presentation.
			UnitDescription description = new UnitDescription(0, "-", "-", "", 1, 0, 0, 2);
			unit.descriptions.Add(description);
			return unit;
		}

		/// <summary>
		/// Defines an operator to check compatibility between two Unit instances.
		/// </summary>
		/// <param name="unit1">First unit.</param>
		/// <param name="unit2">Second unit.</param>
		/// <returns>true if units are compatible, otherwise - false.</returns>
		public static bool operator == (Unit unit1, Unit unit2) {
			if ((object)unit1 == (object)unit2) {
				return true;
			}

			//If one is null, but not both, return false.
			if (((object)unit1 == null) || ((object)unit2 == null)) {
				return false;
			}

			// Equality depends on type and presentationDescriptionID, as Equals below shows.
			return unit1.Equals(unit2);
		}

		/// <summary>
		/// Defines an operator to check incompatibility between two Unit instances.
		/// </summary>
		/// <param name="unit1">First unit.</param>
		/// <param name="unit2">Second unit.</param>
		/// <returns>true if units are NOT compatible, otherwise - false.</returns>
		public static bool operator != (Unit unit1, Unit unit2) {
			return !(unit1 == unit2);
		}

		/// <summary>
		/// Determines whether the specified <see cref="Object"/> is equal to the current <see cref="Unit"/>.
		/// </summary>
		/// <param name="obj">The <see cref="Object"/> to compare with the current <see cref="Unit"/> instance.</param>
		/// <returns><c>true</c> if the specified <see cref="Object"/> is equal to the current <see cref="Unit"/> instance; otherwise, <c>false</c>.</returns>
		public override bool Equals(object obj) {
			// If parameter is null return false.
			if (obj == null) {
				return false;
			}

			// If parameter cannot be cast to Unit return false.
			Unit p = obj as Unit;
			if (p != null) {
				// Return true if the fields match.
				if (p.type == this.type && p.presentationDescriptionID == this.presentationDescriptionID) {
					return true;
				}
				// Return false if the fields do NOT match.
				else {
					return false;
				}
			}
			else {
				return false;
			}
		}
		
		/// <summary>
		/// Serves as a hash function for a particular type.
		/// </summary>
		/// <returns>
		/// A <see cref="Int32"/> hash code for the current <see cref="Unit"/>.
		/// </returns>
		public override int GetHashCode() {
			return this.type.GetHashCode() ^ this.presentationDescriptionID.GetHashCode();
		}

		#endregion // Public methods
	}
}
