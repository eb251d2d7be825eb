/*
 * Runs the random-walk Metropolis sampler on a simple regression and checks the posterior draws of
 * the weight b. RegressionXml writes 300 simulated cases to a CSV file and builds the analysis and
 * model XML. Fitted loads that XML into a ZenraraEngine, whose maximum likelihood fit gives the
 * starting point and the proposal covariances. The sampler reads its setup from static fields of
 * Module1, so the test fills them before any draw: the engine, the parameter counts, the random
 * generator, the 1-based Parameters, the custom and prior objects, the algorithm choice and the
 * archives.
 */
using System;
using System.IO;
using System.Linq;
using PXMLPersist;
using SyleLia;
using Xunit;
using Zenrara.NSBayes;

namespace BayesTools.Tests
{
    /// <summary>The Metropolis sampler on a regression fitted by the engine.</summary>
    public class SamplerTests
    {
        /// <summary>y2 = 2 + 0.5 y1 + error, N cases; the model estimates the weight b, the mean and variance of y1, the intercept and the error variance.</summary>
        internal static string RegressionXml(int n)
        {
            string dir = Path.Combine(Path.GetTempPath(), "bayestools-tests");
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "regression.csv");
            // The fixed seed 7 makes the data file, and so the ML estimates, the same on each run.
            Random r = new Random(7);
            string[] lines = new string[n + 1];
            lines[0] = "y1,y2";
            for (int i = 1; i <= n; i++)
            {
                // NextDouble lies in [0, 1), so u lies in (0, 1] and Log(u) is finite.
                double u = 1 - r.NextDouble(), v = r.NextDouble();
                // Box-Muller: one pair of uniforms gives two independent standard normals, z1 for
                // y1 and z2 for the error.
                double z1 = Math.Sqrt(-2 * Math.Log(u)) * Math.Cos(2 * Math.PI * v), z2 = Math.Sqrt(-2 * Math.Log(u)) * Math.Sin(2 * Math.PI * v);
                double y1 = 1 + z1;
                // The "R" format writes each double so that it parses back to the same value; the
                // error term 0.8 z2 has variance 0.64.
                lines[i] = y1.ToString("R") + "," + (2 + 0.5 * y1 + 0.8 * z2).ToString("R");
            }
            File.WriteAllLines(file, lines);
            CMultigroupModel m = new CMultigroupModel { EstimatingMeans = true };
            CGroup g = m.AddGroup();
            MiscZenraraTypes.CDatabaseFormat format = MiscZenraraTypes.CDatabaseFormat.Ascii;
            string table = "", groupingVariable = "";
            object value = "";
            // The arguments are passed by ref; the file is read as ASCII, with no table or
            // grouping variable.
            g.DataTable.SetDataTable(ref format, ref file, ref table, ref groupingVariable, ref value);
            g.AddObserved().NameOrCaption = "y1";
            g.AddObserved().NameOrCaption = "y2";
            CElement e2 = g.AddUnobserved();
            e2.NameOrCaption = "e2";
            e2.PutValue2NonNumericString("0");
            CElement b = g.AddPath();
            b.Index1 = 1;
            b.Index2 = 2;
            // With the elements added as y1, y2 and e2, this path runs from 1 to 2 and carries the
            // label b, the parameter checked later as Parameters[1].
            b.PutValue1NonNumericString("b");
            CElement e = g.AddPath();
            e.Index1 = 3;
            e.Index2 = 2;
            // The path from element 3 (e2) to y2 is fixed at 1.
            e.PutValue1NonNumericString("1");
            CAnalysisProperties a = new CAnalysisProperties { DiscrepOption = "Ml", UseBiasOption = "ML", MeansInterceptsCheck = true };
            // The analysis XML comes before the model XML inside a single Model root.
            return "<Model>" + a.GetXML() + m.GetXML() + "</Model>";
        }

