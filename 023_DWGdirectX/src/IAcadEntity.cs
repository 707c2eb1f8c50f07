namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A drawable object of the drawing; points are double[3].
    /// </summary>
    [ComImport]
    [Guid("B73635B8-FD22-5242-98BD-19985B8EEC31")]
    public interface IAcadEntity
    {
        ACAD_LWEIGHT Lineweight { get; set; }

        string Linetype { get; set; }

        double LinetypeScale { get; set; }

        ACAD_COLOR color { get; set; }

        IAcadAcCmColor TrueColor { get; set; }

        string Layer { get; set; }

        bool Visible { get; set; }
    }
}
