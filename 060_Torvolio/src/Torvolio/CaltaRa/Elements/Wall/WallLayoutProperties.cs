/*
 * Wall layout properties on top of the shared base layout properties, bound to the BaseWall
 * element type. Construction, copying and serialization all pass straight through to the base
 * class. Clone goes through the copy constructor. Dialog page setup only raises the adding and
 * added events, so any pages come from event handlers.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	using System;
	using System.Runtime.Serialization;
	using Torvolio.CaltaRa.Elements.Layer;
	using Torvolio.CyGUI.Base;

	/// <summary>
	/// Layout properties of walls.
	/// </summary>
	[Serializable]
	public class WallLayoutProperties : BaseLayoutProperties
	{
		/// <summary>
		/// Passing typeof(BaseWall) to the base ties these properties to walls; the subtype and the
		/// default-materials flag are handled entirely by the base.
		/// </summary>
		public WallLayoutProperties(
			int subType,
			bool createDefaultMaterials)

			:
			base(typeof(BaseWall), subType, createDefaultMaterials)
		{
		}

		public WallLayoutProperties(
			WallLayoutProperties source)

			:
			base(source)
		{
		}

		/// <summary>
		/// Custom property serialization constructor.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" />.</param>
		/// <param name="context">The <see cref="StreamingContext" />.</param>
		protected WallLayoutProperties(
			SerializationInfo info,
			StreamingContext context)

			:
			base(info, context)
		{
		}

		public override bool AddDialogPages(
			CyDialogPageArgs args)
		{
			// Both events get the same args object, so handlers of the added event see whatever
			// pages the adding handlers put in. Nothing is added here, and the result is always
			// true.
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventArgs);
			FireAddedDialogPages(eventArgs);
			return true;
		}

		public override object Clone()
		{
			return new WallLayoutProperties(this);
		}

		public override void GetObjectData(
			SerializationInfo info,
			StreamingContext context)
		{
			base.GetObjectData(info, context);
		}
	} // Torvolio.CyAEC.Elements.Wall.WallLayoutProperties
} // Torvolio.CyAEC.Elements.Wall
