/*
 * Defines an attribute that takes one string and stores nothing.
 */
using System;

namespace Brivelin.Plugins.C1DxfDwg {
    internal class AssemblyInfoAttribute : Attribute {
        public AssemblyInfoAttribute(string str) {
        }
    }
}
