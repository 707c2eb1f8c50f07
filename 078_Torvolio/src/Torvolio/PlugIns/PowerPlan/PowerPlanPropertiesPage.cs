/*
 * A property page whose controls all come from InitializeComponent.
 */
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.PowerPlan
{
	public partial class PowerPlanPropertiesPage : CyDialogPage
	{
        public PowerPlanPropertiesPage()
		{
			InitializeComponent();
		}
	}
}
