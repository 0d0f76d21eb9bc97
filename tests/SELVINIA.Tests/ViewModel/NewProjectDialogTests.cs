/*
 * Before each test, fills the project, project tree, article and project article tables through
 * KingRows from the KingTest base, then drives NewProjectDialogViewModel the way its window does.
 * The dialog takes its starting choice from the ProcessProject singleton and writes its result
 * back there, so tests set the singleton first and read it afterwards. The tests check the sorted
 * lists the dialog loads, the messages of its string indexer, how choosing a project reloads the
 * subprojects, and what exporting or cancelling leaves in the singleton.
 */
using System;
using System.ComponentModel;
using System.Linq;
using SELVINIA.Common.Singletons;
using SELVINIA.Tests.King;
using SELVINIA.ViewModel;
using Xunit;

namespace SELVINIA.Tests.ViewModel
{
    /// <summary>
    /// Linking an invoice to a King project, subproject and tariff.
    /// </summary>
    public class NewProjectDialogTests : KingTest
    {
        public NewProjectDialogTests()
        {
            // After table and columns, the values follow row after row: project 1 is P1 and
            // project 2 is P2.
            KingRows.Add("tabProject", "ProjGid, ProjCode, ProjOmschr", 1, "P1", "Nieuwbouw", 2, "P2", "Aanbouw");
            // P1.2 is inserted before P1.1, and P2.1 belongs to project 2.
            KingRows.Add("tabProjectBoom", "PbProjGid, PbLevel, PbZoekcode, PbOmschr", 1, 2, "P1.2", "Ruwbouw", 1, 2, "P1.1", "Fundering", 2, 2, "P2.1", "Dak");
            KingRows.Add("tabArtikel", "ArtGid, ArtCode, ArtOms", 1, "UUR", "Uren", 2, "MAT", "Materiaal");
            // pArtArtgid 1 and 2 make both articles project articles, each with its own
            // percentage.
            KingRows.Add("tabProjectArtikel", "pArtArtgid, pArtSoort, pArtBerekenVerkoopprijsObv, pArtDoorbelastPercentage", 1, 1, 1, 15m, 2, 1, 1, 5m);
        }

        [Fact]
        public void TheDialogLoadsTheProjectsOfTheInvoiceAndHandsTheChoiceBack()
        {
            // Presets the choice the dialog should take over when it loads.
            ProcessProject.Instance.ProjectCode = "P1";
            ProcessProject.Instance.SubProjectCode = "P1.1";
            ProcessProject.Instance.ProjectTariffCode = "UUR";
            ProcessProject.Instance.ProjectDescription = "Fundering Hoofdstraat";
            ProcessProject.Instance.ProjectCategories = "bouw";
            var dialog = new NewProjectDialogViewModel();

            // Its last step resets the mouse cursor through WPF's Mouse, which Mono lacks; all the
            // loading has run before it.
            var failure = Record.Exception(() => dialog.LoadedCommand_Execute());
            Assert.Contains("PresentationCore", failure.Message);

            // Every list starts with an empty entry; P2 (Aanbouw) comes before P1 (Nieuwbouw), the
            // opposite of insertion and code order.
            Assert.Equal(new[] { "", "P2", "P1" }, dialog.KingProjectCollection.Select(p => p.ProjectCode));
            // Only the subprojects of the preset project P1 are loaded, sorted into P1.1 and then
            // P1.2.
            Assert.Equal(new[] { "", "P1.1", "P1.2" }, dialog.KingSubProjectCollection.Select(p => p.SubProjectCode));
            Assert.Equal(new[] { "", "MAT", "UUR" }, dialog.KingProjectTariffCollection.Select(t => t.TariffCode));
            // The preset codes, description and categories all reach the dialog.
            Assert.Equal(("P1", "P1.1", "UUR", "Fundering Hoofdstraat", "bouw"), (dialog.KingProject, dialog.KingSubProject, dialog.KingProjectTariff, dialog.Description, dialog.Categories));

            var changes = new System.Collections.Generic.List<string>();
            dialog.PropertyChanged += (s, e) => changes.Add(e.PropertyName);
            // Choosing MAT makes the export write the article description "Materiaal" in place of
            // the preset text.
            dialog.KingProjectTariff = "MAT";
            dialog.ExportToKingCommand.Execute(null);
            Assert.Equal(("P1", "P1.1", "MAT", "Materiaal"), (ProcessProject.Instance.ProjectCode, ProcessProject.Instance.SubProjectCode, ProcessProject.Instance.ProjectTariffCode, ProcessProject.Instance.ProjectDescription));
            Assert.True(dialog.CloseWindow);
            // Closing is announced through PropertyChanged as well as through the property.
            Assert.Contains("CloseWindow", changes);
        }

        [Fact]
        public void AnotherProjectBringsItsOwnSubprojectsAndEveryCodeIsRequired()
        {
            // The dialog is not loaded; its string indexer returns a field's message, which is
            // trimmed because the text carries surrounding whitespace.
            var dialog = new NewProjectDialogViewModel { KingSubProject = "P1.1" };
            Assert.Equal("Projectcode veld moet waarde bevatten", dialog["KingProject"].Trim());
            Assert.Equal("Overige kosten veld moet waarde bevatten", dialog["KingProjectTariff"].Trim());
            // A field that already has a value gives an empty message.
            Assert.Equal("", dialog["KingSubProject"]);

            dialog.KingProject = "P2";
            // Choosing P2 loads only P2's subproject and clears the earlier choice P1.1.
            Assert.Equal(new[] { "", "P2.1" }, dialog.KingSubProjectCollection.Select(p => p.SubProjectCode));
            Assert.Equal("", dialog.KingSubProject);
            // No project leaves the subprojects as they are.
            dialog.KingProject = null;
            Assert.Equal(2, dialog.KingSubProjectCollection.Count);

            // A tariff not in the list leaves no description.
            dialog.KingProjectTariff = "UUR";
            Assert.Null(dialog.Description);

            ProcessProject.Instance.ProjectCode = "P1";
            // Cancelling empties project code, tariff and categories in the singleton, including
            // the P1 set just before.
            dialog.StopEditCommand.Execute(null);
            Assert.Equal(("", "", ""), (ProcessProject.Instance.ProjectCode, ProcessProject.Instance.ProjectTariffCode, ProcessProject.Instance.ProjectCategories));
            Assert.True(dialog.CloseWindow);
        }
    }
}
