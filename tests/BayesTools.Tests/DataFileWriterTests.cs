/*
 * Writes completed-data files through CDataFileWriter and sample files through
 * CDataSimulationDataFileWriter into a shared temp folder, then compares the lines read back with
 * the expected tab-separated text. It also checks that an out-of-range imputation option is
 * dropped and that simulation sample sizes survive a write and a read. Each writer takes
 * WriteHeader before the records for a file, and another WriteHeader call with a different path
 * switches files. The column names STR_CASENO, STR_IMPUTENO and STR_CASEWT are static, so every
 * writer uses whatever a test set last. The settings test puts the user's settings file back as it
 * found it.
 */
using System.IO;
using System.Text;
using Xunit;
using Zenrara.NSImputation;
using Zenrara.NSSimulation;

namespace BayesTools.Tests
{
    /// <summary>The completed-data files of data imputation and the sample files of data simulation, as text.</summary>
    public class DataFileWriterTests
    {
        /// <summary>
        /// Deletes any file left by an earlier run, because returning to a file appends and a stale
        /// file would put old lines before the expected ones.
        /// </summary>
        private static string TempFile(string name)
        {
            string dir = Path.Combine(Path.GetTempPath(), "bayestools-tests");
            Directory.CreateDirectory(dir);
            string f = Path.Combine(dir, name);
            File.Delete(f);
            return f;
        }

        [Fact]
        public void CompletedDataSetsFollowEachOtherInTheirGroupsUnicodeFile()
        {
            string file = TempFile("completed.txt");
            string other = TempFile("other.txt");
            // These names are static, so they reach every writer and must be set before
            // WriteHeader; they become the last three header fields.
            CDataFileWriter.STR_CASENO = "CaseNo";
            CDataFileWriter.STR_IMPUTENO = "ImputeNo";
            CDataFileWriter.STR_CASEWT = "CaseWt";
            int[] types = { 0, 0 };
            // With this map the expected lines show x taken from the model values (1.25, -3, 7)
            // and y taken from the data (2.5, 4).
            int[] map = { 0, 1, -1 };
            // Record two's y equals this value, and it comes out as an empty field between two
            // tabs.
            const double missing = -1.79E+308;
            using (CDataFileWriter w = new CDataFileWriter())
            {
                Assert.Equal(0, w.WriteHeader(0, "data.ZenraraRecode", file, new[] { "x", "y" }, types, true, true, true));
                // The first argument shows up in the ImputeNo column and the fifth in CaseNo; with
                // no weights given, CaseWt is 1, so this record gives "1.25\t2.5\t1\t1\t1".
                w.WriteDataRecord(1, types, new[] { 0.0, 2.5 }, null, 1, new[] { 1.25 }, map, missing);
                w.WriteDataRecord(1, types, new[] { 0.0, missing }, null, 2, new[] { -3.0 }, map, missing);
                Assert.Equal(0, w.WriteHeader(0, "data.ZenraraRecode", other, new[] { "z" }, new[] { 0 }, true, true, true));
                // Another group's file, then back to the first: appended, with no second header.
                Assert.Equal(0, w.WriteHeader(0, "data.ZenraraRecode", file, new[] { "x", "y" }, types, true, true, true));
                // Imputation 2, case 1 lands as the fourth line, after the two earlier records,
                // and no second header line comes before it.
                w.WriteDataRecord(2, types, new[] { 0.0, 4.0 }, null, 1, new[] { 7.0 }, map, missing);
            }
            // Model values replace mapped columns; missing values of unmapped columns stay empty.
            Assert.Equal(new[] { "x\ty\tCaseNo\tImputeNo\tCaseWt", "1.25\t2.5\t1\t1\t1", "-3\t\t2\t1\t1", "7\t4\t1\t2\t1" },
                File.ReadAllLines(file, Encoding.Unicode));
            // A file that cannot be made is reported, not thrown.
            using (CDataFileWriter w = new CDataFileWriter())
            {
                // The path runs through an existing file as if it were a folder, so the file
                // cannot be created and WriteHeader returns 1.
                Assert.Equal(1, w.WriteHeader(0, "", Path.Combine(file, "no-such-folder", "f.txt"), new[] { "x" }, new[] { 0 }, true, true, true));
            }
        }

