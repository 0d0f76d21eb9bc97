/*
 * Tests the KingDatabase lookups over King's import jobs and free fields. Job writes the three
 * linked rows a job needs: a header, a layout and a job line that share one gid. The tests then
 * read the rows back through LoadKingJobs, the finders by number and by name, and the free-field
 * readers, some of which take the ODBC connection string from the base class.
 */
using System.Linq;
using SELVINIA.Common;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.King
{
    /// <summary>
    /// King's import jobs, a job by type and number or name, and free-field values.
    /// </summary>
    public class KingJobTests : KingTest
    {
        /// <summary>
        /// The layout row reuses gid as its key, and the job line links header and layout by that
        /// gid. kind is the import-type gid from tabImportSoort. File names come from number, so
        /// job 7 gets job7.txt, job7.err and job7.log.
        /// </summary>
        private static void Job(int gid, int number, string description, int log, int kind, string layout)
        {
            KingRows.Add("tabJobKop", "JobkGid, JobkNummer, JobkOmschrijving, JobkLogAanmaken, JobkLogBestandsnaam", gid, number, description, log, $"job{number}.log");
            KingRows.Add("tabImportExportLayout", "IelGid, IelOmschrijving, IelBestandsnaam, IelBestandsnaamFouteRecords", gid, layout, $"job{number}.txt", $"job{number}.err");
            KingRows.Add("tabJobRegel", "jobrJobkGid, jobrImpSoortGid, jobrIelGid", gid, kind, gid);
        }

        [Fact]
        public void JobsOfTheKnownTypesAreListedAfterOneBlankPerType()
        {
            // Writes two import types in one insert: gid 1 is journaal and gid 2 is artikelen.
            KingRows.Add("tabImportSoort", "ImpSoortGid, ImpSoortMenuScriptNaam", 1, "journaal", 2, "artikelen");
            Job(1, 7, "Journaal import", 3, 1, "Journaalposten");
            Job(2, 0, "Journaal nul", 3, 1, "Nul");
            Job(3, 9, "Artikelen", 3, 2, "Artikelen");

            var jobs = KingDatabase.LoadKingJobs();
            // Six entries come before any real job, one per listed type. The only real job listed
            // is number 7; the job numbered 0 and the artikelen job are left out.
            Assert.Equal(new[] { "journaal", "digitaal archiefstukken", "crediteuren", "debiteuren", "grootboekrekeningen", "projectmutaties", "journaal" }, jobs.Select(j => j.ImportType));
            // The combined text pads the number to three digits, so 7 becomes 007. A
            // JobkLogAanmaken of 3 reads as MakeJoblog true.
            Assert.Equal(("007 - Journaalposten", "job7.txt", "job7.err", "job7.log", true), (jobs[6].combined, jobs[6].Filename, jobs[6].ErrorFilename, jobs[6].LogFilename, jobs[6].MakeJoblog));

            // " 7" still finds job 007 of the journal type, but asking for the creditor type finds
            // nothing.
            Assert.Equal("007", KingDatabase.GetKingJobByJobNumber(" 7", KingJobType.Journal, Odbc).Jobnumber);
            Assert.Null(KingDatabase.GetKingJobByJobNumber("7", KingJobType.Creditor, Odbc));
            // The substring "import" finds "Journaal import". "Artikel" occurs only in a job of
            // the artikelen type, so a journal search gives null.
            Assert.Equal("007 - Journaalposten", KingDatabase.GetKingJobByNameContains("import", KingJobType.Journal, Odbc).combined);
            Assert.Null(KingDatabase.GetKingJobByNameContains("Artikel", KingJobType.Journal, Odbc));
        }

        [Fact]
        public void FreeFieldValuesAreReadThroughTheirLabel()
        {
            // Writes the Inkoper label twice for NAW and the Grootboek label once for ART.
            KingRows.Add("tabVrijeRubrieken", "VrLabel, VrBestandOms, VrVeldnaam",
                "Inkoper", "NAW", "VrNAW002002Veld1", "Inkoper", "NAW", "VrNAW002002Veld1", "Grootboek", "ART", "VrART000000Veld3");
            KingRows.Creditor(1, "1001", "Acme BV");
            KingRows.Add("tabNaw", "NawGid", 1);
            KingRows.Add("tabVrNAW002002", "VrNAW002002RecordId, VrNAW002002Veld1", 1, "Piet");
            KingRows.Add("tabArtikel", "ArtGid, ArtCode", 4, "A1");
            KingRows.Add("tabVrART000000", "VrART000000RecordId, VrART000000Veld3", 4, "7000");

            // The list opens with a blank and then names Inkoper once, even though the row appears
            // twice; Grootboek, which belongs to ART, is absent.
            Assert.Equal(new[] { "", "Inkoper" }, KingDatabase.GetVrijerubriekFieldNames().Select(f => f.Name));
            Assert.Equal("VrART000000Veld3", KingDatabase.GetVrijerubriekFieldname("Grootboek", Odbc));
            // Creditor 1001 has NawGidje 1, whose record in tabVrNAW002002 holds Piet. An unknown
            // label gives an empty string.
            Assert.Equal("Piet", KingDatabase.GetCreditorVrijerubriekValue("1001", "Inkoper"));
            Assert.Equal("", KingDatabase.GetCreditorVrijerubriekValue("1001", "Onbekend"));
            // Article A1 has ArtGid 4, which matches RecordId 4 in tabVrART000000.
            Assert.Equal("7000", KingDatabase.GetItemVrijerubriekValue("A1", "Grootboek", Odbc));
        }
    }
}
