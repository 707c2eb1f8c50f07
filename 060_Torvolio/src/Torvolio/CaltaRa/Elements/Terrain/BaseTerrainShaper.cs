using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Terrain
{
  /// <summary>
  /// Base class for objects that shape other objects (i.e. those environment
  /// terrain elements themselves which are not context dependent!)!
  /// </summary>
  [Serializable]
  public abstract class BaseTerrainShaper : AECElement, IReshapeable
  {
    /// <summary>
    /// Gets the last heights points (which could be modified!).
    /// </summary>
    /// <remarks>They are relative the origin of this object/element.</remarks>
    public abstract Vertex3List HeightPoints { get; }
    /// <summary>
    /// Gets an indication of how this object's z-value is to be used (pos or neg) for
    /// calculating a terrain object.
    /// </summary>
    public abstract BTerrain.TerrainOp CombineMode { get; }

    /// <summary>
    /// Creates a new <see cref="BaseTerrainShaper"/>.
    /// </summary>
    /// <param name="doc">Parent document.</param>
    public BaseTerrainShaper(Document doc)
      : base(doc)
    {
    }

    /// <summary>
    /// Creates a copy of the specified object.
    /// </summary>
    /// <param name="source">Source object to copy from.</param>
    public BaseTerrainShaper(BaseTerrainShaper source)
      : base(source)
    {
    }

    /// <summary>
    /// Support deserialization.
    /// </summary>
    protected BaseTerrainShaper(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    /// <summary>
    /// Gets this instance's name which counts for every language this object supports through translation.
    /// </summary>
    /// <param name="nameCase">Determines the wanted case style. Default = CamelCase.</param>
    public override string GetTypeName(TypeNameCase nameCase)
    {
      // Only the CamelCase form has its own resource string. Other cases use the base naming.
      if (nameCase == TypeNameCase.CamelCase)
        return ResourceHelper.GetString("strTerrainShaper");
      else
        return base.GetTypeName(nameCase);
    }

    /// <summary>
    /// Gets a boolean indicating if this object can mutate in the manner described
    /// by the specified flags. Overridden to provide different modification handling
    /// for different Terrain shapers.
    /// </summary>
    /// <param name="modification">Expected modification flags.</param>
    /// <returns>A boolean indicating if this object can mutate in the manner described
    /// by the specified flags.</returns>
    public override bool IsMutableBy(Modifications modification)
    {
      // Any rotation or mirror flag makes the shaper immutable for the whole request, even if a
      // move is also requested.
      if (FlagSet.AnyFlagsSet(modification, Modifications.Rotate | Modifications.RotateInViewPlane | Modifications.Mirror | Modifications.MirrowX | Modifications.MirrowY))
        return false;
      // Allow both moving and scaling.
      return true;
    }

    /// <summary>
    /// Gets the object's mutation origin (used for e.g. rotation or free scaling, or the current
    /// clip poly's center or the transformation's translation...).
    /// </summary>
    /// <param name="modification">The modification in question.</param>
    /// <returns>The object's mutation origin (used for e.g. rotation or free scaling, or the current
    /// clip poly's center or the transformation's translation...).</returns>
    public override Vector3 GetMutationOrigin(Modifications modification)
    {
      // A clip polygon puts the origin at its center on the terrain top level, or at z 0 when
      // there is no environment.
      Poly2 clip = GetClipPoly();
      if (clip != null)
      {
        Vector2 center = clip.GetCenter();
        BEnvironment env = AECManager.GetEnvironment(Document);
        return new Vector3(center.x, center.y, env != null ? env.Terrain.TopLevel : 0.0);
      }
      // Without a clip polygon the origin falls back to the translation in the transformation.
      return transformation.ExtractTranslate();
    }

    /// <summary>
    /// Overridden to rebuild the terrain if translated.
    /// </summary>
    /// <param name="translation">Translation amount (can be negative).</param>
    /// <param name="createUndoEntry">Should an undo entry be created?</param>
    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      base.Move(translation, createUndoEntry);

      // If moved => rebuild terrain outline if not zero or a small value.
      if (translation.Length > 1E-5)
      {
        BEnvironment env = AECManager.GetEnvironment(Document);
        if (env != null)
          env.Terrain.TerrainObject.Rebuild(false);
      }
    }

    /// <summary>
    /// A shaper that its document does not hold yet (a new one on its dialog before its tool inserts it) records no
    /// change: its insertion is the undo step that takes it out again.
    /// </summary>
    protected override void InitializeUpdateUndo()
    {
      if (this.Foil != null)
        base.InitializeUpdateUndo();
    }

    /// <summary>
    /// Adds the toggling offsets for inverting selected objects. These offsets should provide
    /// toggling for an amount = just above the objects maximum size in one axis, but alternate
    /// to only shifting movements. EG if an object is e.g. 1000 mm high and 500 mm wide then
    /// for a toggling along the x-axis, add an offset of 1000 and for movements toggling along
    /// the Y-axis add an offset of 500. DON'T OFFSET IN BOTH AXIS!
    /// </summary>
    /// <param name="toggleOffsets">List to add toggling offsets to.</param>
    /// <param name="modification">The modification which caused the toggle.</param>
    /// <returns>Indicating if offsets could be determined and added to the list. </returns>
    public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
    {
      // If there's a clip poly
      Poly2 clip = GetClipPoly();
      if (clip != null)
      {
        // Get the clip's center (absolute) and its offsets (world coordinates in relation).
        double env_top = 0.0;
        BEnvironment env = AECManager.GetEnvironment(Document);
        if (env != null)
          env_top = env.Terrain.TopLevel;
        Vector3 origin = GetMutationOrigin(modification);
        foreach (Vector2 p in clip.Points)
          toggleOffsets.Add(new Vector3(origin.x - p.x, origin.y - p.y, origin.z - env_top));

        return true;
      }
      return false;
    }
    
    /// <summary>
    /// Overridden to support correct X-Ray view render in V2DController (return true for handled).
    /// </summary>
    /// <returns>True if this object's polygon shape is considered for intersections.</returns>
    public override bool IsHandledByAECManagerIntersection()
    {
      return true;
    }

    /// <summary>
    /// Gets the object defining a clipping poly. Could be the foundation which clips
    /// this object to its shape or a landscape plane.
    /// </summary>
    /// <returns>The object defining a clipping poly.</returns>
    public virtual Poly2 GetClipPoly()
    {
      return null;
    }

    /// <summary>
    /// Determines if this instance can be reshaped by the given modification.
    /// </summary>
    /// <param name="modification">Reshape modification to consider.</param>
    /// <returns>Indication if this instance can be reshaped by the given modification.</returns>
    public bool IsModifiableBy(ReshapeModifications modification)
    {
      // Only the Scale flag is tested. Other flags combined with it still give true.
      if ((modification & ReshapeModifications.Scale) == ReshapeModifications.Scale)
        return true;
      return false;
    }
    /// <summary>
    /// Determines if the normal 2d or a 3d controller should be used in a view.
    /// </summary>
    public bool AlwaysReshape3D
    {
      get { return false; }
    }
    /// <summary>
    /// Gets the real 3d <see cref="IGeo3D"/> of this object. Maybe as
    /// <see cref="Poly3"/> or <see cref="Solid"/>.
    /// </summary>
    public virtual IGeo3D GeometricData
    {
      get { return null; }
    }
    /// <summary>
    /// Gets the plane that is used for 3d reshaping if <see cref="AlwaysReshape3D"/>
    /// is set to <code>true</code> or if a 3d reshaping should occur.
    /// </summary>
    /// <remarks>This property should return null if no <see cref="GeometricData"/> is
    /// available.</remarks>
    public Plane ReshapePlane
    {
      get { return null; }
    }
    /// <summary>
    /// Gets a value indicating whether this instance is a reshaper that can also
    /// be reshaped via stock numerical values (like a door) or not.
    /// </summary>
    public bool IsReshapeableNumeric
    {
      get { return false; }
    }
    /// <summary>
    /// Gets or sets the allowed reshape views.
    /// </summary>
    public AllowedReshapeViews AllowedViews
    {
      get { return AllowedReshapeViews.Plane; }
      // The setter ignores values, so the views are always Plane.
      set { }
    }
    /// <summary>
    /// Gets a value indicating whether this instance should be (numerically) reshaped
    /// automatically by its parent or if it should get a manual permission to reshaped.
    /// </summary>
    public bool ResizeAtOnce
    {
      get { return false; }
    }
  }
}