        [Fact]
        public void CompletedDataFileTakenUpAgainAfterAnotherFileFailedGetsItsRecords()
        {
            string file = TempFile("reopened.txt");
            CDataFileWriter.STR_CASENO = "CaseNo";
            CDataFileWriter.STR_IMPUTENO = "ImputeNo";
            CDataFileWriter.STR_CASEWT = "CaseWt";
            int[] types = { 0 };
            int[] map = { 0, 1 };
            using (CDataFileWriter w = new CDataFileWriter())
            {
                Assert.Equal(0, w.WriteHeader(0, "data.ZenraraRecode", file, new[] { "x" }, types, true, true, true));
                // The last argument is the missing-value code; 0.5 is not missing, so it is
                // written as it is.
                w.WriteDataRecord(1, types, new[] { 0.5 }, null, 1, new[] { 0.5 }, map, -1.79E+308);
                // Another group's file cannot be made; the first file is then taken up again.
                Assert.Equal(1, w.WriteHeader(0, "data.ZenraraRecode", Path.Combine(file, "no-such-folder", "f.txt"), new[] { "x" }, types, true, true, true));
                // After the failed header returns 1, the writer takes the first file up again,
                // returns 0 and adds no new header line, so the second record follows the first.
                Assert.Equal(0, w.WriteHeader(0, "data.ZenraraRecode", file, new[] { "x" }, types, true, true, true));
                w.WriteDataRecord(2, types, new[] { 1.5 }, null, 1, new[] { 1.5 }, map, -1.79E+308);
            }
            Assert.Equal(new[] { "x\tCaseNo\tImputeNo\tCaseWt", "0.5\t1\t1\t1", "1.5\t1\t2\t1" }, File.ReadAllLines(file, Encoding.Unicode));
        }

        [Fact]
        public void ImputationOptionsOutsideTheirRangeAreNotKept()
        {
            // Kept for comparison after OK: entering 2 as the RMax text must leave the stored
            // option unchanged.
            double rMax = AF.Options.ImputationOptions.RMax;
            using (frmDataImputationOptions form = new frmDataImputationOptions())
            {
                form.Show();
                form.Init();
                form.TextBoxRmax.Text = "2";
                form.cmdOK.PerformClick();
                Assert.Equal(rMax, AF.Options.ImputationOptions.RMax);
            }
        }

        [Fact]
        public void SimulatedSamplesAreTabSeparatedWithGroupAndSampleNumber()
        {
            string file = TempFile("simulated.txt");
            using (CDataSimulationDataFileWriter w = new CDataSimulationDataFileWriter())
            {
                // WriteHeader is called again before each sample with the same path, yet the file
                // keeps a single header line, with GroupName and SampleNo after the variable
                // names.
                w.WriteHeader(file, new[] { "y1", "y2" }, "GroupName", false, true);
                // The first argument becomes SampleNo and the last the group column; -2.0 is
                // written as -2.
                w.WriteModelRecord(1, new[] { 0.5, -2.0 }, "number_1");
                w.WriteHeader(file, new[] { "y1", "y2" }, "GroupName", false, true);
                w.WriteModelRecord(2, new[] { 1.0, 3.0 }, "number_1");
            }
            Assert.Equal(new[] { "y1\ty2\tGroupName\tSampleNo", "0.5\t-2\tnumber_1\t1", "1\t3\tnumber_1\t2" }, File.ReadAllLines(file));
        }

        /// <summary>The data simulation window keeps each group's sample size in its settings file for the next run.</summary>
        [Fact]
        public void SimulationSampleSizesAreSavedAndReadBack()
        {
            string path = ClassLibrary1.Su.GetConfigFilesFolder() + "Simlation.ZenraraConfig2";
            // The file's text before the test, or null if there is none, lets the finally block
            // restore it.
            string before = File.Exists(path) ? File.ReadAllText(path) : null;
            Zenrara.NSSimulation.CConfig config = Zenrara.NSSimulation.CConfig.DataSimulationConfig;
            // The in-memory list is kept as well, because the shared DataSimulationConfig object
            // would otherwise still hold 120 and 80 after the test.
            System.Collections.Generic.List<string> sizes = config.SampleSizes;
            try
            {
                config.SampleSizes = new System.Collections.Generic.List<string> { "120", "80" };
                config.WriteConfiguration();
                // GetConfiguration must return the sizes written by WriteConfiguration, in the
                // same order.
                Assert.Equal(new[] { "120", "80" }, Zenrara.NSSimulation.CConfig.GetConfiguration().SampleSizes);
            }
            finally
            {
                config.SampleSizes = sizes;
                // Deleting the file when there was none, or writing the old text back, leaves the
                // settings as they were even when the assertion fails.
                if (before == null) File.Delete(path); else File.WriteAllText(path, before);
            }
        }
    }
}
