/*
 * Holds small data types for the parts list. These are a serializable guid-and-name pair, a parts
 * list type that adds no fields of its own to BasePartsList, and a roof guid grouped with a list
 * of plant guids. PlantPartsList serializes and copies through its base and is marked with class
 * version 6.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Security.Permissions;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    /// <summary>
    /// Serialized through GetObjectData and the protected constructor under the keys Guid and Name;
    /// the guid is fixed once built, while the name can change.
    /// </summary>
    [Serializable]
    public class PlantListItem: ISerializable
    {
        private readonly Guid _guid;

        private string _name;

        public PlantListItem(Guid guid, string name)
        {
            _guid = guid;
            _name = name;
        }

        protected PlantListItem(
            SerializationInfo info,
            StreamingContext context)
        {
            _name = info.GetString("Name");
            _guid = (Guid) info.GetValue("Guid", typeof(Guid));
        }


        public PlantListItem(
            PlantListItem source)
        {
            _name = source.Name;
            _guid = source.Guid;
        }

        public string Name { get => _name; set => _name = value; }
        public Guid Guid => _guid;

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("Guid", _guid);
            info.AddValue("Name", _name);
        }
    }
    [Serializable]
    [ClassVersion(6)]
    public class PlantPartsList : BasePartsList
    {
        private const int VERSION = 6;

        public PlantPartsList()
        {
        }

        public PlantPartsList(
            PlantPartsList source)
            : base(source)
        {
            // Dispatches to the private overload, which copies nothing beyond what base(source)
            // already did.
            source.CopyValuesTo(this);
        }

        protected PlantPartsList(
            SerializationInfo info,
            StreamingContext context)
            : base(info, context)
        {
        }

        public override void GetObjectData(
            SerializationInfo info,
            StreamingContext context)
        {
            base.GetObjectData(info, context);
        }


        /// <summary>
        /// A null destination throws and copying onto itself returns at once. A destination of
        /// another type reaches the private overload as null.
        /// </summary>
        public override void CopyValuesTo(
            BasePartsList destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }

            CopyValuesTo(destination as PlantPartsList);
        }

        private void CopyValuesTo(PlantPartsList destination)
        {
        }


        public override object Clone()
        {
            return new PlantPartsList(this);
        }
    }
    public class PlantsList
    {
        //id of roof
        private readonly Guid _roofGuid;
        //ids of plants
        private readonly List<Guid> _plantGuids; 

        public PlantsList(Guid roofGuid, Guid plantGuid)
        {
            _roofGuid = roofGuid;
            _plantGuids = new List<Guid> {plantGuid};
        }

        /// <summary>
        /// RoofGuid stays Guid.Empty and the guid list starts empty. PlantGuids returns this list
        /// itself, so callers add plants through it.
        /// </summary>
        public PlantsList()
        {
            _plantGuids = new List<Guid>();
        }

        public List<Guid> PlantGuids => _plantGuids;

        public Guid RoofGuid => _roofGuid;
    }
}
