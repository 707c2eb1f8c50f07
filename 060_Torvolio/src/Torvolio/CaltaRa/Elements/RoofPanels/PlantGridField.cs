/*
 * Holds a grid cell at integer X, Y with two lists of 3D lines, a real one and a virtual one, plus
 * links to the neighbouring cells along X and Y. The virtual flag chooses which list Axes and
 * LastAxis read, and each AddAxis call resets that flag.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CaltaRa.Elements.RoofPanels;

public class PlantGridField
{
    private bool _isVirtual;
    private readonly Torvolio.CyMath.Collections.Line3List _axes = new Torvolio.CyMath.Collections.Line3List();
    private Torvolio.CyMath.Collections.Line3List _virtualAxes = new Torvolio.CyMath.Collections.Line3List();

    public PlantGridField(int x, int y)
    {
        this.X = x;
        this.Y = y;
    }

    /// <summary>
    /// Returns only the list the flag selects, never both lists combined.
    /// </summary>
    public Torvolio.CyMath.Collections.Line3List Axes => !this.IsVirtual ? this._axes : this._virtualAxes;

    public Torvolio.CyMath.Collections.Line3List VirtualAxes
    {
        get => this._virtualAxes;
        set => this._virtualAxes = value;
    }

    public Line3 LastAxis
    {
        get
        {
            // Yields null when the selected list is empty, even if the other list holds lines.
            if ((!this._isVirtual && this._axes.Count == 0) || (this._isVirtual && this._virtualAxes.Count == 0))
                return null;
            return !this.IsVirtual ? this._axes[this._axes.Count - 1] : this._virtualAxes[this._virtualAxes.Count - 1];
        }
    }

    public bool IsVirtual
    {
        get => this._isVirtual;
        set => this._isVirtual = value;
    }

    public int X { get; }

    public int Y { get; }

    public PlantGridField LastFieldY { get; set; }

    public PlantGridField NextFieldY { get; set; }

    public PlantGridField LastFieldX { get; set; }

    public PlantGridField NextFieldX { get; set; }

    public void AddAxis(Line3 line, bool virtualAxis = false)
    {
        // Adding a real axis after virtual ones switches every later read back to the real list.
        this._isVirtual = virtualAxis;
        if (this.IsVirtual)
            this._virtualAxes.Add(line);
        else
            this._axes.Add(line);
    }
}
