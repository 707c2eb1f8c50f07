/*
 * Lists factories for the roof construction, dormer, roof opening, solar and bar element pages,
 * with two helpers for pages that need more than a constructor. Shown calls PostInitialize and
 * returns the same page, so it can wrap a Create call inside an entry. SolarAreaPage builds a flat
 * solar area through reflection, gives the page the area's dialog data and runs the page's
 * non-public OnInitialize. This list is the second of the three that
 * TheBuildingPlugInsPagesShowEachControlInItsPlace passes to Check.
 */
using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        /// <summary>
        /// Entries with several arguments, such as null, 0, true, are matched in order against a
        /// constructor's parameters, and a null element fits any reference-type parameter.
        /// </summary>
        static readonly Func<Control>[] Roof =
        {
            () => Create("Torvolio.PlugIns.RoofConstruction.CommonPage"),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.WoodConstructionPage", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.RafterPage", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.EavesDetails", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.VergeDetailsPropertiesPage", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.RoofMaterialsPropertiesPage", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.RoofCladdingPropertiesPage", true)),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerMainPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerWallPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerTrianglePage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerTrapezPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerArcPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerEyebrowPage"),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.JampSillPropertiesPage", null, 0, true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.JampSillInfPurlinPropertiesPage", null, null, 0, true)),
            () => Create("Torvolio.PlugIns.RoofConstruction.Openings.RoofWindowPropertiesPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Openings.RoofWindowRepTopViewPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.RoofPanels.SolarPanelRepTopViewPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.RoofPanels.SolarPanelPropertiesPage"),
            // 028: the flat roof solar area's page and the solar evaluation's parameter page
            () => SolarAreaPage(),
            () => Shown(Create("Torvolio.PlugIns.SolarPlants.SolarResultParameterPage", true)),
            () => Create("Torvolio.PlugIns.RoofConstruction.RoofPanels.PanelMatrixOptionsControl", new object[] { null }),
            () => Create("DortaRo.Elements.Pages.BarEleBasePage"),
            () => Create("DortaRo.Elements.Pages.BarElePositionPage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.EditLayoutRepDialog"),
        };

        /// <summary>A page made to be initialized when its dialog shows it, initialized as the dialog does.</summary>
        static Control Shown(Control page)
        {
            ((Torvolio.CyGUI.Base.ISupportPreInitialize)page).PostInitialize();
            // Returning the page it was given lets Shown wrap Create inline. A page that does not
            // implement ISupportPreInitialize fails the cast above.
            return page;
        }

        /// <summary>The flat roof solar area's page as the area's Properties dialog makes it for an area with a module
        /// grid (SolarAreaProperties.AddDialogPages) and initializes it: the grid's rows are no plain module rows, so
        /// the page hides its Common group and moves the groups below it up.</summary>
        static Control SolarAreaPage()
        {
            // Finds the type by name under the Flat namespace in any loaded assembly. Null args
            // select the parameterless constructor, and First throws if the type is not loaded.
            Func<string, object[], object> make = (name, args) => Activator.CreateInstance(AppDomain.CurrentDomain.GetAssemblies()
                .Select(a => a.GetType("Torvolio.PlugIns.SolarPlants.Flat." + name)).First(t => t != null), args);
            // The area's second constructor argument is a list of two property objects, the area's
            // own and the generic flat standard's.
            object area = make("BaseSolarArea", new object[] { null, new ArrayList { make("SolarAreaProperties", null), make("GenericFlatStandard.GenericFlatProperties", null) } });
            CyDialogData props = (CyDialogData)area.GetType().GetProperty("Props").GetValue(area);
            CyUserDialogPage page = (CyUserDialogPage)Create("Torvolio.PlugIns.SolarPlants.Flat.SolarAreaPropertiesPage");
            // The data reference is set before OnInitialize is invoked below, and both receive the
            // same props object.
            page.SetDataReference(props);
            // OnInitialize is a non-public instance method of CyUserDialogPage, so it is reached
            // by reflection with event arguments that wrap the area's props.
            typeof(CyUserDialogPage).GetMethod("OnInitialize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(page, new object[] { new CyInitDialogEventArgs(props) });
            return page;
        }
    }
}
