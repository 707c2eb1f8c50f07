using DraraLio.Fem2DHeat.Plot;

namespace DraraLio.FVM
{
    /// <summary>
    /// A 2D heat solver by finite volumes.
    /// </summary>
    public interface IFvmHeat2D
    {
        PlotElementList GetSolutionToDraw(float atStepDistance, float[] fixTemperatures);

        bool WriteToFile(string fileName);
    }
}
