/*
 * Saves layers and rooms as GUID lists and turns them back into objects after loading.
 * GetObjectData writes the GUIDs of the present layers and rooms, the layer GUIDs that could not
 * be resolved at load, the current layer and room, and the used room numbers.
 * OnReconstructReferences looks the GUIDs up in the document, remembers missing layers, and picks
 * the current layer and room. Fixes for a missing parent or missing layers are left to handlers
 * that run when rebuilding finishes.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;

namespace Torvolio.CaltaRa.Model
{
    partial class BStory
    {
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            if (this.parent == null)
            {
                this.objectFoil.ReconstructedReferences += OnFoilReconstructedReferences;
            }

            if (this.foils == null)
            {
                this.foils = new BGroup(Document);
            }

            // The missing list is rebuilt on each reconstruction, so a layer found this time is no
            // longer carried as missing.
            if (this.missingFoilGuids != null)
            {
                this.missingFoilGuids.Clear();
            }

            foreach (Guid guid in this.foilGuids)
            {
                BaseObject baseObject = Document.FindBaseObjectByGuid(guid) as BaseObject;

                if (baseObject != null)
                {
                    if (baseObject as BFoil != null && !this.foils.BaseObjectList.Contains(baseObject))
                    {
                        this.foils.BaseObjectList.Add(baseObject);
                    }
                }
                else
                {
                    if (this.missingFoilGuids == null)
                    {
                        this.missingFoilGuids = new GuidCollList();
                    }
                    this.missingFoilGuids.Add(guid);
                }
            }

            // With no layer found, a default layer is created once the document has finished
            // rebuilding references.
            if (this.foils.BaseObjectList.Count == 0)
            {
                this.objectDocument.ReconstructedReferences += OnDocumentReconstructedReferences;
            }
            else if (this.currentFoilGuid == Guid.Empty)
            {
                this.currentFoil = (BFoil)this.foils.BaseObjectList[0];
            }
            else
            {
                foreach (BaseObject bo in this.foils.BaseObjectList)
                {
                    if (bo as BFoil != null && bo.ObjectGuid == this.currentFoilGuid)
                    {
                        this.currentFoil = bo as BFoil;
                        break;
                    }
                }
            }

            if (this.rooms == null)
            {
                this.rooms = new RoomList();
            }

            foreach (Guid guid in this.roomGuids)
            {
                BaseObject baseObject = Document.FindBaseObjectByGuid(guid) as BaseObject;
                BRoom room = baseObject as BRoom;

                if (room != null)
                {
                    if (this.rooms.Contains(room) == false)
                    {
                        this.rooms.Add(room);
                    }
                }
            }

            foreach (BRoom room in this.rooms)
            {
                if (room.ObjectGuid == this.currentRoomGuid)
                {
                    this.currentRoom = room;
                    break;
                }
            }
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            this.ObjectVersion = 10;
            base.GetObjectData(info, context);

            if (this.foilGuids == null)
            {
                this.foilGuids = new GuidCollList();
            }
            else
            {
                this.foilGuids.Clear();
            }

            foreach (BaseObject baseObject in this.foils.BaseObjectList)
            {
                if (baseObject is BFoil)
                {
                    this.foilGuids.Add(baseObject.ObjectGuid);
                }
            }

            // Unresolved layer GUIDs are appended, so a save keeps layers that were missing at
            // load.
            if (this.missingFoilGuids != null)
            {
                this.foilGuids.AddRange(this.missingFoilGuids);
            }

            info.AddValue("FoilGuids", this.foilGuids);
            info.AddValue("CurrentFoil", this.currentFoil != null ? this.currentFoil.ObjectGuid : Guid.Empty);

            if (this.roomGuids == null)
            {
                this.roomGuids = new GuidCollList();
            }

            this.roomGuids.Clear();

            foreach (BRoom room in this.rooms)
            {
                this.roomGuids.Add(room.ObjectGuid);
            }

            info.AddValue("RoomGuids", this.roomGuids);
            info.AddValue("CurrentRoom", this.currentRoom != null ? this.currentRoom.ObjectGuid : Guid.Empty);
            info.AddValue("RoomNumbers", this.roomNumbers);
        }
    }
}
