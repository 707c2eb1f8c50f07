/*
 * Defines a sub-foil that keeps its name in a FoilSubShellProperties entry of objectProps and
 * copies that name into groupName whenever data is applied. The two creating constructors add that
 * entry; the copy and deserialization constructors add none themselves.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa
{
    [Serializable]
    public class BFoilSubShell : BSubFoil
    {
        public BFoilSubShell(Document doc, string name, WorkingPlane workingPlane)
            : base(doc, name, workingPlane, true)
        {
            // Both creating constructors add the entry that Props and Name later read.
            FoilSubShellProperties props = new FoilSubShellProperties();
            props.ObjectName = name;

            objectProps.Add(props);
        }

        public BFoilSubShell(Document doc, string name, WorkingPlane workingPlane, bool selectable)
            : base(doc, name, workingPlane, selectable)
        {
            FoilSubShellProperties props = new FoilSubShellProperties();
            props.ObjectName = name;

            objectProps.Add(props);
        }

        public BFoilSubShell(BFoilSubShell source)
            : base(source)
        {
        }

        protected BFoilSubShell(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {

        }

        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            // Base data is applied first, then groupName is taken from the properties; with no
            // properties entry, groupName keeps its value.
            base.OnAppliedData(eventArgs);

            FoilSubShellProperties props = Props;
            if (props != null)
            {
                groupName = props.ObjectName;
            }
        }

        #region ICloneable Members

        public override object CloneUndo()
        {
            return new BFoilSubShell(this);
        }

        #endregion

        #region ISerializable Members

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        #endregion

        public FoilSubShellProperties Props
        {
            get
            {
                // Returns null when objectProps holds no FoilSubShellProperties.
                return objectProps.GetTypedObject(typeof(FoilSubShellProperties)) as FoilSubShellProperties;
            }
        }

        /// <summary>
        /// Reads and writes go through Props, so they need the properties entry to exist; the
        /// setter also updates the base name so both stay equal.
        /// </summary>
        public override string Name
        {
            get
            {
                return Props.ObjectName;
            }
            set
            {
                Props.ObjectName = value;
                base.Name = value;
            }
        }

        #region ICloneable Members

        public override object Clone()
        {
            BFoilSubShell clone = new BFoilSubShell(this);
            // Only Clone assigns a new object GUID; CloneUndo keeps the copied one.
            clone.objectGuid = Guid.NewGuid();

            return clone;
        }

        #endregion

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
        }
    }
}
