/*
 * Builds a small diagram model in code, has the program writer turn it into a VB or Python
 * program, and checks the result. The VB program must compile with the engine library and fit the
 * model, and an equation must skip a covariance that ends at its own variable. The Python program
 * must load the engine through an environment variable. The writer reads the model and the
 * analysis properties from static fields of ModWriteBasic, so every test sets both before calling
 * WriteProgramToFileName.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using CyveTia;
using SyleLia;
using Xunit;
using Zenrara.NSWriteBasic;

public class WriteProgramTests
{
    private static string Folder()
    {
        // All tests share this folder, and data.csv and the programs are overwritten on each run.
        string dir = Path.Combine(Path.GetTempPath(), "write-program-tests");
        Directory.CreateDirectory(dir);
        return dir;
    }

    /// <summary>y depends on x1 and x2; the unique variable of y is unnamed in the diagram.</summary>
    private static PXMLPersist.CMultigroupModel Model(string dataFile)
    {
        var m = new PXMLPersist.CMultigroupModel();
        var g = m.AddGroup();
        g.Name = "Group number 1";
        var format = MiscZenraraTypes.CDatabaseFormat.Unknown;
        string table = "", field = "";
        object value = "";
        g.DataTable.SetDataTable(ref format, ref dataFile, ref table, ref field, ref value);
        var x1 = g.AddObserved(); x1.NameOrCaption = "x1";
        var x2 = g.AddObserved(); x2.NameOrCaption = "x2";
        var y = g.AddObserved(); y.NameOrCaption = "y";
        var e = g.AddUnobserved();
        // The x1 path has no value and stays free, the x2 path is labelled b2, and the path from e
        // is fixed at 1.
        var p1 = g.AddPath(); p1.Index1 = x1.MyIndex; p1.Index2 = y.MyIndex;
        var p2 = g.AddPath(); p2.Index1 = x2.MyIndex; p2.Index2 = y.MyIndex; p2.PutValue1NonNumericString("b2");
        var pe = g.AddPath(); pe.Index1 = e.MyIndex; pe.Index2 = y.MyIndex; pe.PutValue1NonNumericString("1");
        var c = g.AddCovariance(); c.Index1 = x1.MyIndex; c.Index2 = x2.MyIndex;
        var sm = m.AddSubmodel(); sm.Name = "Default model";
        return m;
    }

    [Theory]
    [InlineData("EQUATION")]
    [InlineData("GRAPHIC")]
    [InlineData("PATHCOV")]
    public void TheVbProgramCompilesInTheEditorAndFitsTheDiagramsModel(string syntaxName)
    {
        // A fixed seed gives the same 100 cases on each run, with y = x1 + 0.5 x2 + noise.
        var rnd = new Random(3);
        var data = new System.Text.StringBuilder("x1,x2,y\n");
        for (int i = 0; i < 100; i++)
        {
            double a = rnd.NextDouble(), b = rnd.NextDouble();
            data.AppendLine(a + "," + b + "," + (a + 0.5 * b + rnd.NextDouble()));
        }
        string dataFile = Path.Combine(Folder(), "data.csv");
        File.WriteAllText(dataFile, data.ToString());
        ModWriteBasic.MultigroupModel = Model(dataFile);
        // These criteria are set before each write along with the model.
        ModWriteBasic.AnalysisProperties = new PXMLPersist.CAnalysisProperties { Crit1Text = "1E-05", Crit2Text = "0.001", FisherText = "0" };
        string program = Path.Combine(Folder(), "program.vb");
        var syntax = (ModWriteBasic.syntaxEnum)Enum.Parse(typeof(ModWriteBasic.syntaxEnum), syntaxName);
        ModWriteBasic.WriteProgramToFileName(program, ModWriteBasic.languageEnum.VB, syntax);

        // The program editor compiles it with the engine library beside it.
        CustomCode.ZenraraAssemblies = new[] { "Zenrara.EngineLib.dll" };
        // The script is compiled in memory as VB, with the engine library named above as its
        // reference.
        var compiled = CustomCode.CompileScriptWithReferences(File.ReadAllText(program), CustomCode.Languages.VB);
        Assert.Empty(compiled.Errors);

        Type main = compiled.CompiledAssembly.GetType("MainModule");
        using (var sem = new ZenraraEngine())
        {
            sem.Initialize(Path.Combine(Folder(), "program.amw"));
            sem.NewMethod("suppressoutput");
            // The generated MainModule methods are found by name at any visibility and run with
            // the engine: the properties first, then the model.
            main.GetMethod("AnalysisProperties", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { sem });
            main.GetMethod("ModelSpecification", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { sem });
            Assert.Equal(0, sem.FitAllModels());
            // Two variances, a covariance, two weights and the unique's variance: 6 moments, 6 parameters.
            Assert.Equal(6, sem.NumberOfParameters());
        }
    }

    [Fact]
    public void AnEquationTakesNoTermFromACovarianceEndingAtItsVariable()
    {
        var m = Model(Path.Combine(Folder(), "data.csv"));
        // The last element added is the covariance; moving its second end to 3, y in the order the
        // observed variables were added, makes it run from x1 to y.
        m.Group(1).Element(m.Group(1).NElements).Index2 = 3;
        ModWriteBasic.MultigroupModel = m;
        ModWriteBasic.AnalysisProperties = new PXMLPersist.CAnalysisProperties { Crit1Text = "1E-05", Crit2Text = "0.001", FisherText = "0" };
        string program = Path.Combine(Folder(), "equation.vb");
        ModWriteBasic.WriteProgramToFileName(program, ModWriteBasic.languageEnum.VB, ModWriteBasic.syntaxEnum.EQUATION);
        // The unnamed unique variable is written as u1. The free path has no parentheses, the
        // labelled one has (b2) and the fixed one has (1).
        Assert.Contains("Sem.AStructure(\"y = x1 + (b2) x2 + (1) u1\")", File.ReadAllText(program));
    }

    [Fact]
    public void ThePythonProgramReferencesTheEngineThroughTheProgramFolderVariable()
    {
        ModWriteBasic.MultigroupModel = Model(Path.Combine(Folder(), "data.csv"));
        ModWriteBasic.AnalysisProperties = new PXMLPersist.CAnalysisProperties { Crit1Text = "1E-05", Crit2Text = "0.001", FisherText = "0" };
        string program = Path.Combine(Folder(), "program.py");
        ModWriteBasic.WriteProgramToFileName(program, ModWriteBasic.languageEnum.PYTHON, ModWriteBasic.syntaxEnum.PATHCOV);

        // The program starts it with the variables that the program itself sets.
        ClassLibrary1.Su.CreateProcessEnvironmentVariables();
        // Captures the environment variable's name and the file named after the slash in the
        // program's clr.AddReference line.
        Match m = Regex.Match(File.ReadAllText(program), @"clr\.AddReference\(str\(os\.getenv\('(\w+)'\)\) \+ '/([^']+)'\)");
        Assert.True(m.Success);
        string folder = Environment.GetEnvironmentVariable(m.Groups[1].Value);
        Assert.NotNull(folder);
        // The referenced file must exist in the folder that the variable names.
        Assert.True(File.Exists(Path.Combine(folder, m.Groups[2].Value)));
    }
}
