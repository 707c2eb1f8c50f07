/*
 * Position in a sequence: First = 0, Inside = 1, Last = 2.
 */
namespace Torvolio.CaltaRa.Elements
{
    public enum GridPosition
    {
        First,
        Inside,
        Last
    }
}
