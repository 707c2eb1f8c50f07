/*
 * Contract for elements joined by wires. Each element exposes its wires and its linked wired
 * elements, and can compute a wire position toward a target point. Adding and removing a link each
 * take a reference flag; adding also returns an int. Wire references can be refreshed by Guid or
 * swapped from an old wire to a new one. WirePosType names five attachment positions.
 */
using Brivelin.CyCore;
using Brivelin.CyMath;
using System;
using System.Collections.Generic;

namespace Brivelin.CyAEC.Elements.Wiring
{
    public interface IWiredElement : IAECElement, IBaseObject, ICloneable, IComparable
    {
        List<BaseWire> Wires { get; }

        List<WiredElement> WiredElements { get; }

        int AddWiredElement(IWiredElement wiredElement, bool addReference);

        void RemoveWiredElement(IWiredElement wiredElement, bool removeReference);

        void RemoveWiredElements();

        Vector3 GetWirePos(Vector3 targetPos);

        void UpdateWiring(IWiredElement wiredElement);

        void UpdateWireReference(Guid wireGuid);

        void UpdateWireReference(BaseWire oldWireRef, BaseWire newWireRef);
    }

    public enum WirePosType
    {
        Center,
        Left,
        Top,
        Right,
        Bottom
    }
}
