// ---------------------------------------------------------------------
// Interface für Export-Menü-Provider
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using System.Windows.Forms;

  using Torvolio.PrilaZo.IO;

  // @interface IExportMenuEntryProvider
  public interface IExportMenuEntryProvider
  {
    /// <summary>
    /// Reports whether the provider's export menu entries have been inserted.
    /// </summary>
    bool InsertDone();			// @fn bool InsertDone();
  }

}
