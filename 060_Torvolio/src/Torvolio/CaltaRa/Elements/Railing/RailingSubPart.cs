using System;
using System.IO;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using static Torvolio.CyMath.Util;

namespace Torvolio.CaltaRa.Elements.Railing
{
    [Serializable]
    public abstract class RailingSubPart : ISerializable, ICyDialogDefaultsProvider, ICopyable<RailingSubPart>, IProfileObjectProvider
    {

        SceneNode _loadedObject;

        protected bool seperate3DObjectMaterials;

        protected Vector3 size;

        protected Profile2 profile = new Profile2();
        protected Vector3 position = new Vector3();

        string _objectFileName;

        AECMaterial _material;

        ProfileType _profileType;

        bool _reloadObject;

        ISceneNode _objectNode;

        /// <summary>
        /// Entries are matched by name, so missing keys keep their defaults.
        /// </summary>
        protected RailingSubPart(SerializationInfo info, StreamingContext context)
        {
            SerializationInfoEnumerator infoEnum = info.GetEnumerator();
            while (infoEnum.MoveNext())
            {
                switch (infoEnum.Name)
                {
                    case "profile":
                        profile = (Profile2)info.GetValue(infoEnum.Name, typeof(Profile2)); break;
                    case "size":
                        size = (Vector3)info.GetValue(infoEnum.Name, typeof(Vector3)); break;
                    case "objectFile":
                        _objectFileName = info.GetString(infoEnum.Name); break;
                    case "position":
                        position = (Vector3)info.GetValue(infoEnum.Name, typeof(Vector3)); break;
                    case "NodeSize":
                        NodeSize = (Vector3)info.GetValue(infoEnum.Name, typeof(Vector3)); break;
                    case "profileType":
                        // profileType has been stored as an int and, in other data, as the enum
                        // itself. If reading it as an int fails, it is read as the enum.
                        try
                        {
                            _profileType = (ProfileType)info.GetInt32(infoEnum.Name);
                        }
                        catch
                        {
                            _profileType = (ProfileType)info.GetValue(infoEnum.Name, typeof(ProfileType));
                        }
                        break;
                    case "EmbeddedObjectData":
                        _objectNode = RailingLoader.LoadNode((Byte[])info.GetValue(infoEnum.Name, typeof(Byte[])));
                        // If the embedded 3D object cannot be loaded, the part falls back to the
                        // basic profile so it can still be drawn.
                        if (_objectNode == null) _profileType = ProfileType.Basic;
                        break;
                }
            }
        }
        protected RailingSubPart(RailingSubPart source)
        {
            source.CopyValuesTo(this);
        }

        protected RailingSubPart() { }



        #region Properties
        /// <summary>
        /// Gets the profile of this segment.
        /// </summary>
        public Profile2 Profile
        {
            get { return profile; }
        }

        /// <summary>
        /// Gets and sets the name of the object file.
        /// </summary>
        public string ObjectFile
        {
            get 
            {

                // An absolute path registered for 3D files is preferred. After that comes the
                // stored name if the file exists, and finally the default object file.
                if (IOManager.IORegistry[CyFileType.G3DFileType].DefaultPaths.GetAbsolutePath(_objectFileName) == null)
                {
                    if (File.Exists(_objectFileName))
                        return _objectFileName;
                    else
                        return DefaultObjectFile;
                }
                else
                    return Path.Combine(IOManager.IORegistry[CyFileType.G3DFileType].DefaultPaths
                       .GetAbsolutePath(_objectFileName));
            
            }
            set
            {
                // Names are stored relative to the 3D-file default paths when possible, so files
                // stay portable. Otherwise the given value is kept as it is.
                string temp = IOManager.IORegistry[CyFileType.G3DFileType].DefaultPaths.GetRelativePath(value);
                _objectFileName = (temp == null) ? value : temp;
            }
        }

        /// <summary>
        /// Gets and sets the NodeSize definiton for the object size.
        /// </summary>
        public Vector3 NodeSize { get; set; }

        public virtual AxisType PlanePosition
        {
            get { return AxisType.X; }
        }

        public virtual bool Allow3DObject
        {
            get { return true; }
        }

        /// <summary>
        /// Gets the width of the bar.
        /// </summary>
        public double Width
        {
            get { return size.x; }
        }

        /// <summary>
        /// Gets the depth of the bar.
        /// </summary>
        public double Depth
        {
            get { return size.y; }
        }

        /// <summary>
        /// Gets the height of the bar.
        /// </summary>
        public virtual double Height
        {
            get { return size.z; }
            // The setter assigns the value as the new height.
            set { size.z = value; }
        }

        /// <summary>
        /// Gets or sets the loaded object of the bar.
        /// </summary>
        public SceneNode LoadedObject
        {
            get { return _loadedObject; }
            set { _loadedObject = value; }
        }

        /// <summary>
        /// Gets the position of the railing bar.
        /// </summary>
        public Vector3 Position
        {
            get { return position; }
        }

