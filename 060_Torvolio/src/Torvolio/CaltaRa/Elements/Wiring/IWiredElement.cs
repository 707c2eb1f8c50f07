/*
 * Contract for AEC elements that keep lists of wires and of linked wired elements, and that can be
 * cloned and compared.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Wiring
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
		/// <summary>
		/// The overloads name the wire either by its Guid or as an old and a new wire object.
		/// </summary>
		void UpdateWireReference(Guid wireGuid);
		void UpdateWireReference(BaseWire oldWireRef, BaseWire newWireRef);
	}
}
