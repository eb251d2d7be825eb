/*
 * Tests the Gibbs imputer end to end. Each test writes a small comma file and builds its Gibbs
 * groups from it through a recode file. It then drives imputation, group-membership draws or
 * plotting, and checks the groups, the translated data file or the plot data. Imputer must run
 * first in every test, because it creates the groups that the static CGibbsGroup and ModGibbs
 * calls read. Clustering settings are static, so the tests that turn them on reset them in finally
 * blocks.
 */
using System;
using System.IO;
using System.Reflection;
using ClassLibrary1;
using LD;
using MiscZenraraTypes;
using PImputerMC;
using Xunit;
using ZenvoNix;

public class ImputerTests
{
    /// <summary>As the recode editor does it: a recode file over the data, its substitution, the raw data handed over, the group made.</summary>
    private static CImputerMC Imputer(string csv, CDataView view)
    {
        // Every call rewrites data.csv and the recode file in the same temp folder, so the tests
        // rely on running one after another, as xUnit runs the tests of one class.
        string dir = Path.Combine(Path.GetTempPath(), "imputer-tests");
        Directory.CreateDirectory(dir);
        string data = Path.Combine(dir, "data.csv");
        File.WriteAllText(data, csv);
        view.ConnectionString = "Text";
        view.DbaseName = data;
        view.FileName = data;
        view.TableName = "data";
        string recode = Path.Combine(dir, "data.ZenraraRecode");
        view.DoSerialize(recode);

        CDbfile db = new CDbfile(null, "dbLocal");
        db.ngroups += 1;
        db.DbNeed(db.ngroups);
        CDatabaseFormat format = 0;
        string file = recode;
        CAmyFile.SubstituteForAmyFile(ref db.dbDefaultConnect, db.ag[1].Dbci, ref format, ref file, 1);
        DbfileModule2.WriteZenraraZ(db.ag[1]);
        CImputerMC imputer = new CImputerMC();
        imputer.MakeNewGibbsGroup(db.ag[1].Dbci.AmyFileName);
        // With clustering on, this is called a second time; the clustering tests then read Gibbs
        // groups 1 and 2.
        if (CGibbsGroup.FlagClustering) imputer.MakeNewGibbsGroup(db.ag[1].Dbci.AmyFileName);
        return imputer;
    }

