using System;
using System.IO;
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

    [Fact]
    public void BestOneSearchKeepsTheBestFitForEachNumberOfParameters()
    {
        using (ZenraraEngine sem = TwoOptionalPaths())
        {
            BranchBound.gSem = sem;
            BranchBound.gNGraphicsModels = 1;
            BranchBound.gGraphicsModels = new CGraphicsModel[] { null, new CGraphicsModel { Name = "Default model", Constraints = "", NonOptionalParameters = 4 } };
            BranchBound.gCurrentGraphicsModel = 1;
            BranchBound.gProjectedNmodels = 4;
            BranchBound.StopPending = false;
            ModSpecSearch.NOptional = 2;
            ModSpecSearch.gNSampleMoments = 6;
            ModSpecSearch.Current_NBest = 1;
            ModSpecSearch.Current_MaxOptional = 0;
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
}
