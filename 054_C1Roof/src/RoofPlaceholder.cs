/*
 * An empty class whose only constructor does nothing.
 */
namespace C1Roof
{
    public class RoofPlaceholder
    {
        //// Konstruktoren
        public RoofPlaceholder()
        {
            return;
        }
    }
}
