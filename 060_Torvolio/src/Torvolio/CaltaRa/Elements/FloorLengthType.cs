/*
 * A single floor length kind, Outline, which is also the default value 0.
 */
namespace Torvolio.CaltaRa.Elements
{
    public enum FloorLengthType
    {
        Outline,
    }
}
