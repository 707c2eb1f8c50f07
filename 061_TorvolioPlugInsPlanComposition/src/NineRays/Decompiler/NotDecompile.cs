/*
 * Declares a parameterless marker attribute that can be applied once to a class, method or
 * assembly and is not inherited.
 */
using System;

namespace NineRays.Decompiler {
   [AttributeUsage(AttributeTargets.Class | AttributeTargets.Assembly | AttributeTargets.Method, Inherited = false, AllowMultiple = false)]
   class NotDecompile : Attribute {
      public NotDecompile() { }
   }
}
