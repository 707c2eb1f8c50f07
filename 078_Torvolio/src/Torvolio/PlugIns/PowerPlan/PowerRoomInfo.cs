/*
 * Holds the power-plan data for one room: its guid, its drawing objects, its equipment and its
 * placed symbols, plus change flags. The copy constructor also rewires symbol cross-references so
 * they point into the copy.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CaltaRa.Model;
using System;
using System.Collections.Generic;

namespace Torvolio.PlugIns.PowerPlan
{
	public class PowerRoomInfo
	{
		#region Properties

		internal Guid RoomGuid
		{
			get;
			private set;
		}

		internal V2DObjectList Representation
		{
			get;
			private set;
		}

		internal RoomPowerEquipment PowerEquipment
		{
			get;
			private set;
		}

		internal List<PowerSymbol> Symbols
		{
			get;
			set;
		} = new List<PowerSymbol>();

		/// <summary>
		/// True once the room has at least one symbol.
		/// </summary>
		internal bool Create
		{
			get
			{
				return Symbols.Count > 0;
			}
		}

		internal bool Changed
		{
			get;
			set;
		}

		internal bool SymbolRepChanged
		{
			get;
			set;
		}

		public bool PositionChanged
		{
			get;
			set;
		}

		#endregion

		#region Constructors

		public PowerRoomInfo(BRoom room, V2DObjectList representation)
		{
			// The representation must be a V2DObjectCollList, or the cast throws.
			foreach(var v2DObj in (V2DObjectCollList)representation)
				v2DObj.DrawAlwaysNormal = true;

			RoomGuid = room.ObjectGuid;

			// Needs at least one equipment type. The first entry in type 0's room list whose name
			// starts with the room's name is used, so a room called "Kitchen" matches "Kitchen 2".
			var powerEquipment = PowerPlan.equipmentTypes[0].Rooms.Find(a => a.RoomName.StartsWith(room.Props.ObjectName));

			if (powerEquipment != null)
			{
				PowerEquipment = new RoomPowerEquipment(powerEquipment);
			}
			else
			{
				// If nothing matches by name, the room's stored equipment properties are used, and
				// if there are none, a default equipment object is used.
				var rPwProps = room.Properties.GetTypedObject(typeof(RoomPowerEquipmentProperties)) as RoomPowerEquipmentProperties;
				if (rPwProps != null)
				{
					PowerEquipment = new RoomPowerEquipment(rPwProps.PowerEquipment);
				}
				else
				{
					PowerEquipment = new RoomPowerEquipment();
				}
			}

			Representation = representation;
		}

		internal PowerRoomInfo(PowerRoomInfo roomInfo)
		{
			RoomGuid          = roomInfo.RoomGuid;
			PowerEquipment    = new RoomPowerEquipment(roomInfo.PowerEquipment);
			Symbols           = new List<PowerSymbol>();

			// The old and new guid lists are built in the same order, so one index pairs each
			// original symbol with its copy.
			List<Guid> guidsOld = new List<Guid>();
			foreach (PowerSymbol symbol in roomInfo.Symbols)
			{
				guidsOld.Add(symbol.ObjectGuid);
			}

			List<Guid> guidsNew = new List<Guid>();
			foreach (PowerSymbol symbol in roomInfo.Symbols)
			{
				PowerSymbol symbolNew = new PowerSymbol(symbol);
				Symbols.Add(symbolNew);
				guidsNew.Add(symbolNew.ObjectGuid);
			}

			// Changes each OtherSymbols guid to the guid of the matching copy. For example, with
			// symbols A and B where A refers to B, B sits at index 1, so A's copy gets
			// guidsNew[1], the guid of B's copy. Guids that do not belong to this room stay as
			// they are.
			for (int i = 0; i < Symbols.Count; i++)
			{
				PowerSymbol symbol = Symbols[i];
				if (symbol.WallInfo != null && symbol.WallInfo.OtherSymbols.Count > 0)
				{
					for (int j = 0; j < symbol.WallInfo.OtherSymbols.Count; j++)
					{
						Guid otherSymbolGuid = symbol.WallInfo.OtherSymbols[j];
						int  nIndex          = guidsOld.IndexOf(otherSymbolGuid);
						if(nIndex != -1)
						{
							symbol.WallInfo.OtherSymbols[j] = guidsNew[nIndex];
						}
					}
				}
			}

			Changed           = roomInfo.Changed;
			SymbolRepChanged  = roomInfo.SymbolRepChanged;
		}

		#endregion
	}
}
