/*
 * Declares an empty internal class that has no members or behaviour.
 */
namespace A {
   internal class ET { }
}
