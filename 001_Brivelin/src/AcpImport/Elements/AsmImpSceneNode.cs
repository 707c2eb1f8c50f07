/*
 * Models an imported scene hierarchy as nodes that carry a building index, a transformation matrix
 * and a parent link, with GroupObjectData as the node kind that holds an ordered list of child
 * nodes. Copying goes through copy constructors: Clone on a group calls its own copy constructor,
 * which chains to the base one, so each level copies its own fields. IsGroup is answered by a type
 * test rather than a stored flag.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

namespace AcpImport.Elements
{
    internal abstract class IObjectData : ICloneable
    {
        public IObjectData()
        {
            // Starts at -1 until BuildingIndex is set; the copy constructor carries the value over
            // unchanged.
            this.buildingIndex = -1;
            this.transformation = new Matrix4();
            this.parent = null;
        }

        public IObjectData(IObjectData source)
        {
            this.buildingIndex = source.buildingIndex;
            // The matrix field is readonly, so building a new Matrix4 from the source's here is
            // the only point where the copy gets its own instance; the parent link, by contrast,
            // is shared with the source.
            this.transformation = new Matrix4(source.transformation);
            this.parent = source.parent;
        }

        public bool IsGroup
        {
            get
            {
                return ((this as GroupObjectData) != null);
            }
        }

        public int BuildingIndex
        {
            get
            {
                return this.buildingIndex;
            }
            set
            {
                this.buildingIndex = value;
            }
        }

        public Matrix4 Transformation
        {
            get
            {
                return this.transformation;
            }
        }

        public IObjectData Parent
        {
            get
            {
                return this.parent;
            }
            set
            {
                this.parent = value;
            }
        }

        public abstract object Clone();

        private int buildingIndex;
        private readonly Matrix4 transformation;
        private IObjectData parent;
    }

    internal class GroupObjectData : IObjectData
    {
        public GroupObjectData(string groupName)
        {
            this.groupName = groupName;
            this.objects = new List<IObjectData>();
        }

        public GroupObjectData(GroupObjectData source)
            : base(source)
        {
            this.groupName = source.groupName;
            // The new list holds the same child instances as the source, so the copy and the
            // source group share their children.
            this.objects = new List<IObjectData>(source.objects);
        }

        public override object Clone()
        {
            return new GroupObjectData(this);
        }

        public string GroupName
        {
            get
            {
                return this.groupName;
            }
        }

        public List<IObjectData> Objects
        {
            get
            {
                return this.objects;
            }
        }

        private readonly string groupName;
        private readonly List<IObjectData> objects;
    }
}
