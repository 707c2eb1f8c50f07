using System;
using System.Drawing;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// A thermal bridge detail as other plug-ins build it: heat areas, heat boundaries and U value
  /// sections are added to it, its climate data and calculation type are set.
  /// </summary>
  public interface IPsiDetailElement
  {
    Guid ObjectGuid { get; }

    eCalculationType CalculationType { get; set; }

    IView ParentView { get; }

    Document ParentDocument { get; }

    BFoil ParentFoil { get; }

    void SetClimateData(eTypeOfClimateData typ, double t_outside, double t_inside);

    bool CreateHeatArea(Poly2 poly, IAECMaterial material, bool asHole = false, eMeshDensity typ = eMeshDensity.middle, bool asWindow = false);

    bool CreateHeatBoundary(BoundaryType type, Poly2 poly, Color color, string text, double psiTemp, double psiRs, double fTemp, double fRs);

    bool CreateUValueSection(Vector2 p1, Vector2 p2, string text, double lenght, double FxValue = 1.0);

    bool CreateUValueSection(Vector2 p1, Vector2 p2, string text, double lenght, double FxValue, double uValue);

    void ZoomAll();

    void SetPostionLettering(string posNum, string posName);
  }
}
