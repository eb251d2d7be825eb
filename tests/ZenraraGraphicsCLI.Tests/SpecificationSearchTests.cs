using System;
using System.IO;
using System.Linq;
using System.Reflection;
using SyleLia;
using Xunit;
using Zenrara.NSSpecSearch;

public class SpecificationSearchTests
{
    /// <summary>
    /// y = (jla_1) x1 + (jla_2) x2 + (1) e with x1 and x2 correlated, as the search specifies a
    /// diagram with two optional arrows; y depends strongly on x1 and weakly on x2.
    /// </summary>
    private static ZenraraEngine TwoOptionalPaths()
    {
        string dir = Path.Combine(Path.GetTempPath(), "spec-search-tests");
        Directory.CreateDirectory(dir);
        var rnd = new Random(1);
        var data = new System.Text.StringBuilder("x1,x2,y\n");
        for (int i = 0; i < 200; i++)
        {
            double a = rnd.NextDouble(), b = rnd.NextDouble();
            data.AppendLine(a + "," + b + "," + (2 * a + 0.2 * b + rnd.NextDouble()));
        }
        File.WriteAllText(Path.Combine(dir, "data.csv"), data.ToString());
        var sem = new ZenraraEngine();
        sem.Initialize(Path.Combine(dir, "search.amw"));
        sem.NewMethod("suppressoutput");
        sem.EnableDisplay(false);
        sem.BeginGroup(Path.Combine(dir, "data.csv"));
        sem.AStructure("y = (jla_1) x1 + (jla_2) x2 + (1) e");
        sem.AStructure("x1 <> x2");
        sem.Model("Default model", "");
        return sem;
    }

    /// <summary>The set-up that PrepareForSearch makes for this model: 2 optional paths, 4 other parameters, 6 sample moments.</summary>
    private static void SetUp(ZenraraEngine sem, int nBest)
    {
        BranchBound.gSem = sem;
        BranchBound.gNGraphicsModels = 1;
        BranchBound.gGraphicsModels = new CGraphicsModel[] { null, new CGraphicsModel { Name = "Default model", Constraints = "", NonOptionalParameters = 4 } };
        BranchBound.gCurrentGraphicsModel = 1;
        BranchBound.gProjectedNmodels = 4;
        BranchBound.StopPending = false;
        ModSpecSearch.NOptional = 2;
        ModSpecSearch.gNSampleMoments = 6;
        ModSpecSearch.AicFactor = 2;
        ModSpecSearch.gPValueAvailable = true;
        ModSpecSearch.Current_NBest = nBest;
        ModSpecSearch.Current_MaxOptional = 0;
    }

