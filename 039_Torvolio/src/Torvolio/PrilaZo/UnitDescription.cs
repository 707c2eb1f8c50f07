using System;

namespace Torvolio.PrilaZo {
	/// <summary>
	/// One way of showing a <see cref="Unit"/>: e.g. "Meter" with token "m". <see cref="Factor"/>
	/// is the number of these units in one default unit (e.g. 1000 for millimetres when the
	/// default is the metre).
	/// </summary>
	public class UnitDescription : ICloneable {
		public UnitDescription(byte id, string itemName, string token, double factor, int decimalPlaces)
			: this(id, itemName, token, itemName, factor, decimalPlaces, decimalPlaces, decimalPlaces) {
		}

		public UnitDescription(byte id, string itemName, string token, string localizedName, double factor, int decimalPlaces, int minDecimalPlaces, int maxDecimalPlaces) {
			this.id = id;
			this.itemName = itemName;
			this.token = token;
			this.localizedName = localizedName;
			this.factor = factor;
			this.decimalPlaces = decimalPlaces;
			this.minDecimalPlaces = minDecimalPlaces;
			this.maxDecimalPlaces = maxDecimalPlaces;
		}

		public UnitDescription(UnitDescription source) {
			source.CopyValuesTo(this);
		}

		/// <summary>Gets the ID, unique within a unit.</summary>
		public byte ID {
			get { return id; }
		}

		/// <summary>Gets the name (e.g. "Meter").</summary>
		public string Name {
			get { return itemName; }
		}

		/// <summary>Gets the token written behind values (e.g. "m").</summary>
		public string Token {
			get { return token; }
		}

		/// <summary>Gets the name in the language of the program.</summary>
		public string LocalizedName {
			get { return localizedName; }
		}

		/// <summary>Gets the number of these units in one default unit.</summary>
		public double Factor {
			get { return factor; }
		}

		/// <summary>Gets or sets the decimal places shown.</summary>
		public int DecimalPlaces {
			get { return decimalPlaces; }
			set { decimalPlaces = value; }
		}

		/// <summary>Gets or sets the fewest decimal places shown.</summary>
		public int MinDecimalPlaces {
			get { return minDecimalPlaces; }
			set { minDecimalPlaces = value; }
		}

		/// <summary>Gets or sets the most decimal places shown.</summary>
		public int MaxDecimalPlaces {
			get { return maxDecimalPlaces; }
			set { maxDecimalPlaces = value; }
		}

		public object Clone() {
			return new UnitDescription(this);
		}

		public void CopyValuesTo(UnitDescription destination) {
			destination.id = this.id;
			destination.itemName = this.itemName;
			destination.token = this.token;
			destination.localizedName = this.localizedName;
			destination.factor = this.factor;
			destination.decimalPlaces = this.decimalPlaces;
			destination.minDecimalPlaces = this.minDecimalPlaces;
			destination.maxDecimalPlaces = this.maxDecimalPlaces;
		}

		public void CopyValuesFrom(UnitDescription source) {
			source.CopyValuesTo(this);
		}

		public override string ToString() {
			return localizedName;
		}

		private byte id;
		private string itemName;
		private string token;
		private string localizedName;
		private double factor;
		private int decimalPlaces;
		private int minDecimalPlaces;
		private int maxDecimalPlaces;
	}
}
