using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// Diese Schnittstelle enthält Methoden um Lattungen, Pfetten und Traversenabmessungen bei Anordnungen zu bestimmen.
    /// </summary>
    public interface IRoofCreaseInterface
    {
        /// <summary>
        /// Liefert die Abmessungen der Axen unter Berücksichtigung der Dachfensterausschnitte.
        /// </summary>
        Line3List GetFasteningLines(eRoofCreaseAxisType axisType);
        /// <summary>
        /// Returns the wind zone name at a 2D position on the crease.
        /// </summary>
        string GetWindZoneUnderPos(Vector2 pos);
    }
}