        /// <summary>
        /// Gets or sets the material of the railing bar.
        /// </summary>
        public AECMaterial Material
        {
            get { return _material; }
            set { _material = value; }
        }

        /// <summary>
        /// Gets or sets the indentity of profile.
        /// </summary>
        public ProfileType ProfileType
        {
            get { return _profileType; }
            set { _profileType = value; }
        }

        /// <summary>
        /// Gets the size of the bar.
        /// </summary>
        public virtual Vector3 Size
        {
            get { return size; }
            set 
            {
                size = value; 
            }
        }

        /// <summary>
        /// Gets or sets the element in the scene for 3D objects
        /// </summary>
        public ISceneNode ObjectNode
        {
            get { return _objectNode; }
            set { _objectNode = value; }
        }

        /// <summary>
        /// Gets or sets the reload flag. 
        /// The node is reloaded if this flag is set. After this it is reset to false.
        /// </summary>
        public bool ReloadObject
        {
            get { return _reloadObject; }
            set { _reloadObject = value; }
        }
        /// <summary>
        /// Gets the filename of the default object file.
        /// </summary>
        public virtual string DefaultObjectFile
        {
            get { return _objectFileName; }
        }

        #endregion Properties

        #region Serialization

        /// <summary>
        /// Serializes this instance.
        /// </summary>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("profileType", (int)_profileType);
            info.AddValue("profile", profile);

            SerializationContext ct = context.Context as SerializationContext;
            SerializationContext info2 = ct;

            //Embed the 3D object if context writer provides this functionality.
            if (info2?.CurrentWriter is RailingWriter)
            {
                MemoryStream byteStream = RailingWriter.SaveNode(_objectFileName, _objectNode, (RailingWriter)info2.CurrentWriter);
                if (byteStream != null)
                    info.AddValue("EmbeddedObjectData", byteStream.ToArray());
            }
            info.AddValue("size", size);
            info.AddValue("objectFile", _objectFileName);
            info.AddValue("position", position);
            info.AddValue("NodeSize", NodeSize);
        }
        #endregion

        #region Copying
        /// <summary>
        /// Copies all values from the source to the destination.
        /// </summary>
        /// <param name="destination">Destination.<see cref="RailingSubPart"/> that is used for copying.</param>
        public virtual void CopyValuesTo(RailingSubPart destination)
        {
            // The loaded object, object node, material and reload flag are not copied.
            destination._profileType = _profileType;
            destination.size = new Vector3(size);
            destination.profile = new Profile2(profile);
            destination.position = new Vector3(position);
            destination._objectFileName = _objectFileName;
            if (NodeSize != null) destination.NodeSize = new Vector3(NodeSize);
        }

        /// <summary>
        /// Copies the values from.
        /// </summary>
        /// <param name="source">Source.</param>
        public void CopyValuesFrom(RailingSubPart source)
        {
            source.CopyValuesTo(this);
        }
        #endregion Copying

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// needs implementation by the inherited class.
        /// </summary>
        /// <param name="eventArgs">CyDialogDefaultsEventArgs is the base type of arguments for events raised by dialog properties</param>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return false;
        }

        /// <summary>
        /// needs implementation by the inherited classed.
        /// </summary>
        /// <param name="eventArgs">CyDialogDefaultsEventArgs is the base type of arguments for events raised by dialog properties.</param>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return false;
        }
        #endregion

        #region IProfileObjectProvider Members

        /// <summary>
        /// Gets the poly3 of the profile.
        /// In inherited class this can be overridden.
        /// </summary>
        public virtual Poly3 GetProfilePoly(bool profileIsVertical)
        {
            Poly3 profilePoly = new Poly3(profile.GetPoly2(true));
            if (profileIsVertical)
                foreach (Vector3 pt in profilePoly.Points)
                {
                    // The 2D profile is rotated into the YZ plane: y becomes z, x becomes y, and x
                    // is set to 0.
                    pt.z = pt.y;
                    pt.y = pt.x;
                    pt.x = 0;
                }
            return profilePoly;
        }


        /// <summary>
        /// Defines the initial profile with a width and height
        /// </summary>
        public virtual void CreateDefaultProfiles(double initWidth, double initHeight)
        {
            // The width and height are halved into radii, or half-extents, around the origin. For
            // example, 0.06 by 0.025 gives an ellipse or box of ±0.03 by ±0.0125.
            initWidth = initWidth / 2;
            initHeight = initHeight / 2;
           
                if (_profileType == ProfileType.Basic)
                {
                    Ellipse2 newPoly = new Ellipse2(Vector2.zeroVector, initWidth, initHeight);
                    profile = new Profile2(newPoly.Discretize());

                }
                else
                {
                    Poly2 newPoly = new Poly2(4, true);
                    newPoly.AddPoint(new Vector2(-initWidth, -initHeight));
                    newPoly.AddPoint(new Vector2(initWidth, -initHeight));
                    newPoly.AddPoint(new Vector2(initWidth, initHeight));
                    newPoly.AddPoint(new Vector2(-initWidth, initHeight));
                    profile = new Profile2(newPoly);
                }
            }
        #endregion
    }
}
