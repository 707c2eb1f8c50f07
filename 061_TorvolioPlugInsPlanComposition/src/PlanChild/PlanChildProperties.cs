using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.PlanComposition.PlanChild {
	/// <summary>
	/// This class represents the properties of an object of the CyPlan project.
	/// It will be connected to the view UI by the use of the base class methods.
	/// </summary>
	[Serializable]
	public class PlanChildProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider {

		/// <summary>
		/// Point 1 of the surrounding rectangle.
		/// </summary>
		protected Vector3 p1;

		/// <summary>
		/// Point 2 of the surrounding rectangle.
		/// </summary>
		protected Vector3 p2;

		/// <summary>
		/// Initializes a new instance of the PlanChildProperties class.
		/// </summary>
		public PlanChildProperties() :
			base(typeof(BPlanChild), 0) {
			// LineProps is created here and in the copy constructor, so both construction paths
			// give a non-null instance.
			lineProps = new LineProperties();
		} // PlanChildProperties

		/// <summary>
		/// Initializes a new instance of the PlanChildProperties class.
		/// </summary>
		/// <param name="source">Source of cloning.</param>
		public PlanChildProperties(PlanChildProperties source) :
			base(source) {
			// The copy gets its own points, LineProperties object and name string, so none
			// is shared with the source.
			p1 = source.p1 == null ? null : new Vector3(source.p1);
			p2 = source.p2 == null ? null : new Vector3(source.p2);
			lineProps = new LineProperties(source.lineProps);
			showFrame = source.showFrame;
			name = string.Copy(source.name);
		} // PlanChildProperties

		/// <summary>
		/// Initializes a new instance of the PlanChildProperties class.
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected PlanChildProperties(SerializationInfo info, StreamingContext context) :
			base(info, context) {
			// The keys must match those written in GetObjectData. The name is stored under
			// "PlanChildName".
			p1 = (Vector3)info.GetValue("P1", typeof(Vector3));
			p2 = (Vector3)info.GetValue("P2", typeof(Vector3));
			lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			showFrame = (bool)info.GetValue("ShowFrame", typeof(bool));
			name = (string)info.GetValue("PlanChildName", typeof(string));
		} // PlanChildProperties

		/// <summary>
		/// Get object data for serialization.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info, context);

			info.AddValue("P1", p1, typeof(Vector3));
			info.AddValue("P2", p2, typeof(Vector3));
			info.AddValue("PlanChildName", name, typeof(string));
			info.AddValue("LineProps", lineProps);
			info.AddValue("ShowFrame", showFrame);
		} // GetObjectData

		/// <summary>
		/// Gets or sets point 1 of the surrounding rectangle.
		/// </summary>
		public Vector3 P1 {
			get {
				return p1;
			}
			set {
				// A null value leaves the stored point unchanged.
				if (value != null) {
					p1 = value;
				}
			}
		} // P1

		/// <summary>
		/// Gets or sets point 2 of the surrounding rectangle.
		/// </summary>
		public Vector3 P2 {
			get {
				return p2;
			}
			set {
				if (value != null) {
					p2 = value;
				}
			}
		} // P2

		LineProperties lineProps;

		/// <summary>
		/// Gets the LineProperties
		/// </summary>
		public LineProperties LineProps {
			get {
				return lineProps;
			}
		} // LineProps.

		/// <summary>
		/// ShowFrame and PlanChildName are declared new. A caller holding a base-type reference
		/// reaches the base members, not these fields.
		/// </summary>
		bool showFrame;

		/// <summary>
		/// Gets or sets the value indicating whether the frame shall be drawn or not.
		/// </summary>
		new public bool ShowFrame {
			get {
				return showFrame;
			}
			set {
				showFrame = value;
			}
		} // ShowFrame

		string name = "";

		/// <summary>
		/// Gets or sets the PlanChild Name.
		/// </summary>
		new public string PlanChildName {
			get {
				return name;
			}
			set {
				// A null name is ignored, so the setter never stores null.
				if (value != null) {
					name = value;
				}
			}
		} //PlanChildName

		/// <summary>
		/// Copies the values from this CyDialogData instance to another CyDialogData instance.
		/// </summary>
		/// <param name="destination">Destination to copy the data to. Must not be null.</param>
		public override void CopyValuesTo(CyDialogData destination) {
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this) {
				return;
			}

			PlanChildProperties castedDestination = destination as PlanChildProperties;
			// A destination of any other type is rejected with an exception instead of being
			// partly filled.
			if (castedDestination == null) {
				throw new BaseArgumentException(
					"Parameter has not type 'PlanChildProperties'.", "destination");
			}

			castedDestination.showFrame = this.showFrame;
			// Values go into the destination's existing LineProperties instance. The reference is
			// not reassigned, so the destination keeps its own object.
			this.lineProps.CopyValuesTo(castedDestination.lineProps);
			castedDestination.name = string.Copy(this.name);
		} // CopyValuesTo

		/// <summary>
		/// Adds the public pages of this dialog.
		/// </summary>
		/// <param name="args">Info for the pages.</param>
		/// <returns>True in any case.</returns>
		public bool AddDialogPages(CyDialogPageArgs args) {
			if (args == null) {
				// False is returned only when args is null.
				return false;
			}

			PlanChildPropertiesPage page = new PlanChildPropertiesPage();
			page.SetDataReference(this);
			page.ListImage = ResourceHelper.LoadBitmap("imgPlanChildProperties32");
			page.TreeImage = ResourceHelper.LoadBitmap("imgPlanChildProperties16");

			// The page goes under the parent node when one is given, otherwise at the top level of
			// the container.
			if (args.ParentPageNode != null) {
				args.ParentPageNode.PageNodes.Add(page);
			}
			else {
				args.PageContainer.PageNodes.Add(page);
			}

			return true;
		} // AddDialogPages

		/// <summary>
		/// Reads additional defaults.
		/// </summary>
		/// <param name="eventArgs">Info.</param>
		/// <returns>True if successful; otherwise false.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
			// eventArgs must not be null. Nothing is read; the result only reports whether a
			// category exists.
			CyConfigCategory cat = eventArgs.ConfigCategory;
			if (cat == null) {
				return false;
			}

			return true;
		} // ReadDefaults

		/// <summary>
		/// Save defaults.
		/// </summary>
		/// <param name="eventArgs">Info.</param>
		/// <returns>True if successful; otherwise false.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory cat = eventArgs.ConfigCategory;
			// Without a category nothing is persisted. Otherwise the result is that of
			// PersistChanges.
			if (cat == null) {
				return false;
			}

			// Persist changes!!!
			return cat.Configuration.PersistChanges();
		} // WriteDefaults

		/// <summary>
		/// Clone this object.
		/// </summary>
		/// <returns>A deep copy of this object.</returns>
		public override object Clone() {
			// The deep copy is performed by the copy constructor.
			return new PlanChildProperties(this);
		} // Clone
	} // PlanChildProperties
} // Torvolio.PlugIns.PlanComposition.PlanChild
