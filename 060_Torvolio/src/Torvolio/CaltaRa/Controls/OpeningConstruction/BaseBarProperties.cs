/*
 * Holds a private copy of a bar for the property dialog, so edits made through its page land on
 * the copy and not on the bar it was built from. BarEditPlugin adds one of these and, when data is
 * applied, copies the copy's start and end positions and fix flags back to its own bar. Instances
 * can be cloned, copied into one another and serialized under the key "bar", and each one
 * contributes a single property page bound to itself.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Materials;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
	/// <summary>
	/// Represents the bar of an opening.
	/// </summary>
	[Serializable]
	public class BaseBarProperties : AECProperties, ICyDialogPageProvider
	{
		private readonly Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase bar;

		public BaseBarProperties(Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase bar
			)
			: base(typeof(BarEditPlugin), 0)
		{
			// Cloned rather than referenced, so changes stay on the copy until something copies
			// them back.
			this.bar = (Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase)bar.Clone();
		}

		public BaseBarProperties (BaseBarProperties source) : base (source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			this.bar = (Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase)source.bar.Clone();
		}

		protected BaseBarProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// The key must match the one written in GetObjectData.
			this.bar = (Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase)info.GetValue("bar", typeof(Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase));
		}

		public override void CopyValuesTo (CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");

			// Copying an instance onto itself changes nothing, so the method returns before doing
			// any work.
			if ((object)destination == (object)this)
				return;

			BaseBarProperties destProps = (BaseBarProperties)destination;

			if (destProps == null)
				throw new BaseArgumentException("Parameter has not type 'BaseBarProperties'.", "destination");

			base.CopyValuesTo (destination);

			// Values are copied into the destination's existing bar object, which keeps its
			// identity.
			this.bar.CopyValuesTo (destProps.bar);
		}

		#region ICyDialogPageProvider

		/// <summary>
		/// Call back to allow external creating of dialog pages
		/// </summary>
		/// <returns>true if pages has been created.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			BaseBarPropertiesPage page;

			page = new BaseBarPropertiesPage();
			page.SetDataReference(this);
			page.TreeImage = ResourceHelper.LoadBitmap("imgBarProperties16");
			page.ListImage = ResourceHelper.LoadBitmap("imgBarProperties32");

			// The page goes under the given parent node when there is one, otherwise at the top
			// level of the container; true is returned in both cases.
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);

			return true;
		}

		/// <summary>
		/// Clones this instance.
		/// </summary>
		public override object Clone()
		{
			return new BaseBarProperties(this);
		}

		public override void GetObjectData (SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData (info, context);

			info.AddValue("bar", bar);
		}
		#endregion ICyDialogPageProvider

		/// <summary>
		/// Gets the bar.
		/// </summary>
		/// <value>The bar.</value>
		public Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase Bar
		{
			get{ return this.bar; }
		}
	}
}
