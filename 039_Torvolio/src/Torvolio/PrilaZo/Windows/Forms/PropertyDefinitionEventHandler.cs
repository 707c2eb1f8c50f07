/*
 * Delegate for property definition events, which receives a sender and
 * PropertyDefinitionEventArgs.
 */
namespace Torvolio.PrilaZo.Windows.Forms {
    public delegate void PropertyDefinitionEventHandler(object sender, PropertyDefinitionEventArgs e);
}
