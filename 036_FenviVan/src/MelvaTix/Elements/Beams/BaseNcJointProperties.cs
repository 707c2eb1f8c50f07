using System;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Elements;

using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Xml.Serialization;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Beams
{
    /// <summary>
    /// JointProperties contains data for constructing a Joint.
    /// </summary>
    [Serializable()]
    public abstract class BaseNcJointProperties : ComponentBaseProperties, ICyDialogDefaultsProvider, ICloneable, ISerializable
    {
        /// <summary>
        /// Joint node.
        /// </summary>
        protected NcNode mNode;

        /// <summary>
        /// 
        /// </summary>
        /// <param name="baseObjectType"></param>
        /// <param name="subType"></param>
        /// <param name="createDefaultMaterials"></param>
        public
        BaseNcJointProperties(Type baseObjectType, int subType, Boolean createDefaultMaterials)
            : base(baseObjectType, subType)
        {
            // A new tree is created for every instance, so each joint starts with its own beam
            // node with the default parameters from CreateBeamNode.
            NcTree tree = new NcTree();
            this.Bough = tree.Root.CreateBeamNode(true, "", new Matrix34(), eAxisPosture.eVertical, 1.0, 0.1, 0.2, 1);

            if (createDefaultMaterials)
                CreateDefaultMaterials();
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="source"></param>
        public
        BaseNcJointProperties(BaseNcJointProperties source)
            : base(source)
        {
            // Copies the node too, via CopyValuesFrom, so the new joint gets its own clone of the
            // source node.
            this.CopyValuesFrom(source);
        }

        /// <summary>
        /// Copy source and ADD IT to the new established NcNode ptr.
        /// </summary>
        public
        BaseNcJointProperties(BaseNcJointProperties source, NcNode ncNode)
            : base(source)
        {
            // The node is not cloned here; the given ncNode is added to a new tree and the result
            // becomes this joint's node.
            _Copy(this, source, false);

            NcTree tree = new NcTree();
            this.mNode = tree.Root.InsertBough(ncNode);
        }


        /// <summary>
        /// This constructor gets object data from deserialization.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected BaseNcJointProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Throws if the stream has no node entry, since this read is not guarded.
            this.mNode = (NcNode)info.GetValue("ncNode", typeof(NcNode));
        }

        /// <summary>
        /// Write the object data to the serialization
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        /// <returns></returns>
        public override void
        GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("ncNode", this.mNode);
        }

        /// <summary>
        /// Copy props from source to target.
        /// </summary>
        /// <param name="target"></param>
        /// <param name="src"></param>
        /// <param name="copyNcNode">Copy or not copy NC-node.</param>
        private static void
        _Copy(BaseNcJointProperties target, BaseNcJointProperties src, bool copyNcNode)
        {
            // With copyNcNode false, or a null source node, the target keeps its current node.
            if (copyNcNode && src.mNode != null)
                target.mNode = src.mNode.Clone(null) as NcNode;
        }

        /// <summary>
        /// Copy props from source to target including the NC-node.
        /// </summary>
        /// <param name="target"></param>
        /// <param name="src"></param>
        private static void
        _Copy(BaseNcJointProperties target, BaseNcJointProperties src)
        {
            _Copy(target, src, true);
        }


        /// <summary>
        /// Copies the attribute values from the given engine's official properties to the receiver.
        /// </summary>
        /// <param name="destination"></param>
        public override void
        CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            if (destination == this)
                return;

            // A wrong type yields null here and is reported by the check below.
            BaseNcJointProperties p = destination as BaseNcJointProperties;
            if (p == null)
                throw new BaseArgumentException("Parameter has not type 'BaseNcJointProperties'.", "destination");

            base.CopyValuesTo(destination);
            _Copy(p, this);
        }

        /// <summary>
        /// Copies the attribute values from the given engine's official properties to the receiver.
        /// </summary>
        /// <param name="source"></param>
        public override void
        CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");
            if (source == this)
                return;

            BaseNcJointProperties p = source as BaseNcJointProperties;
            if (p == null)
                throw new BaseArgumentException("Parameter has not type 'BaseNcJointProperties'.", "source");

            base.CopyValuesFrom(source);
            _Copy(this, p);
        }

        /// <summary>
        /// Returns a copy of the object.
        /// </summary>
        /// <returns></returns>
        public abstract override object Clone();



        #region Dialog handling

        /// <summary>
        /// Read defaults from config and set this data.
        /// </summary>
        /// <param name="eventArgs"></param>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Sets defaults of 0.1 width, 0.2 height and an empty name when an option is missing;
            // returns false only when there is no config category, and then leaves the node
            // unchanged.
            base.ReadDefaults(eventArgs);

            bool retVal = true;

            CyConfigCategory configCat = eventArgs.ConfigCategory;
            if (configCat != null)
            {
                // Add new joint: Width
                CyConfigOption option = configCat.Options["Width"];
                if (option != null && option.Value != null)
                { this.mNode.SetParaDouble("WY", (double)option.Value); }
                else
                { this.mNode.SetParaDouble("WY", 0.1); }

                // Add new joint: Height
                option = configCat.Options["Height"];
                if (option != null && option.Value != null)
                { this.mNode.SetParaDouble("HZ", (double)option.Value); }
                else
                { this.mNode.SetParaDouble("HZ", 0.2); }

                // Add new joint: Name
                option = configCat.Options["Name"];
                if (option != null && option.Value != null)
                { this.mNode.Name = (string)option.Value; }
                else
                { this.mNode.Name = ""; }
            }
            else
            {
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Take data from dialog and write config from it.
        /// </summary>
        /// <param name="eventArgs"></param>
        public override bool
        WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.WriteDefaults(eventArgs);

            bool retVal = true;

            CyConfigCategory configCat = eventArgs.ConfigCategory;
            if (configCat != null)
            {
                // Options are opened with true; values are written into every option obtained.
                CyConfigOption option = configCat.Options["Width", true];
                if (option != null)
                    option.Value = this.mNode.GetParaDouble("WY");

                option = configCat.Options["Height", true];
                if (option != null)
                    option.Value = this.mNode.GetParaDouble("HZ");

                option = configCat.Options["Name", true];
                if (option != null)
                    option.Value = this.mNode.Name;
            }
            else
            {
                retVal = false;
            }

            return retVal;
        }

        #endregion Dialog handling



        /// <summary>
        /// Gets the joint type.
        /// </summary>
        public int Typ
        {
            get { return this.subType; }
        }

        /// <summary>
        /// Joint node.
        /// </summary>
        public NcNode
        Bough
        {
            get { return this.mNode; }
            set { this.mNode = value; }
        }

        /// <summary>
        /// Die Länge
        /// </summary>
        public double Length
        {
            // Parameter access is guarded: a missing node or parameter is logged and reads as 0 or
            // an empty string, and writes are dropped.
            get
            {
                try { return this.mNode.GetParaDouble("LX"); }
                catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); return 0; }
            }
            set
            {
                try { this.mNode.SetParaDouble("LX", value); }
                catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
            }
        }

        /// <summary>
        /// Die Breite
        /// </summary>
        public double Width
        {
            get
            {
                try { return this.mNode.GetParaDouble("WY"); }
                catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); return 0; }
            }
            set
            {
                try { this.mNode.SetParaDouble("WY", value); }
                catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
            }
        }

        /// <summary>
        /// Die Höhe
        /// </summary>
        public double Height
        {
            get
            {
                try { return this.mNode.GetParaDouble("HZ"); }
                catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); return 0; }
            }
            set
            {
                try { this.mNode.SetParaDouble("HZ", value); }
                catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
            }
        }

        /// <summary>
        /// Der Name
        /// </summary>
        public string
        Name
        {
            get
            {
                try { return this.mNode.Name; }
                catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); return ""; }
            }
            set
            {
                try { this.mNode.Name = value; }
                catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
            }
        }

        /// <summary>
        /// Kommentar für die Holzliste
        /// </summary>
        public void
        SetComment(string value, bool useInList)
        {
            try { this.mNode.Attributes.SetValue("WoodListComment", value, useInList); }
            catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); }
        }

        /// <summary>
        /// Gets the comment for the wood list.
        /// </summary>
        /// <param name="comment"></param>
        /// <param name="useInList"></param>
        /// <returns></returns>
        public bool
        GetComment(ref string comment, ref bool useInList)
        {
            // When the lookup throws, true is still returned, so callers cannot tell a failure
            // from a found comment.
            try { return this.mNode.Attributes.GetValue("WoodListComment", ref comment, ref useInList); }
            catch (Exception ex) { Logging.Log(this, ex.StackTrace, LoggingType.Error); return true; }
        }
    }
}