    [Fact]
    public void AllSubsetsSearchListsTheFourCandidatesRankedByDiscrepancy()
    {
        using (ZenraraEngine sem = TwoOptionalPaths())
        {
            SetUp(sem, 0);
            BranchBound.gNModels = 0;
            BranchBound.Exhaustive = new CFunctionValue[4 + BranchBound.NPotentialBenchmarks + 1];
            BranchBound.AcrossSuper(new int[3], 2, 0);

            // The results window as SpecSearchMain and Load set it up, but for the diagram (benchmarks not fitted).
            ModSpecSearch.NewBenchmarks();
            ModSpecSearch.ColumnInfo = new CColumnStuff[14];
            for (int i = 1; i <= 13; i++) ModSpecSearch.ColumnInfo[i] = new CColumnStuff();
            FrmSpecSearch f = FrmSpecSearch.DefInstance;
            ModSpecSearch.gVS = f.Grid1;
            ModSpecSearch.InitStrings();
            f.FitMeasuresInit();
            foreach (string step in new[] { "ResizeArrays", "SetupTheGrid", "SetupOverallGridFonts" })
                typeof(FrmSpecSearch).GetMethod(step, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(f, null);
            // Re-sorting an empty list (an option changed before any search) leaves the grid drawing.
            f.MakeSortingColumn();
            ModSpecSearch.Default_OptionAIC = ModSpecSearch.OPTIONAIC_ZEROBASED;
            BranchBound.DisplayOnGrid(1);
            f.SortByColumn((int)FrmSpecSearch.EnumFitMeasure.colCMin);

            Assert.Equal(5, f.Grid1.Rows.Count);
            Assert.True(f.Grid1.Redraw);
            // Models are numbered in the order searched: all free, jla_1 = 0, both = 0, jla_2 = 0.
            int[] model = new int[5], df = new int[5];
            double[] c = new double[5], aic = new double[5];
            for (int r = 1; r <= 4; r++)
            {
                model[r] = Convert.ToInt32(f.Grid1[r, (int)FrmSpecSearch.EnumFitMeasure.colModel]);
                df[r] = Convert.ToInt32(f.Grid1[r, (int)FrmSpecSearch.EnumFitMeasure.colDF]);
                c[r] = Convert.ToDouble(f.Grid1[r, (int)FrmSpecSearch.EnumFitMeasure.colCMin]);
                aic[r] = Convert.ToDouble(f.Grid1[r, (int)FrmSpecSearch.EnumFitMeasure.colAIC]) - c[r] - 2 * (6 - df[r]);
            }
            // AIC = C + 2 q, shown less its smallest value.
            Assert.All(aic.Skip(1), x => Assert.Equal(aic[1], x, 6));
            Assert.Equal(0, Enumerable.Range(1, 4).Min(r => c[r] + 2 * (6 - df[r])) + aic[1], 6);
            Assert.Equal(new[] { 0, 1, 4, 2, 3 }, model);
            Assert.Equal(new[] { 0, 0, 1, 1, 2 }, df);
            Assert.True(c[1] < 1e-6 && c[1] < c[2] && c[2] < c[3] && c[3] < c[4]);
            Assert.Equal(ZenraraEngine.ChiSquareProbability(c[2], 1), Convert.ToDouble(f.Grid1[2, (int)FrmSpecSearch.EnumFitMeasure.colP]), 9);

            // Shown again (as the Options' show-benchmark boxes do), the list keeps the user's sort.
            BranchBound.DisplayOnGrid(f.LatestSortCol);
            Assert.Equal(new[] { 0, 1, 4, 2, 3 }, Enumerable.Range(0, 5).Select(r => r == 0 ? 0 : Convert.ToInt32(f.Grid1[r, (int)FrmSpecSearch.EnumFitMeasure.colModel])));
        }
    }

    [Fact]
    public void BestOneSearchKeepsTheBestFitForEachNumberOfParameters()
    {
        using (ZenraraEngine sem = TwoOptionalPaths())
        {
            SetUp(sem, 1);
            BranchBound.ReDimBestN();

            BranchBound.AcrossSuper(new int[3], 2, 0);

            CFunctionValue all = BranchBound.WorstOfBest(6), one = BranchBound.WorstOfBest(5), none = BranchBound.WorstOfBest(4);
            Assert.Equal("", all.y_PackedSubset);
            Assert.True(all.y_Value < 1e-6);
            // Of the two models with one optional path fixed at zero, the one without the weak path fits best.
            Assert.Equal("\u0002", one.y_PackedSubset);
            Assert.Equal("\u0001\u0002", none.y_PackedSubset);
            Assert.True(0 < one.y_Value && one.y_Value < none.y_Value);
            Assert.Equal(5, one.y_NParameters);
            Assert.Equal(4, BranchBound.NDo);
        }
    }

    [Fact]
    public void AnnealingWithTwoOptionalPathsListsTheBestModelOfEachSize()
    {
        using (ZenraraEngine sem = TwoOptionalPaths())
        {
            SetUp(sem, 0);
            BranchBound.gNModels = 0;
            BranchBound.Exhaustive = new CFunctionValue[4 + BranchBound.NPotentialBenchmarks + 1];

            ModStepwise.SimulatedAnnealing();

            // One model for each number of optional paths left free: none, one (the strong path x1), both.
            Assert.Equal(3, BranchBound.gNModels);
            Assert.Equal(new[] { "\u0001\u0002", "\u0002", "" }, Enumerable.Range(1, 3).Select(i => BranchBound.Exhaustive[i].y_PackedSubset));
        }
    }

    [Fact]
    public void ScreePlotOfTwoTiedSmallestModelsShowsOnlyTheChangeItComputed()
    {
        ModSpecSearch.ColumnInfo = new CColumnStuff[14];
        for (int i = 1; i <= 13; i++) ModSpecSearch.ColumnInfo[i] = new CColumnStuff();
        FrmSpecSearch f = FrmSpecSearch.DefInstance;
        f.FitMeasuresInit();
        f.Grid1.Cols.Count = 14;
        f.Grid1.Rows.Count = 1;
        f.Grid1.Rows.Count = 4;
        // Models 1 and 2 tie at 4 parameters; model 3 has 6 parameters and C 5.
        double[] q = { 4, 4, 6 }, c = { 10, 10, 5 };
        for (int r = 1; r <= 3; r++)
        {
            f.Grid1[r, (int)FrmSpecSearch.EnumFitMeasure.colModel] = r;
            f.Grid1[r, (int)FrmSpecSearch.EnumFitMeasure.colParams] = q[r - 1];
            f.Grid1[r, (int)FrmSpecSearch.EnumFitMeasure.colCMin] = c[r - 1];
        }
        FrmPlot p = FrmPlot.DefInstance;
        p.chart1Scree.ChartGroups[0].ChartData.SeriesList.AddNewSeries();

        p.DrawBestFitOrScreePlot(p.chart1Scree, (int)FrmSpecSearch.EnumFitMeasure.colCMin, true);

        // One change: C falls by 5 over 2 parameters, at 6 parameters.
        var s = p.chart1Scree.ChartGroups[0].ChartData.SeriesList[0];
        Assert.Equal(1, s.Length);
        Assert.Equal(6.0, Convert.ToDouble(s.X[0]));
        Assert.Equal(2.5, Convert.ToDouble(s.Y[0]));
    }

    [Fact]
    public void RmseaHasNoValueForAModelWithoutDegreesOfFreedom()
    {
        ModSpecSearch.FSaturated = new CFunctionValue { y_Status = 0 };
        ModSpecSearch.GrandNMinusR = 100;
        Assert.Equal(0.2, ModSpecSearch.Rmsea(50, 10), 12);
        // A just-identified candidate fits to about zero: no RMSEA (was Infinity).
        Assert.True(ModSpecSearch.Rmsea(1e-9, 0) < 0);
    }

    [Fact]
    public void ProgressEventsAreHeededAgainWhenTheIgnorerIsLeft()
    {
        int before = ModSpecSearch.IgnorePDEventsCounter;
        using (new CPDEventsIgnorer())
        {
            Assert.Equal(before + 1, ModSpecSearch.IgnorePDEventsCounter);
        }
        Assert.Equal(before, ModSpecSearch.IgnorePDEventsCounter);
    }
}
