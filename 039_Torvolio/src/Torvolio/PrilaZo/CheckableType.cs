/*
 * Serializable pairing of a Type with a display name and a checked flag, compared and hashed by
 * the Type alone. GetObjectData writes the type as a string from
 * Serialization.Util.GetSmartTypeDescription, and the deserializing constructor reads it back
 * through Util.UpdateNamespace and Type.GetType, so these helpers must stay compatible. Clone and
 * the copy constructor copy all three fields, and the copy shares the same Type reference.
 */
namespace Torvolio.PrilaZo
{
  using System;
  using System.Runtime.Serialization;
  using System.Text;

  using NineRays.Obfuscator;

  [Serializable]
  public class CheckableType : ICloneable, ISerializable
  {
    public CheckableType(Type type, string localizedTypeName): this(type, localizedTypeName, true) { }

    public CheckableType (Type type, string localizedTypeName, bool checkedState) {
      this._type = type;
      this._localizedTypeName = localizedTypeName;
      this._checkedState = checkedState;
    }
    public CheckableType (CheckableType source) {
      this._type = source._type;
      this._localizedTypeName = source._localizedTypeName;
      this._checkedState = source._checkedState;
    }
    /// <summary>
    /// Reads the three values that GetObjectData stores under the keys Type, LocalizedTypeName and
    /// CheckedState.
    /// </summary>
    protected CheckableType (SerializationInfo info, StreamingContext context) {
      string type = (string)info.GetValue ("Type", typeof(string));

      // Before we attempt to determine the type, upgrade the namespace and
      // assembly (if necessary for backwards compatibility).

      type = Torvolio.PrilaZo.Serialization.Util.UpdateNamespace (type);
      // If the updated name does not resolve, Type.GetType returns null and _type stays null.
      this._type = Type.GetType (type);
      
      this._localizedTypeName = info.GetString ("LocalizedTypeName");
      this._checkedState = info.GetBoolean ("CheckedState");
    }

    public object Clone () {
      return new CheckableType (this);
    }

    /// <summary>
    /// The key names must match the ones the serialization constructor reads back.
    /// </summary>
    public virtual void GetObjectData(SerializationInfo info, StreamingContext context) {
      info.AddValue ("Type", Torvolio.PrilaZo.Serialization.Util.GetSmartTypeDescription (this._type));
      info.AddValue ("LocalizedTypeName", this._localizedTypeName);
      info.AddValue ("CheckedState", this._checkedState);
    }

    public System.Type Type {
      get {
        return this._type;
      }
    }
    public string LocalizedTypeName {
      get {
        return this._localizedTypeName;
      }
    }
    public bool Checked {
      get {
        return this._checkedState;
      }
      set {
        this._checkedState = value;
      }
    }

    /// <summary>
    /// Compares references first, so two nulls are equal and the same instance returns early. The
    /// object casts keep the checks from calling this operator recursively.
    /// </summary>
    public static bool operator == (CheckableType type1, CheckableType type2) {
      if ((object)type1 == (object)type2)
        return true;
      if ((object)type1 == null || (object)type2 == null)
        return false;
      return type1.Equals (type2);
    }

    public static bool operator != (CheckableType type1, CheckableType type2) {
      return !(type1 == type2);
    }

    /// <summary>
    /// Equality ignores LocalizedTypeName and the checked state: entries with the same type are
    /// equal even if their display text or check differs.
    /// </summary>
    public override bool Equals (object obj) {
      if (null == obj) {
        return false;
      }

      // Any object that is not a CheckableType compares unequal.
      CheckableType type = obj as CheckableType;
      if (null != type) {
        if (type._type.Equals (this._type))
          return true;
        else
          return false;
      }
      return false;
    }

    /// <summary>
    /// For example, entries for typeof(string) with different display names or check states produce
    /// the same hash.
    /// </summary>
    public override int GetHashCode () {
      // Uses the same field as Equals, so equal entries always give equal hashes.
      return this._type.GetHashCode ();
    }

    /// <summary>
    /// It is readonly, so a hash taken from it cannot change after construction.
    /// </summary>
    private readonly System.Type _type;
    private readonly string _localizedTypeName;
    /// <summary>
    /// This is the only mutable field. Changing it affects neither equality nor the hash code, so
    /// an entry stays valid as a dictionary key.
    /// </summary>
    private bool _checkedState;
  }
}
