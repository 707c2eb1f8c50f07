namespace FenviVan.MelvaTix.Elements
{
	using System;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyMath;
	using Torvolio.CyCore;
	using Torvolio.CyNcStruct;
	using FenviVan.MelvaTix.Elements.Beams;
	using FenviVan.MelvaTix.Elements.Common;

	/// <summary>
	/// Properties of a bar element as exposed to the WPF interface.
	/// </summary>
	public interface IBarNcBaseProperties
	{
		/// <summary>
		/// der Daten
		/// </summary>
		NcNode Bough { get; set; }
	
		/// <summary>
		/// remove all Flags
		/// </summary>
		void RemoveAllGeometricalFlags();

		/// <summary>
		/// is flag setted
		/// </summary>
		bool IsManuel(ComponentManuelFlags flag);

		/// <summary>
		/// Copies the Property values from another BarNodeBase element.
		/// </summary>
		/// <param name="source">Data, where the values should come from.</param>
		void CopyValuesFrom(CyDialogData source);

		/// <summary>
		/// Gives a copy of the property set.
		/// </summary>
		object Clone();

		/// <summary>
		/// Moves the zero point of the beam, when necessary.
		/// </summary>
		Vector3 GetCrosssectionCenterMovement(int refPoint);

		/// <summary>
		/// Parameter der Timber-Interface-Eigenschaften
		/// </summary>
		bool GetCrosssectionInfo(out int refPoint, out Matrix34 localAxisMatrix);


		/// <summary>
		/// True when the beam axis is curved rather than straight.
		/// </summary>
		bool WithCurvedAxis { get; }

		/// <summary>
		/// Foot length of the roof
		/// </summary>
		double Length
		{			
			get; set;
		}

		/// <summary>
		/// Cross-section width of the beam
		/// </summary>
		double Width
		{			
			get; set;
		}

		/// <summary>
		/// Cross-section height of the beam
		/// </summary>
		double Height
		{			
			get; set;
		}

		/// <summary>
		/// Freely selectable name.
		/// </summary>
		string Name
		{			
			get; set; 
		}
	}
}
