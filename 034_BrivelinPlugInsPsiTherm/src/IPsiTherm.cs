using Torvolio.CyCore;
using Brivelin.PlugIns.PsiTherm.Elements;

namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// The plug-in as other plug-ins reach it (PsiTherm.PsiThermObject): it opens or finds the detail
  /// of a view, calculates it and saves the document.
  /// </summary>
  public interface IPsiTherm
  {
    void SaveDocument(bool saveAs);

    void ActivateCatalogPage();

    bool Calculate(IView activeView, bool showResults);

    IPsiDetailElement GetCurrentDetail(IView activeView);

    IPsiDetailElement CreatePsiThermView(IView activeView, double scale = 20);
  }

  public class PsiThermEvents
  {
    public delegate void OnChangeCalculatePropertiesEventHandler(PsiEventArgs args);
    public delegate void OnChangeDrawingPropertiesEventHandler(PsiEventArgs args);
  }

  /// <summary>
  /// The sender and data fields are set by the constructors. The description field stays at its
  /// default value when the two-argument form is used, and returnedData is never set by a
  /// constructor here.
  /// </summary>
  public class PsiEventArgs
  {
    public object sender;
    public object data;
    public object returnedData;
    public ePsiEventArgsDescription description;

    public PsiEventArgs(object sender, object data)
    {
      this.sender = sender;
      this.data = data;
    }

    public PsiEventArgs(object sender, object data, ePsiEventArgsDescription des)
    {
      this.sender = sender;
      this.data = data;
      this.description = des;
    }
  }
}
