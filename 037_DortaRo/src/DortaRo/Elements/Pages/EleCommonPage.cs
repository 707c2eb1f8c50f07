/*
 * Builds the common element page's controls through InitializeComponent when constructed.
 */
using Torvolio.CyGUI.Base;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Common;

using FenviVan.MelvaTix.Elements;

namespace DortaRo.Elements.Pages
{
  public partial class EleCommonPage: CyUserDialogPage
  {
    public EleCommonPage()
    {
      InitializeComponent();
    }
  }
}
