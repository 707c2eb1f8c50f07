/*
 * Each test creates a ListLabel instance in a using block, opens a list project through the DOM on
 * a fresh temporary file and closes it before the instance is disposed. In between, the tests add
 * or remove objects and check the collection's count, order, lookup by name and the object types.
 * The last test instead calls Print with no printer and checks the core's printing flag
 * afterwards.
 */
using System;
using System.IO;
using evrilix.ListLabel14;
using evrilix.ListLabel14.Dom;
using Xunit;

namespace evrilix.ListLabel14.Tests
{
    public class DomTests
    {
        /// <summary>
        /// A Guid in "N" form (32 hex digits, no hyphens) gives each call its own file name in the
        /// temp folder, so no two tests share a project file.
        /// </summary>
        private static string NewProjectFile()
        {
            return Path.Combine(Path.GetTempPath(), "ll14dom" + Guid.NewGuid().ToString("N") + ".lst");
        }

        [Fact]
        public void NewListProjectHoldsTheObjectsAddedThroughTheDom()
        {
            using (ListLabel ll = new ListLabel(LlLanguage.German))
            {
                ListLabelDomProjectList project = new ListLabelDomProjectList(ll);
                project.Open(NewProjectFile(), LlDomFileMode.Create);

                ListLabelDomObjectText text = project.Objects.AddNewText();
                text.Name = "Title";
                ListLabelDomObjectLine line = project.Objects.AddNewLine();

                Assert.Equal(2, project.Objects.Count);
                Assert.Same(text, project.Objects[0]);
                // The collection is indexed both by position and by the Name set above, "Title"
                // here.
                Assert.Equal("Text", project.Objects["Title"].ObjectType);
                Assert.Equal("Line", project.Objects[1].ObjectType);
                Assert.NotEqual(text.Id, line.Id);
                project.Close();
                // After Close the collection is null, so Objects must not be used again until
                // another Open.
                Assert.Null(project.Objects);
            }
        }

        [Fact]
        public void RemovingAnObjectDeletesItInTheProject()
        {
            using (ListLabel ll = new ListLabel(LlLanguage.German))
            {
                ListLabelDomProjectList project = new ListLabelDomProjectList(ll);
                project.Open(NewProjectFile(), LlDomFileMode.Create);
                project.Objects.AddNewText();
                project.Objects.AddNewRectangle();

                project.Objects.RemoveAt(0);
                project.ResetInformation();

                Assert.Equal(1, project.Objects.Count);
                Assert.IsType<ListLabelDomObjectRectangle>(project.Objects[0]);
                project.Close();
            }
        }

        [Fact]
        public void OpeningAnotherProjectShowsItsObjects()
        {
            using (ListLabel ll = new ListLabel(LlLanguage.German))
            {
                ListLabelDomProjectList project = new ListLabelDomProjectList(ll);
                project.Open(NewProjectFile(), LlDomFileMode.Create);
                project.Objects.AddNewText();

                // A second Open on the same project without Close replaces the collection, so the
                // text added to the first file is no longer listed.
                project.Open(NewProjectFile(), LlDomFileMode.Create);

                Assert.Empty(project.Objects);
                project.Close();
            }
        }

        [Fact]
        public void PrintingWithoutPrinterFailsAndLeavesNoJobRunning()
        {
            using (ListLabel ll = new ListLabel(LlLanguage.German))
            {
                Assert.Throws<LL_NoPrinter_Exception>(() => ll.Print(null, LlProject.List, NewProjectFile(), false, LlPrintMode.Preview,
                    LlBoxType.None, IntPtr.Zero, string.Empty, false, Path.GetTempPath()));
                // Even though Print threw, the core must not stay marked as printing.
                Assert.False(ll.Core.IsPrinting);
            }
        }
    }
}
