/*
 * Specializes UniqueObjectComboBox for string items and adds no behavior of its own.
 */
using Torvolio.CyGUI.Controls;

namespace Brivelin.CaltaRa.Elements.Wiring
{
    public class WireComboBox : UniqueObjectComboBox<string>
    {
        public WireComboBox()
        {

        }
    }
}
