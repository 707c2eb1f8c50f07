/*
 * Lazily creates one instance of T per closed generic type, using double-checked locking on a
 * static lock object. T must have no public constructors, and its non-public parameterless
 * constructor is called through Activator.CreateInstance with nonPublic set to true.
 */
namespace Torvolio.PrilaZo
{
  using System;
  using System.Reflection;

  public abstract class Singleton<T> where T : class
  {
    protected Singleton() { }

    public static T Instance {
      get {
        if (_Instance == null) {
          CreateInstance ();
        }
        return _Instance;
      }
    }

    private static readonly object SINGLETON_LOCK = new object();

    private static T _Instance = null;

    private static void CreateInstance() {
      lock (Singleton<T>.SINGLETON_LOCK) {
        if (_Instance == null) {
          Type t = typeof (T);
          // GetConstructors returns only public instance constructors, so a private or protected
          // constructor passes this check.
          if (t.GetConstructors ().Length != 0) {
            throw new BaseInvalidOperationException (String.Format ("{0} has at least one accesible constructor! This makes singleton behaviour impossible.", t.Name));
          }

          _Instance = (T)Activator.CreateInstance (t, true);
        }
      }
    }
  }
}
