/*
 * Callback signature that receives a ThicknessChangedEventArgs and returns nothing.
 */
namespace Torvolio.CaltaRa.Elements.Layer
{
    public delegate void ThicknessChangedFunc(ThicknessChangedEventArgs e);
}
