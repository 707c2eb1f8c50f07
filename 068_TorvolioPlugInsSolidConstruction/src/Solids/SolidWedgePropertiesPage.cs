namespace Torvolio.PlugIns.SolidConstruction.Solids
{
    using System.Windows.Forms;
    
    using Torvolio.PrilaZo;
    
    using Controls = Torvolio.CyGUI.Controls;
    
    public partial class SolidWedgePropertiesPage : CsgNodeDialogPage
    {

        #region Construction and Destruction

        
        
        #endregion



        #region Properties

        
        
        #endregion
        
        
        #region Methods

        #endregion

        
    }
}
