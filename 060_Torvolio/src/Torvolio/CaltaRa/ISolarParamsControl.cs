/*
 * Contract for a control that edits solar reimbursement parameters: it exposes its WinForms
 * control, is initialized from a SolarReimbursementData, copies data to or from it according to a
 * direction flag, and raises SolarReimbursementChanged on relevant edits.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;

namespace Torvolio.CaltaRa
{
	
	/// <summary>
	/// Dieses Interface stellt die Funktionalität eines Solar-Parameter-Einstell-Controls zur Verfügung
	/// </summary>
	public interface ISolarParamsControl
	{
		System.Windows.Forms.Control TheControl { get; }
		CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData, SolarReimbursementData solarReimbursementData);

		[Description("Occurs on any changes inside the params control that have an impact on the solar reimbursement.")]
		event EventHandler SolarReimbursementChanged;

		void OnInitDialog(SolarReimbursementData solarReimbursementData);
	}

}
