/*
 * Edits a PowerSymbolProperties object. LoadProperties stores it, then either hides the catalog
 * selectors for consumers or points them at the symbol and 3D object files. Last, it copies the
 * maximum height and width into the editors. SetDialogControls moves those two values in either
 * direction and reads _ps, so LoadProperties must run first.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;
using System.IO;
using System.Windows.Forms;

namespace Torvolio.PlugIns.PowerPlan
{
  public partial class SymbolPropertiesControl : UserControl
  {
    /// <summary>
    /// Null until LoadProperties assigns it.
    /// </summary>
    PowerSymbolProperties _ps;

    public SymbolPropertiesControl()
    {
      InitializeComponent();
    }

    internal void LoadProperties(PowerSymbolProperties ps, bool isConsumer)
    {
      _ps = ps;

      if (isConsumer)
      {
        catalogSymbol.Visible = false;
        catalogObject.Visible = false;
        lblSymbolFile.Visible = false;
        lblObjectFile.Visible = false;
        // Removes the space the hidden rows used, so 282 becomes 252. Each consumer call shrinks
        // the control by another 30.
        this.Height = this.Height - 30;
      }
      else
      {
        catalogSymbol.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.Symbols_2D;
        catalogSymbol.File = Path.Combine(GlobalConfig.CatalogPath, ps.SymbolFile);

        catalogObject.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.Objects_3D;
        // The 3D object path adds the objectsPath subfolder under the catalog root, which the
        // symbol path does not have.
        catalogObject.File = Path.Combine(GlobalConfig.CatalogPath, PowerPlan.objectsPath, ps.Object3D);
      }

      SetDialogControls(true);
    }

    /// <summary>
    /// With true it copies the values from _ps into the editors; with false it writes the edited
    /// values back.
    /// </summary>
    private void SetDialogControls(bool toView)
    {
      if (!toView)
      {
        _ps.MaxHeight = numSymbolHeight.Value;
        _ps.MaxWidth = numSymbolWidth.Value;
      }
      else
      {
        numSymbolHeight.Value = _ps.MaxHeight;
        numSymbolWidth.Value = _ps.MaxWidth;
      }
    }
  }
}
#pragma warning restore CS1591