    [Fact]
    public void MissingValuesAreDrawnFromTheirConditionalNormalAndBoundedOnesStayInBounds()
    {
        CDataView view = new CDataView();
        view.AddGenericVariable("x");
        CDataView.CVariableGroup y = view.AddGenericVariable("y");
        y.translationFamily = CDataView.EnumTranslationFamily.Custom;
        y.NumberOfTranslations = 1;
        y.translations[0].untranslated = "7";
        // A raw 7 in y is translated to <0, and the translated file below writes it as 0>.
        y.translations[0].translated = "<0";
        CImputerMC imputer = Imputer("x,y\n1.5,\n1.5,7\n-1,0.5\n0.25,-0.5\n", view);

        CGibbsGroup g = CGibbsGroup.GetGibbsGroupB1(1);
        Assert.Equal(4, g.GetSampleSize());
        Assert.Equal("y", g.VariableName(2));
        string[] shown = File.ReadAllLines(CDataView.TranslatedDataFileName);
        // The first line gives the counts of cases and variables, 4 and 2; the empty y of case 1
        // is written as *.
        Assert.Equal(new[] { "4\t2", "x\ty", "1.5\t*", "1.5\t0>", "-1\t0.5", "0.25\t-0.5" }, shown);

        CZenraraRanGen rng = new CZenraraRanGen();
        rng.Initialize(12345);
        double[] means = null, cov = null;
        CGibbsGroup.InitializeMoments_B0(ref means, ref cov, 2);
        // cov[1] is taken as the covariance of x and y. For zero means and unit variances, the
        // asserted 1.2 and 0.36 are 0.8 × 1.5 and 1 − 0.8², the moments of y given x = 1.5.
        cov[1] = 0.8;
        // Over 4000 draws the standard error of the mean is about √(0.36/4000) ≈ 0.0095, so the
        // 0.05 margins below are about five of those.
        int n = 4000;
        double sumMissing = 0, sumSquares = 0, maxBounded = double.MinValue, value = 0;
        int completed = 0;
        g.ImputationComplete += gg => completed++;
        for (int k = 0; k < n; k++)
        {
            g.Impute_B0(1, means, cov, rng);
            ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(1, 1, 2, ref value));
            sumMissing += value;
            sumSquares += value * value;
            // Case 2's y is the bounded cell, so every draw must stay below zero.
            ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(1, 2, 2, ref value));
            maxBounded = Math.Max(maxBounded, value);
        }
        double mean = sumMissing / n;
        Assert.InRange(mean, 1.2 - 0.05, 1.2 + 0.05);
        Assert.InRange(sumSquares / n - mean * mean, 0.36 - 0.05, 0.36 + 0.05);
        Assert.True(maxBounded < 0);
        Assert.Equal(n, completed);

        int type = -1;
        ModGibbs.ECheck(ModGibbs.gib.DS_ConstraintTypeScalar(1, 3, 1, ref type));
        Assert.Equal((int)ConstraintType.ConstantData, type);
        double[] sampleMeans = new double[2], sampleCov = new double[3];
        g.GetSampleMoments_B0(sampleMeans, sampleCov, 0);
        // (1.5 + 1.5 − 1 + 0.25) / 4 = 0.5625, the mean of the observed x.
        Assert.Equal((1.5 + 1.5 - 1 + 0.25) / 4, sampleMeans[0], 10);
        // There is no case 5, so the call returns a nonzero code; it is not passed to ECheck.
        Assert.NotEqual(0, ModGibbs.gib.DS_DataScalar(1, 5, 1, ref value));
        imputer.Dispose();
        Assert.Equal(0, ModGibbs.colGroups.Count);
    }

    [Fact]
    public void ClusteringAssignsCasesOfUnknownGroupToTheNearerGroup()
    {
        // Imputer reads FlagClustering, so these static settings are set before it is called and
        // reset in finally.
        CGibbsGroup.FlagClustering = true;
        CGibbsGroup.NGroups = 2;
        CGibbsGroup.GroupingVariableName = "g";
        CGibbsGroup.GroupingVariableType = 1;
        CGibbsGroup.GroupValuesString = new[] { "a", "b" };
        try
        {
            CDataView view = new CDataView();
            view.AddGenericVariable("x");
            // Cases 1 and 2 are in groups a and b; the last three have no group and lie near −5 or
            // 5.
            CImputerMC imputer = Imputer("g,x\na,-5\nb,5\n,4.8\n,-5.2\n,5.1\n", view);
            double[,] probabilities = null;
            int[] ids = null;
            CGibbsGroup.SetIGMCDelegate((p, i) => { probabilities = p; ids = i; });
            double[] pi = new double[2];
            CZenraraRanGen rng = new CZenraraRanGen();
            rng.Initialize(7);
            CGibbsGroup.ImputeGroupMembership(new[] { 1.0, 1.0 }, pi, new[] { new[] { -5.0 }, new[] { 5.0 } }, new[] { new[] { 1.0 }, new[] { 1.0 } }, rng);
            // Known cases keep their groups; 4.8 and 5.1 go to group 2 and −5.2 to group 1.
            Assert.Equal(new[] { 1, 2, 2, 1, 2 }, ids);
            Assert.Equal(1.0, probabilities[0, 0]);
            // Read as [group, case] from zero, [0,0] is known case 1's chance of group a and [1,2]
            // is case 3's chance of group b. For 4.8 the log odds of b over a are (9.8² − 0.2²) /
            // 2 = 48.
            Assert.True(probabilities[1, 2] > 0.99);
            Assert.Equal(1.0, pi[0] + pi[1], 10);
            Assert.Equal(2, CGibbsGroup.GetGibbsGroupB1(1).GetSampleSize());
            Assert.Equal(3, CGibbsGroup.GetGibbsGroupB1(2).GetSampleSize());
            int total = 0;
            ModGibbs.ECheck(ModGibbs.gib.DS_GetGroupOneTotalSampleSize(ref total));
            Assert.Equal(5, total);
            CGibbsGroup.SetIGMCDelegate(null);
            imputer.Dispose();
        }
        finally
        {
            CGibbsGroup.FlagClustering = false;
            CGibbsGroup.NGroups = 0;
        }
    }

    [Fact]
    public void PosteriorPredictiveWindowShowsMissingAndBoundedCellsAsMarked()
    {
        CDataView view = new CDataView();
        view.AddGenericVariable("x");
        CDataView.CVariableGroup y = view.AddGenericVariable("y");
        y.translationFamily = CDataView.EnumTranslationFamily.Custom;
        y.NumberOfTranslations = 1;
        y.translations[0].untranslated = "7";
        y.translations[0].translated = "0<<1";
        view.AddGenericVariable("v1");
        CImputerMC imputer = Imputer("x,y\n1.5,\n2.5,7\n", view);
        Assert.Equal(new[] { "2\t3", "x\ty\tv1", "1.5\t*\t*", "2.5\t0<<1\t*" }, File.ReadAllLines(CDataView.TranslatedDataFileName));
        imputer.ShowPlots(null);
        // Row 0 holds variable names and column 0 case numbers; a bounded cell shows only its <<,
        // and a missing cell shows *.
        Assert.Equal("y", imputer.TestGetPosteriorPredictiveGridEntry(0, 2));
        Assert.Equal("2", imputer.TestGetPosteriorPredictiveGridEntry(2, 0));
        Assert.Equal("1.5", imputer.TestGetPosteriorPredictiveGridEntry(1, 1));
        Assert.Equal("*", imputer.TestGetPosteriorPredictiveGridEntry(1, 2));
        Assert.Equal("<<", imputer.TestGetPosteriorPredictiveGridEntry(2, 2));
        imputer.Dispose();
    }

    [Fact]
    public void AJointPlotOfAnOrdinaryVariableAndAGroupProbabilityTakesBoth()
    {
        CGibbsGroup.FlagClustering = true;
        CGibbsGroup.NGroups = 2;
        CGibbsGroup.GroupingVariableName = "g";
        CGibbsGroup.GroupingVariableType = 1;
        CGibbsGroup.GroupValuesString = new[] { "a", "b" };
        CImputerMC imputer = null;
        IDisposable plotter = null;
        try
        {
            CDataView view = new CDataView();
            view.AddGenericVariable("x");
            imputer = Imputer("g,x\na,-5\nb,5\n,4.8\n", view);
            CGibbsGroup group = CGibbsGroup.GetGibbsGroupB1(1);
            // As the pick window does it for a Ctrl pick of two cells: case 1 of x, and case 1 of the first group probability.
            plotter = (IDisposable)Activator.CreateInstance(typeof(CImputerMC).Assembly.GetType("PImputerMC.CDataPosterior"), group.GetNVariables());
            void Call(string name, params object[] args) => plotter.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic).Invoke(plotter, args);
            Call("SetCase1Number", 1);
            Call("SetCase2Number", 1);
            Call("SetVariable1NumberAndName", 1, "x");
            // Numbers past the group's own variables select group probabilities, so NVariables + 1
            // is the first one, named p1.
            Call("SetVariable2NumberAndName", group.GetNVariables() + 1, "p1");
            Call("SetGibbsGroup", group);
            Call("InitBivariate");
            CZenraraRanGen rng = new CZenraraRanGen();
            rng.Initialize(7);
            CGibbsGroup.ImputeGroupMembership(new[] { 1.0, 1.0 }, new double[2], new[] { new[] { -5.0 }, new[] { 5.0 } }, new[] { new[] { 1.0 }, new[] { 1.0 } }, rng);
            // Case 1 has x = −5 and is known to be in group a, so its probability for the first
            // group is 1.
            Assert.Equal(new[] { -5.0 }, FrmPosterior.GetInstance.mX);
            Assert.Equal(new[] { 1.0 }, FrmPosterior.GetInstance.mY);
            // Then a plain pick of x alone, which reuses that plotter; the window redraws at most five times a second.
            Call("InitUnivariate");
            // 250 ms is longer than the 200 ms between redraws, so the next draw can redraw the
            // window.
            System.Threading.Thread.Sleep(250);
            CGibbsGroup.ImputeGroupMembership(new[] { 1.0, 1.0 }, new double[2], new[] { new[] { -5.0 }, new[] { 5.0 } }, new[] { new[] { 1.0 }, new[] { 1.0 } }, rng);
            Assert.Equal(new[] { -5.0 }, FrmPosterior.GetInstance.mX);
        }
        finally
        {
            plotter?.Dispose();
            imputer?.Dispose();
            CGibbsGroup.FlagClustering = false;
            CGibbsGroup.NGroups = 0;
        }
    }
}
