using System;
using System.Text;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Base;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction {
	/// <summary>
	/// This class stores the dialog's values. 
	/// </summary>
	/// <remarks>
	/// It is used to check for OK and apply, and can be compared to the object
	/// it belongs to.
	/// </remarks>
	[Serializable()]
	public class BarArrangementData : CyDialogData {

		/// <summary>
		/// The bar arrangement edited by the dialog.
		/// </summary>
		BarArrangement barArrangement;

		#region [Constructors]
		/// <summary>
		/// Creates an initially empty BarArrangementData object.
		/// </summary>
		public BarArrangementData()
			: this(new BarArrangement(null, null)) {
		}

		/// <summary>
		/// Creates an BarArrangementData object initialized using the arrangement argument.
		/// </summary>
		/// <param name="arrangement">A BarArrangement object.</param>
		public BarArrangementData(BarArrangement arrangement) {
			// The arrangement is stored as given, not copied, so the dialog edits the caller's
			// object.
			this.barArrangement = arrangement;
		}
		#endregion

		#region [Copy Constructor & Clone methods]
		/// <summary>
		/// Creates a new BarArrangementData by copying the values of the source object.
		/// </summary>
		/// <param name="source">The BarArrangementData object to copy values from (must not be null).</param>
		public BarArrangementData(BarArrangementData source)
			: base(source) {
			if (source == null) {
				throw new BaseArgumentNullException("source");
			}
			this.barArrangement = new BarArrangement(source.barArrangement);
		}

		/// <summary>
		/// Constructor used to de-serialize objects.
		/// </summary>
		protected BarArrangementData(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context
		) : base(info, context) {
			this.barArrangement = (BarArrangement)info.GetValue("barArrangement", typeof(BarArrangement));
		}
		#endregion

		#region [CyDialogData] User code
		/// <summary>
		/// Makes a deep copy of this instance. The destination will be the value of this instance.
		/// </summary>
		/// <param name="destination">The destination (must not be null).</param>
		public override void CopyValuesTo(CyDialogData destination) {
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this) {
				return;
			}

			BarArrangementData data = (destination as BarArrangementData);
			if (data == null) {
				throw new BaseArgumentException("Parameter has not type 'BarArrangementData'.", "destination");
			}
			// Only the arrangement's values are copied, into the destination's own instance. Base
			// dialog data is not copied here, and a null arrangement on either side throws.
			this.barArrangement.CopyValuesTo(data.barArrangement);
		}
		#endregion

		#region [IClonable Members]
		/// <summary>
		/// Creates a new object with the same value as this.
		/// </summary>
		/// <returns>A new BarArrangementData object with the same value as this.</returns>
		public override object Clone() {
			return new BarArrangementData(this);
		}
		#endregion

		#region [ISerializable Members]

		/// <summary>
		/// Method used to serialize objects of this class.
		/// </summary>
		/// <param name="info">Serialization Info object.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) {
			base.GetObjectData(info, context);
			info.AddValue("barArrangement", this.barArrangement);
		}
		#endregion

		/// <summary>
		/// The dialog's title, depending on whether the arrangement has a parent.
		/// </summary>
		public override string DialogTitle {
			get {
				// A null arrangement gives the normal editor title.
				if (this.barArrangement != null && this.barArrangement.Parent == null) {
					return ResourceHelper.GetString("strBarEditorStandAlone");
				}
				return ResourceHelper.GetString("strBarEditorTitle");
			}
		}

		/// <summary>
		/// The bar arrangement. Setting it updates the dialog.
		/// </summary>
		public BarArrangement BarArrangement {
			get {
				return this.barArrangement;
			}
			set {
				this.barArrangement = value;
				this.FireUpdateDialog(EventArgs.Empty);
			}
		}

		/// <summary>
		/// Takes over the values and bars of the given arrangement and updates the dialog.
		/// </summary>
		/// <param name="newArrangement">The arrangement to take the values from.</param>
		public void UseNewArrangement(BarArrangement newArrangement) {
			if (this.barArrangement == null) {
				this.barArrangement = newArrangement;
			}
			else {
				// The contour points are cleared and not copied; ComputeGeometry below builds the
				// geometry again.
				this.barArrangement.AreaContour.Points.Clear();
				this.barArrangement.RefWidth = newArrangement.RefWidth;
				this.barArrangement.RefHeight = newArrangement.RefHeight;
				this.barArrangement.Bars.Clear();
				this.barArrangement.Bars.CopyValuesFrom(newArrangement.Bars);

				// The copied bars must point back to this arrangement and not to newArrangement.
				foreach (BarBase bar in this.barArrangement.Bars) {
					bar.ReconstructReferences(this.barArrangement);
				}
			}
			// Geometry is computed before the dialog update so the dialog shows the new bars.
			this.barArrangement.ComputeGeometry();
			this.FireUpdateDialog(EventArgs.Empty);
		}
	}
}
