namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// A plot item that holds lists of its own.
    /// </summary>
    public interface IPlotListElement
    {
        void Unlock();
    }
}
