using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using devDept.Eyeshot;
using devDept.Geometry;
using MelviZa.Core;
using MelviZa.Ifc;
using MelviZa.Ifc.Helper;
using Attribute = devDept.Eyeshot.Entities.Attribute;
using Torvolio.Tests;
using Xunit;

namespace MelviZa.Tests
{
    public class ViewerToolTests
    {
        /// <summary>
        /// A section element as the section modeler marks it: an entity carrying the section's data (the modeler's
        /// own CreateSectionElement names its layer by a hidden resource string, which this build has not).
        /// </summary>
        static void AddSectionElement(IfcModel model)
        {
            var marker = new Attribute(new Plane(new Vector3D(1, 0, 0)), new Point3D(0, 0, 0), "h1", "0", 10);
            marker.EntityData = new CustomData { Description = new IfcSectionalProperties(1.0, 0.5, 0.75, 0.75, 0.2).GetXmlString() };
            model.Entities.Add(marker);
        }

        /// <summary>
        /// The section pick tool of the viewer window: on a model without a section element it tells the user and
        /// ends itself; on a model with one it stays, picking section elements only, until another tool ends it.
        /// </summary>
        [Fact]
        public void SectionPickToolNeedsASectionElement()
        {
            var window = new MainForm();
            List<string> told = ProgramWindow.Answering("OK", () => window.SetOngoingAction(new SectionPickTool(window)));
            Assert.Single(told);
            Assert.Null(window.OngoingAction);

            AddSectionElement(window.Model);
            told = ProgramWindow.Answering("OK", () => window.SetOngoingAction(new SectionPickTool(window)));
            Assert.Empty(told);
            Assert.IsType<SectionPickTool>(window.OngoingAction);
            Assert.True(window.Model.SelectOnlySectionElements);
            Assert.Equal(actionType.SelectVisibleByPickDynamic, window.Model.ActionMode);

            window.SetOngoingAction(new EntitySelectionTool(window));
            Assert.Equal(actionType.None, window.Model.ActionMode);
            window.Dispose();
        }

        /// <summary>
        /// The entity selection tool's context menu: with nothing selected only "show all" (when something is
        /// hidden) and "close" are offered, and "close" ends the tool and takes its menu off the model.
        /// </summary>
        [Fact]
        public void SelectionToolMenuClosesTheTool()
        {
            var window = new MainForm();
            AddSectionElement(window.Model);
            window.Model.Entities[0].Visible = false;
            window.SetOngoingAction(new EntitySelectionTool(window));
            ContextMenuStrip menu = window.Model.ContextMenuStrip;
            Assert.NotNull(menu);

            typeof(ContextMenuStrip).GetMethod("OnOpening", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(menu, new object[] { new System.ComponentModel.CancelEventArgs() });
            ToolStripMenuItem[] items = menu.Items.OfType<ToolStripMenuItem>().ToArray();
            Assert.Equal(new[] { false, false, false, true, true }, items.Select(i => i.Enabled));

            items[4].PerformClick();
            Assert.Null(window.OngoingAction);
            Assert.Null(window.Model.ContextMenuStrip);
            window.Dispose();
        }
    }
}
