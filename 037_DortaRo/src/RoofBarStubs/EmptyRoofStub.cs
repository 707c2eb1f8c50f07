/*
 * Holds no state or behaviour; its only constructor does nothing.
 */
namespace RoofBarStubs
{
    internal class EmptyRoofStub
    {
        #region Konstruktor
        public EmptyRoofStub()
        {
        }
        #endregion
    }
}
