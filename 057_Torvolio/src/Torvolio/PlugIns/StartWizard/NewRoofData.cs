using System;
using System.Collections.Generic;
using Torvolio.CyGUI.Base;
using ProjectWizard;

namespace Torvolio.PlugIns.StartWizard
{
	/// <summary>
	/// Wizard data of the roof page: the roof type, its pitches (radians) and heights, the story it
	/// stands on, the sections per outline edge, the rafters and the north alignment (degrees).
	/// </summary>
	public class NewRoofData : CyDialogData, ICyWizardPageProvider
	{
		private List<RoofSectionCreases> sectionPropertiesList = new List<RoofSectionCreases>();

		public NewRoofData()
		{
			RoofType = RoofWizardType.Hipped;
			GlobalType = true;
			IsWoodenConstruction = true;
			// the page's own default pitch, hall and attika roofs flatter; the rafters' own default distance
			Pitch = Math.PI / 4;
			HallPitch = Math.PI / 12;
			AttikaRoofPitch = Math.PI / 36;
			RafterDistance = 0.75;
		}

		private NewRoofData(NewRoofData source)
		{
			source.CopyValuesTo(this);
		}

		internal RoofWizardType RoofType { get; set; }

		/// <summary>The roof type is set for the whole roof (not per section by the user).</summary>
		internal bool GlobalType { get; set; }

		/// <summary>A flat roof inside the parapet of the walls.</summary>
		internal bool AttikaRoof { get; set; }

		internal bool IsHallConstruction { get; set; }

		internal bool IsWoodenConstruction { get; set; }

		internal double Pitch { get; set; }

		internal double HallPitch { get; set; }

		internal double AttikaRoofPitch { get; set; }

		/// <summary>The height of the roof's eaves above the story it stands on.</summary>
		internal double Height { get; set; }

		/// <summary>The height of the ridge above the building's base.</summary>
		internal double RidgeHeight { get; set; }

		/// <summary>The shift of the roof structure against the eaves height.</summary>
		internal double RoofOffset { get; set; }

		internal double RafterDistance { get; set; }

		/// <summary>The index of the story the roof stands on.</summary>
		internal int StoryIndex { get; set; }

		/// <summary>The direction of north in degrees (steps of 5).</summary>
		internal int Alignment { get; set; }

		/// <summary>The rotation (radians) of the outline for the preview of the roof.</summary>
		internal double PolyRotation { get; set; }

		/// <summary>The sections of the roof, one per edge of the outline.</summary>
		internal List<RoofSectionCreases> SectionPropertiesList
		{
			get { return this.sectionPropertiesList; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			NewRoofData data = destination as NewRoofData;
			if (data == null || data == this)
				return;
			data.RoofType = RoofType;
			data.GlobalType = GlobalType;
			data.AttikaRoof = AttikaRoof;
			data.IsHallConstruction = IsHallConstruction;
			data.IsWoodenConstruction = IsWoodenConstruction;
			data.Pitch = Pitch;
			data.HallPitch = HallPitch;
			data.AttikaRoofPitch = AttikaRoofPitch;
			data.Height = Height;
			data.RidgeHeight = RidgeHeight;
			data.RoofOffset = RoofOffset;
			data.RafterDistance = RafterDistance;
			data.StoryIndex = StoryIndex;
			data.Alignment = Alignment;
			data.PolyRotation = PolyRotation;
			data.sectionPropertiesList = new List<RoofSectionCreases>(this.sectionPropertiesList);
		}

		public override object Clone()
		{
			return new NewRoofData(this);
		}

		public bool AddWizardPages(CyWizardPageArgs args)
		{
			if (args == null)
				return false;
			NewRoofPage page = new NewRoofPage();
			page.SetDataReference(this);
			args.WizardDialog.AddWizardPage(page);
			return true;
		}
	}
}
