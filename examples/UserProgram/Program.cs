// A user program of the engine library: a two-factor model (spatial and verbal ability) fitted by
// maximum likelihood to the test scores in ExampleData.csv. It prints the estimates and the fit,
// and writes the output document ExampleUserProgram.ZenraraOutput beside the program.
using System;
using System.IO;
using SyleLia;

static class Program
{
    static void Main()
    {
        string folder = AppDomain.CurrentDomain.BaseDirectory;
        ZenraraEngine sem = new ZenraraEngine();
        try
        {
            sem.Initialize(Path.Combine(folder, "ExampleUserProgram.amw"));
            sem.Title("Spatial and verbal ability: a two-factor model");
            sem.Standardized();
            sem.Smc();
            sem.BeginGroup(Path.Combine(folder, "ExampleData.csv"));
            sem.AStructure("visperc = (1) spatial + (1) err_v");
            sem.AStructure("cubes = spatial + (1) err_c");
            sem.AStructure("lozenges = spatial + (1) err_l");
            sem.AStructure("paragrap = (1) verbal + (1) err_p");
            sem.AStructure("sentence = verbal + (1) err_s");
            sem.AStructure("wordmean = verbal + (1) err_w");
            // A nonzero return from FitModel counts as failure, and the reason is read from the
            // error description kept by sem.ce; the return skips all printing, but the finally
            // block still disposes the engine.
            if (sem.FitModel(1) != 0)
            {
                Console.WriteLine("The model could not be fitted: " + sem.ce.GetQErrorDescription());
                return;
            }
            // The arrays start as null and are passed by ref, so the engine calls fill them;
            // weights is indexed [row, column] to match the rows and columns name lists.
            double[,] weights = null;
            string[] rows = null, columns = null;
            sem.GetEstimates(ZenraraEngine.TMatrixID.PathsMeansIntercepts, ref weights);
            sem.RowNames(ZenraraEngine.TMatrixID.PathsMeansIntercepts, ref rows);
            sem.ColumnNames(ZenraraEngine.TMatrixID.PathsMeansIntercepts, ref columns);
            Console.WriteLine("Regression weights:");
            // Only nonzero weights are printed, and columns whose names start with err_ are
            // skipped, so the error terms' weights are left out while the fixed weight of 1 on
            // visperc and paragrap still shows.
            for (int i = 0; i < rows.Length; i++)
                for (int j = 0; j < columns.Length; j++)
                    if (weights[i, j] != 0.0 && !columns[j].StartsWith("err_"))
                        Console.WriteLine("  {0,-9} <--- {1,-8} {2,8:F3}", rows[i], columns[j], weights[i, j]);
            double[,] covariances = null;
            sem.GetEstimates(ZenraraEngine.TMatrixID.CovariancesVariances, ref covariances);
            // rows is reused for the covariance matrix, and the inner loop stops at j <= i, so
            // each pair is printed once and the variances come from the diagonal.
            sem.RowNames(ZenraraEngine.TMatrixID.CovariancesVariances, ref rows);
            Console.WriteLine("Variances and covariances:");
            for (int i = 0; i < rows.Length; i++)
                for (int j = 0; j <= i; j++)
                    if (covariances[i, j] != 0.0)
                        Console.WriteLine("  {0,-9} <--> {1,-8} {2,8:F3}", rows[i], rows[j], covariances[i, j]);
            Console.WriteLine("Chi-square = {0:F3}, degrees of freedom = {1}, probability level = {2:F3}", sem.Cmin(), sem.ce.DegreesOfFreedom(), sem.P());
        }
        finally
        {
            sem.Dispose();
        }
        // This line runs only when no exception escapes and the fit succeeded, because the early
        // return also skips it.
        Console.WriteLine("Output: " + sem.TextOutputFileName());
    }
}
