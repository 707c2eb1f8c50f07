/*
 * Models an apartment as a node that only groups rooms, so every direct move, rotate, mirror and
 * transform is ignored and IsMutableBy reports false. Its rooms live in ApartmentProperties; for
 * serialization they are written as a list of room GUIDs under "RoomGuids" and turned back into
 * room objects in OnReconstructReferences once the document can resolve GUIDs. After construction
 * and after applied data, each member room gets a back-reference to this apartment in its own
 * properties.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using System;
using System.Runtime.Serialization;

namespace Torvolio.CaltaRa.Model
{
    /// <summary>
    /// Represents small or big apartment. In German "Wohneinheit"
    /// </summary>
    /// 
    [Serializable]
    public class BApartment : AECModelNode
    {
        private GuidCollList roomGuids;

        public BApartment(Document doc, ApartmentProperties props, IAECModelNode parentNode)
            : base(doc, parentNode)
        {
            // tu is called only when the name is null or empty.
            if (props.ObjectName == null || props.ObjectName.Length == 0) props.tu();
            objectProps.Add((BaseProperties)props);
            // Needs the properties added first, because AssignApartmentToRooms reads the rooms
            // through Props.
            AssignApartmentToRooms();
        }

        /// <summary>
        /// Used by CloneUndo and Clone; it leaves roomGuids unset.
        /// </summary>
        public BApartment(BApartment source)
            : base(source)
        {
        }
        protected BApartment(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Holds only GUIDs here; rooms cannot be looked up until OnReconstructReferences runs.
            roomGuids =  (GuidCollList)info.GetValue("RoomGuids", typeof(GuidCollList));
        }

        public override bool IsMutableBy(Modifications modification)
        {
            // Wohneinheiten sind nicht direkt veränderbar
            return false;
        }

        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // Wohneinheiten werden durch Raume verändert
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // Wohneinheiten werden durch Raume verändert
        }

        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            // Wohneinheiten werden durch Raume verändert
        }

        public override void Mirror(Plane plane, bool createUndoEntry)
        {
            // Wohneinheiten werden durch Raume verändert
        }

        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            // Wohneinheiten werden durch Raume verändert
        }

        public override object CloneUndo() => (object)new BApartment(this);

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
            // Creates an empty list so the GUIDs below always have a target.
            if (Props.Rooms == null) Props.Rooms = new Torvolio.CaltaRa.Collections.RoomList();
            var it = roomGuids.GetEnumerator();
            while (it.MoveNext())
            {
                var baseObject = (Document.FindBaseObjectByGuid((System.Guid)it.Current) as BaseObject);
                // GUIDs that resolve to nothing or to a non-room are skipped, and a room already
                // in the list is not added twice.
                if (baseObject is BRoom && !Props.Rooms.Contains(baseObject as BRoom)) Props.Rooms.Add(baseObject as BRoom);
            }
        }

        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.Singular:
                    return ResourceHelper.GetString("strApartmentSingular");
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strApartmentPlural");
                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strApartmentGenitive");
                default:
                    return base.GetTypeName(nameCase);
            }
        }

        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
            AssignApartmentToRooms();
        }


        /// <summary>
        /// Takes the level of the first room in the list, or 0 when there are no rooms or no
        /// properties.
        /// </summary>
        public override double Level
        {
            get
            {
                ApartmentProperties props = Props;
                if (props != null && props.Rooms != null && props.Rooms.Count > 0)
                {
                    return props.Rooms[0].Level;
                }
                return 0;
            }
        }

        // serialization ==================================================
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // The list is rebuilt from Props.Rooms on each save, so it always mirrors the current
            // membership rather than the state at load time.
            if (roomGuids == null)
                roomGuids = new GuidCollList();
            else
                roomGuids.Clear();
            foreach (BRoom room in Props.Rooms)
                roomGuids.Add(room.ObjectGuid);
            info.AddValue("RoomGuids", roomGuids);
        }
        // serialization ==================================================

        public override object Clone()
        {
            // Unlike CloneUndo, the copy gets a fresh GUID so it can exist beside the source as a
            // separate object.
            BApartment newString = new BApartment(this) { objectGuid = Guid.NewGuid() };
            return (object)newString;
        }

        #region Hilfsfunktionen
        /// <summary>
        /// Points each member room at this apartment; rooms removed from the list keep whatever
        /// apartment reference they already had.
        /// </summary>
        private void AssignApartmentToRooms()
        {
            for (int index = 0; index < Props.Rooms.Count; ++index)
                Props.Rooms[index].Props.Apartment = this;
        }
        #endregion

        // region Properties

        public ApartmentProperties Props
        {
            get
            {
                // Returns null when no ApartmentProperties object is stored in objectProps.
                return (objectProps.GetTypedObject(typeof(ApartmentProperties)) as ApartmentProperties);
            }
        }
    }
}
