/*
 * Models the handrail part of a railing, with an optional connector between the rail and the posts
 * that has its own profile, profile type and file. The connector's vertical offset counts only
 * while the connector is enabled (RealOffsetZ), and Height adds that offset to size.z.
 * Serialization writes each field under a fixed key and reads the keys back by name. When the
 * writer in the context is a RailingWriter, embedded node data is also written. Copying goes
 * through CopyValuesTo, which runs the base copy and then the handrail-specific fields.
 */
namespace Torvolio.CaltaRa.Elements.Railing
{
  using System;
  using System.Runtime.Serialization;
  using Torvolio.CyCore;
  using Torvolio.CyMath;
  using Torvolio.CyVisu.Public;
  using Torvolio.PrilaZo.Serialization;
  using System.Drawing.Design;
  using Torvolio.CyMath.Geo2D;
  using System.IO;

  [Serializable]
  public sealed class Handrail : RailingSubPart, ICloneable
  {
    double offsetZ = 0.05;
    Profile2 connectorProfile;
    bool withConnector = true;
    ProfileType connectorProfileType;
    string connectorProfileFile;
    ISceneNode connectorSceneNode;

    /// <summary>
    /// Deserialize object from stream
    /// </summary>
    private Handrail (SerializationInfo info, StreamingContext ctxt) : base(info, ctxt)
    {
      // Walking the stored entries instead of asking for each key means a key missing from the
      // stream throws nothing, and the field keeps its initializer value (offsetZ 0.05,
      // withConnector true). Names not matched below, such as ConnectorEmbeddedObjectData, are
      // skipped.
      SerializationInfoEnumerator enumerator = info.GetEnumerator();
      while (enumerator.MoveNext ())
      {
        switch (enumerator.Name)
        {
          case "offsetZ":
            offsetZ = info.GetDouble(enumerator.Name);
            break;
          case "withConnector":
            withConnector = info.GetBoolean(enumerator.Name);
            break;
          case "connectorProfileType":
            // The enum is written with AddValue and read back here as an Int32, then cast to
            // ProfileType.
            connectorProfileType = (ProfileType)info.GetInt32(enumerator.Name);
            break;
          case "connectorProfile":
            connectorProfile = (Profile2)info.GetValue (enumerator.Name, typeof (Profile2));
            break;
          case "connectorProfileFile":
            connectorProfileFile = info.GetString(enumerator.Name);
            break;
        }
      }
    }

    public Handrail(Handrail source) : base (source)
    {
    }

    /// <summary>
    /// Default profiles are created first because Size takes its y extent from the profile's
    /// bounding box. The rail runs the parent's full x length, and position.z puts its top at the
    /// parent's top: a parent 1.0 high with default height h gives position.z = 1.0 - h.
    /// </summary>
    public Handrail(Vector3 parentSize)
    {
      CreateDefaultProfiles(RailingSegment.DefaultHandrailWidth, RailingSegment.DefaultHandrailHeight);
      Size = new Vector3(parentSize.x, profile.GetBBox().Width, RailingSegment.DefaultHandrailHeight);
      position.z = parentSize.z - Size.z;
    }

    /// <summary>
    /// Gets or sets the offset z
    /// </summary>
    public double OffsetZ
    {
      get { return offsetZ; }
      set { offsetZ = value; }
    }

    /// <summary>
    /// Gets or sets the profile for the connector
    /// </summary>
    public Profile2 ConnectorProfile
    {
      get { return connectorProfile; }
      set { connectorProfile = value; }
    }

    /// <summary>
    /// Gets or sets whether the handrail has a connector between it and the posts
    /// </summary>
    public bool WithConnector
    {
      get { return withConnector; }
      set { withConnector = value; }
    }

    /// <summary>
    /// Gets or sets the connector profile type
    /// </summary>
    public ProfileType ConnectorProfileType
    {
      get { return connectorProfileType; }
      set { connectorProfileType = value; }
    }

    /// <summary>
    /// Gets or sets the connector profile file
    /// </summary>
    public string ConnectorProfileFile
    {
      get { return connectorProfileFile; }
      set { connectorProfileFile = value; }
    }

    #region ISerializable Members
    /// <summary>
    /// Serialize object to stream
    /// </summary>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("offsetZ", offsetZ);
      info.AddValue("withConnector", withConnector);
      info.AddValue("connectorProfile", connectorProfile);
      info.AddValue("connectorProfileType", connectorProfileType);
      info.AddValue("connectorProfileFile", connectorProfileFile);

      SerializationContext context2 = (context.Context) as SerializationContext;
      // Embedded connector data is written only when the serialization context carries a
      // RailingWriter; otherwise only the plain fields above are stored.
      if ((context.Context as SerializationContext)?.CurrentWriter is RailingWriter writer)
      {
        MemoryStream data = RailingWriter.SaveNode(connectorProfileFile, connectorSceneNode, context2?.CurrentWriter as RailingWriter);
        // SaveNode can return null, and then no embedded-data entry is added.
        if (data != null)
        {
          info.AddValue("ConnectorEmbeddedObjectData", data.ToArray());
        }
      }
    }
    #endregion

    public object Clone()
    {
      return new Handrail(this);
    }

    public override void CopyValuesTo(RailingSubPart destination)
    {
      base.CopyValuesTo(destination);
      if (destination is Handrail destionationHandRail)
        CopyValuesTo(destionationHandRail);
    }

    private void CopyValuesTo(Handrail destination)
    {
      destination.offsetZ = this.offsetZ;
      // A new Profile2 built from the source profile is assigned, so the destination does not hold
      // the same profile reference as this handrail.
      destination.connectorProfile = new Profile2(this.connectorProfile);
      destination.WithConnector = this.withConnector;
      destination.connectorProfileType = this.connectorProfileType;
      destination.connectorProfileFile = this.connectorProfileFile;
    }

    /// <summary>
    /// ProfileType is set before the base call, and the connector profile is built only afterwards
    /// from the resulting profile, scaled by 0.2 on both axes (a 0.05 by 0.04 rail gives a 0.01 by
    /// 0.008 connector).
    /// </summary>
    public override void CreateDefaultProfiles(double initWidth, double initHeight)
    {
      ProfileType = ProfileType.Rectangle;
      base.CreateDefaultProfiles(initWidth, initHeight);
      connectorProfile = new Profile2(profile);
      connectorProfile.Scale(new Vector2(0.2, 0.2));
    }

    public override double Height
    {
      // Example: size.z 0.06 with the connector on and offsetZ 0.05 reads 0.11; with the connector
      // off it reads 0.06.
      get { return size.z + RealOffsetZ; }
      set
      {
        // The setter stores the given value minus the connector offset in size.z, so reading the
        // height back returns the value that was set.
        size.z = value - RealOffsetZ;
      }
    }

    /// <summary>
    /// Handrails never accept a 3D object.
    /// </summary>
    public override bool Allow3DObject
    {
      get { return false; }
    }

    /// <summary>
    /// With withConnector false this is 0 whatever offsetZ holds, so turning the connector off
    /// lowers Height by offsetZ while size.z stays the same.
    /// </summary>
    public double RealOffsetZ
    {
      get { return withConnector ? offsetZ : 0; }
    }
  }
}
