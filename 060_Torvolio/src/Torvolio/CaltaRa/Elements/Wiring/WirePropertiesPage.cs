/*
 * Dialog page that shows and edits a WireProperties object. On init it fills the wiring-type list
 * from the global wire types and points the line preview at the data's line properties.
 * UpdateDialogData then copies values either into the controls or back into the data.
 */
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CaltaRa.Elements.Wiring
{
	/// <summary>
	/// Summary description for WirePropertiesPage.
	/// </summary>
	public partial class WirePropertiesPage : CyUserDialogPage
	{
		public WirePropertiesPage()
		{
			InitializeComponent();
		}

		#region overrides

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			WireProperties data = Data as WireProperties;
			if (data == null) return;

			foreach (IUniqueObject<string> wireType in BaseWire.GlobalWireTypes)
			{
				cboWiringType.Items.Add(wireType);
			}

			prvLineProps.LineProperties = data.LineProps;
			base.OnInitDialogPage(sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A call made while an update is already running returns None instead of starting
			// another pass.
			if (updatingDialogData) return UpdateDialogDataResult.None;
			WireProperties data = Data as WireProperties;
			if (data == null) return UpdateDialogDataResult.Error;
		    BaseWire wire    = data.Parent as BaseWire;
		    updatingDialogData = true;
			UpdateDialogDataResult result;
			// False copies object to dialog. The length shown comes from the polyline of the
			// parent wire, or is 0 when the data has no wire parent, and it is never written back.
			if (!updateDialogData)
			{
				chkAdjustSourcePos.Checked = data.AutoAdjustSourcePos;
				chkAdjustTargetPos.Checked = data.AutoAdjustTargetPos;
				cboWiringType.SelectedIdentifier = data.WiringType;
				numLength.Value = (wire != null ? wire.Poly.Length : 0.0);
				result = UpdateDialogDataResult.DialogUpdated;
			}
			else
			{
				// copy data from dialog to object
				data.AutoAdjustSourcePos = chkAdjustSourcePos.Checked;
				data.AutoAdjustTargetPos = chkAdjustTargetPos.Checked;
				data.WiringType = cboWiringType.SelectedIdentifier;
				result = UpdateDialogDataResult.Updated;
			}
			updatingDialogData = false;
			return result;
		}

		#endregion
	}

}
