using System.Drawing;

namespace DraraLio.FVM
{
    /// <summary>
    /// What a drawn cell of the finite volume grid gives: its values and its fill colour.
    /// </summary>
    public interface IFvmCellData
    {
        double L();

        double F();

        Color FillColor { get; }
    }
}
