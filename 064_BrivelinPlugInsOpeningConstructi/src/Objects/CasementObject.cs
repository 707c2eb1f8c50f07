/*
 * Draws one casement of a construction: its contour in black, then its filling's contour in
 * thinner steel blue, both unfilled. The drawn casement is the copy held in the object's
 * properties, while CasementReference points at the construction's own casement, which receives
 * edits on apply. Built from a casement, the properties copy it and the reference is set; built
 * from tool properties, those are cloned and the reference stays null. Copies share the reference,
 * and a deserialized object has none until it is set.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI.Drawing;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		A casement (sash) of a construction in its view: draws the casement's contour and that of
	///		its filling; its bars are drawn by their own <see cref="ElementObject"/>s.
	/// </summary>
	[Serializable]
	public class CasementObject : ConstructionPartObject<Casement, CasementProperties>
	{
		/// <summary>
		/// The filling line is half the casement's width (0.01 against 0.02) and in another colour,
		/// so the two contours can be told apart.
		/// </summary>
		static readonly LineProperties lineCasement = new LineProperties(LineStyle.Solid, 0.02f, Color.Black);
		static readonly LineProperties lineFilling = new LineProperties(LineStyle.Solid, 0.01f, Color.SteelBlue);

		public CasementObject(Torvolio.CyCore.Document document, Casement casement)
			: base(document, BViewConstruction.casementDrawingPriority, casement, new CasementProperties(casement))
		{
		}

		/// <summary>
		/// Placed by a tool, the object has no reference yet, so applied edits reach no casement
		/// until CasementReference is set.
		/// </summary>
		internal CasementObject(Torvolio.CyCore.Document document, CasementProperties toolProps)
			: base(document, BViewConstruction.casementDrawingPriority, toolProps)
		{
		}

		public CasementObject(CasementObject source) : base(source)
		{
		}

		protected CasementObject(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			Casement theCasement = this.Casement;
			// Nothing is drawn without a casement copy or a non-empty shape; the filling is
			// checked on its own, so a casement without a filling still draws its contour.
			if (theCasement == null || theCasement.Shape == null || theCasement.Shape.IsEmpty)
				return;
			InsertContour(viewMan, theCasement.Shape.Contour, lineCasement);
			if (theCasement.Filling != null && theCasement.Filling.Shape != null && !theCasement.Filling.Shape.IsEmpty)
				InsertContour(viewMan, theCasement.Filling.Shape.Contour, lineFilling);
		}

		/// <summary>
		/// The construction's own casement, which OnAppliedData copies edited values into, unlike
		/// Casement, which is the drawn copy.
		/// </summary>
		public Casement CasementReference { get => this.reference; set => this.reference = value; }

		public Casement Casement => this.Part;
	}
}