        private static ZenraraEngine Fitted(string name)
        {
            ZenraraEngine sem = new ZenraraEngine();
            sem.Initialize(Path.Combine(Path.GetTempPath(), "bayestools-tests", name + ".amw"));
            sem.PutXML(RegressionXml(300));
            return sem;
        }

        [Fact]
        public void RandomWalkMetropolisDrawsTheRegressionWeightsPosterior()
        {
            // The sampler set up as CZenraraBayes.SetupSampler does, with the default (flat) prior.
            Module1.ModuleInitialize();
            Module1.Persist = new CBayesPersist();
            ZenraraEngine sem = Fitted("sampler");
            // The ML fit must succeed (0) first, because its estimates become the start point and
            // its covariances the proposal scale.
            Assert.Equal(0, sem.FitModel(1));
            Module1.gSem = sem;
            // The model has no extra parameters, so both counts are equal.
            Module1.gNParam = Module1.gNParamPlus = sem.NumberOfParameters();
            Module1.gNAuxiliaryValues = 2;
            Module1.ARand = new ZenvoNix.CZenraraRanGen();
            Module1.ARand.Initialize(1234);
            // Parameters is indexed from 1, so slot 0 stays empty and the array holds gNParam + 1
            // entries.
            Module1.Parameters = new CParameter[Module1.gNParam + 1];
            for (int j = 1; j <= Module1.gNParam; j++)
            {
                Module1.Parameters[j] = new CParameter();
                Module1.Parameters[j].Init(j);
            }
            Module1.gCustom = new CCustomBayes();
            Module1.gPriorForm = new FrmPriors();
            CMetropolisAlgorithmChooser.SetFinalChoiceForAlgorithm();
            const int n = 1000;
            // The archive has one row per draw and one column per parameter counted from 0, so b
            // is column 0.
            Module1.XArchiveTpose0 = new float[n, Module1.gNParam];
            Module1.AuxiliaryArchive = new float[n, Module1.gNAuxiliaryValues];
            double[] startB1 = new double[Module1.gNParam + 1];
            for (int j = 1; j <= Module1.gNParam; j++)
            {
                startB1[j] = sem.ParameterValue(j);
            }
            int status = 0;
            double fit = 0;
            double[] gradient = null, covariances = null;
            // EvaluateEx2a fills covariances by ref; covariances[0] is used later as the variance
            // of b.
            sem.EvaluateEx2a(ref status, ref fit, ref gradient, ref covariances);
            CMetropolis metro = new CMetropolis();
            Module1.gMetro = metro;
            metro.Initialize(Module1.gNParam);
            // SetSigma takes the start point through ShiftDown, while SetPresentPoint takes the
            // 1-based array as it is.
            metro.SetSigma(covariances, Module1.ShiftDown(startB1));
            metro.SetPresentPoint(startB1);
            for (int i = 1; i <= n; i++)
            {
                metro.NextXMaybeWithGibbs();
                metro.MoveToArchive(i);
            }
            Assert.Equal("b", Module1.Parameters[1].name);
            // Drops the first 200 of the 1000 draws as burn-in and keeps the remaining 800.
            double[] b = Enumerable.Range(200, n - 200).Select(i => (double)Module1.XArchiveTpose0[i, 0]).ToArray();
            double mean = b.Average(), sd = Math.Sqrt(b.Sum(x => (x - mean) * (x - mean)) / (b.Length - 1));
            // With a flat prior and 300 cases the posterior is close to the ML estimate and its standard error.
            Assert.InRange(mean, startB1[1] - 0.02, startB1[1] + 0.02);
            // The posterior SD of b must lie within 30% of the ML standard error,
            // sqrt(covariances[0]).
            Assert.InRange(sd, 0.7 * Math.Sqrt(covariances[0]), 1.3 * Math.Sqrt(covariances[0]));
            Assert.InRange(Module1.GetAcceptanceRate(), 0.2, 0.8);
            sem.Dispose();
        }
    }
}
