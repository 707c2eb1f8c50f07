using System.Collections.Generic;
using Torvolio.CyMath;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Enums;

namespace Brivelin.PlugIns.SurfaceEditor.GridElements.Plants
{
    /// <summary>
    /// An item of the facade mounting configuration, found by its identifier (the option's item name).
    /// </summary>
    public class MountingSystemItem
    {
        public MountingSystemItem(string identifier)
        {
            Identifier = identifier;
        }

        public string Identifier { get; }

        public string Name { get; set; }
    }

    /// <summary>
    /// A mounting profile of the configuration's "Mounting/Profiles" list: its product id, the item
    /// file of its shape, its offset and direction.
    /// </summary>
    public class MountingProfileItem : MountingSystemItem
    {
        public MountingProfileItem(string productId)
            : base(productId)
        {
        }

        public string ItemFile { get; set; }

        public Vector3 Offset { get; set; }

        public MountingDirection MountingDirection { get; set; }
    }

    /// <summary>
    /// A mounting system of the configuration's "Mounting/Systems" list with its single, horizontal
    /// and vertical profiles.
    /// </summary>
    public class BaseMountingSystem : MountingSystemItem
    {
        public BaseMountingSystem(string identifier)
            : base(identifier)
        {
        }

        public List<MountingProfileItem> SingleProfiles { get; } = new List<MountingProfileItem>();

        public List<MountingProfileItem> ProfilesH { get; } = new List<MountingProfileItem>();

        public List<MountingProfileItem> ProfilesV { get; } = new List<MountingProfileItem>();
    }
}
