/*
 * Lists the system colors from ColorRegistry, filled at construction.
 */
namespace ColorLists
{
  internal class SystemColorsListBox : Torvolio.CyGUI.Controls.ColorSelection.ColorsListBox
  {
    public SystemColorsListBox()
    {
      this.Items.AddRange(ColorRegistry.GetSystemColors());
    }
  }
}
