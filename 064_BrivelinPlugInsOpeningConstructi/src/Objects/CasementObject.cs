using System;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI.Base;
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
		static readonly LineProperties lineCasement = new LineProperties(LineStyle.Solid, 0.02f, Color.Black);
		static readonly LineProperties lineFilling = new LineProperties(LineStyle.Solid, 0.01f, Color.SteelBlue);

		public CasementObject(Torvolio.CyCore.Document document, Casement casement)
			: base(document, BViewConstruction.casementDrawingPriority, casement, new CasementProperties(casement))
		{
		}

		/// <summary>
		///		A new casement placed by the casement tool: the properties are cloned, so the tool's own
		///		properties stay apart from the placed casement.
		/// </summary>
		internal CasementObject(Torvolio.CyCore.Document document, CasementProperties objectProp)
			: base(document, BViewConstruction.casementDrawingPriority, null, (CasementProperties)((CyDialogData)objectProp).Clone())
		{
		}

		public CasementObject(CasementObject source) : base(source)
		{
		}

		protected CasementObject(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		protected override string TypeNameKey
		{
			get { return "strCasementObject"; }
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			Casement theCasement = this.Casement;
			if (theCasement == null || theCasement.Shape == null || theCasement.Shape.IsEmpty)
				return;
			viewMan.InsertPoly2(this, theCasement.Shape.Contour, lineCasement, FillProperties.Default,
				V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
			if (theCasement.Filling != null && theCasement.Filling.Shape != null && !theCasement.Filling.Shape.IsEmpty)
				viewMan.InsertPoly2(this, theCasement.Filling.Shape.Contour, lineFilling, FillProperties.Default,
					V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
		}

		public override object CloneUndo()
		{
			return new CasementObject(this);
		}

		public Casement CasementReference
		{
			get { return this.reference; }
			set { this.reference = value; }
		}

		public Casement Casement
		{
			get { return this.Part; }
		}
	}
}
