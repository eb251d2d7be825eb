/*
 * Builds a Python or VB script that recreates the current model and its analysis settings as calls
 * on a ZenraraEngine object named Sem. OldSubMain fetches the model XML through
 * GetXmlFromZenraraGraphics, loads it into the shared MultigroupModel and AnalysisProperties, and
 * asks for a file name in FrmWriteProgram. It then calls WriteProgramToFileName, which opens the
 * shared writer and emits four parts in order: a header, a ModelSpecification routine, an
 * AnalysisProperties routine, and a footer whose main code calls both routines. Every Sw* helper
 * writes to the static writer. Q, SwWriteIndent2 and MStructure take the target language from
 * outputLanguage, so they only work inside WriteProgramToFileStream.
 */
using System;
using System.IO;
using System.Diagnostics;

using Zenrara;

using System.Windows.Forms;

namespace Zenrara.NSWriteBasic {
    internal static class ModWriteBasic
{
        /// <summary>
        /// Indentation units of four, eight and twelve spaces. The Sw* helpers add these on top of
        /// the per-language base indent from IndentString.
        /// </summary>
        const string Tab1 = "    ";
        const string Tab2 = "        ";
        const string Tab3 = "            ";
               /// <summary>
               /// Numbering starts at 1, so VB is 2. WriteHeader and WriteFooter send every value
               /// other than PYTHON down the VB branch.
               /// </summary>
               internal enum languageEnum
        {
            PYTHON = 1,
            VB,
        }

        /// <summary>
        /// EQUATION writes one AStructure equation per dependent variable. GRAPHIC writes arrow
        /// strings such as "y &lt;-- x". PATHCOV writes separate Path, Cov, Var, Mean and Intercept
        /// calls. MACHINE writes no BeginGroup and no structure statements.
        /// </summary>
        internal enum syntaxEnum
        {
            EQUATION = 1,
            GRAPHIC,
            PATHCOV,
            MACHINE
        }

        /// <summary>
        /// Filled from XML in OldSubMain. It must be loaded before ModelSpecification, WriteModels
        /// or GetInitialOutputFileBaseName read it.
        /// </summary>
        public static PXMLPersist.CMultigroupModel MultigroupModel;
        /// <summary>
        /// Filled from the same XML as MultigroupModel. SendTitle and DoAnalysisProperties read it
        /// while the script is written.
        /// </summary>
        public static PXMLPersist.CAnalysisProperties AnalysisProperties;
        /// <summary>
        /// Open only for the span of WriteProgramToFileName. Calling any Sw* helper while it is
        /// null throws a NullReferenceException.
        /// </summary>
        static StreamWriter writer;
        /// <summary>
        /// Set at the start of each WriteProgramToFileStream run. It lets the helpers that have no
        /// language parameter pick up the language of the current run.
        /// </summary>
        static languageEnum outputLanguage;

        /// <summary>
        /// Binds the ANSI entry point ShellExecuteA, so the string arguments are marshalled as ANSI
        /// text.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("shell32.dll", EntryPoint = "ShellExecuteA", ExactSpelling = true,
                                                   CharSet = System.Runtime.InteropServices.CharSet.Ansi, SetLastError = true)]
        public static extern long ShellExecute(long hwnd, string lpOperation, string lpFile,
                                               string lpParameters, string lpDirectory,
                                               long nShowCmd);

        /// <summary>
        /// Proposes an output path without an extension. A model with no file path gets the current
        /// directory joined with the localized "Unnamed" text. A saved model gets its own directory
        /// joined with its NameOnly part. Both then get "_converted" appended.
        /// </summary>
        public static string GetInitialOutputFileBaseName()
        {
            try
            {
                ClassLibrary1.CPathDivide pathDivide;
                string baseName;
                // A null, empty or whitespace-only path counts as an unsaved model.
                if (string.IsNullOrWhiteSpace(MultigroupModel.AmwFileAbsolute))
                {
                    string unnamed = ClassLibrary1.Rr.Xr("11965_Unnamed");
                    baseName = ClassLibrary1.Su.Append_separator(Directory.GetCurrentDirectory()) + unnamed;
                    pathDivide = new ClassLibrary1.CPathDivide(baseName);
                }
                else
                {
                    pathDivide = new ClassLibrary1.CPathDivide(MultigroupModel.AmwFileAbsolute);
                    baseName = ClassLibrary1.Su.Append_separator(pathDivide.Directory) + pathDivide.NameOnly;
                }
                // The suffix is added in both branches, and no extension is added here.
                baseName += "_converted";
                return baseName;
            }
            catch (Exception)
            {
                // Any exception, including one from MultigroupModel being null, gives an empty
                // string instead of propagating.
                return "";
            }
        }

        /// <summary>
        /// Returns the status from Pd.GetXML unchanged. OldSubMain treats any non-zero value as
        /// failure and reads XMLString only when the status is zero.
        /// </summary>
        private static long GetXmlFromZenraraGraphics(ref string XMLString)
        {
            return Pd.GetXML(ref XMLString);
        }


        /// <summary>
        /// Interactive entry point: fetch and parse the model, show the dialog, confirm any
        /// overwrite, write the script, then open it. Language and syntax come from CConfig.Config;
        /// only the file name is read from the dialog.
        /// </summary>
        public static void OldSubMain()
        {
            string XMLString = "";
            ADRAW.theFormWriteProgram = new FrmWriteProgram();
            MultigroupModel = new PXMLPersist.CMultigroupModel();
            // A non-zero status stops the run before either model object is initialized from XML.
            if (GetXmlFromZenraraGraphics(ref XMLString) != 0)
            {
                MessageBox.Show("An error occurred while trying to obtain model information from Zenrara Graphics.");
                return;
            }
            AnalysisProperties = new PXMLPersist.CAnalysisProperties();
            // The same XML string feeds both objects. AnalysisProperties supplies settings and the
            // title; MultigroupModel supplies groups, elements and submodels.
            AnalysisProperties.InitializeFromXML(XMLString);
            MultigroupModel.InitializeFromXML(XMLString);
            // Any result other than OK, such as Cancel or closing the window, disposes the form
            // and writes nothing.
            if (ADRAW.theFormWriteProgram.ShowDialog() != System.Windows.Forms.DialogResult.OK)
            {
                ADRAW.theFormWriteProgram.Dispose();
                ADRAW.theFormWriteProgram = null;
                return;
            }
            var FileName = ADRAW.theFormWriteProgram.txtFileName.Text;
            // Only an existing target triggers the prompt. Yes falls through to writing; No
            // disposes the form and returns with the file untouched.
            if (ClassLibrary1.Su.File_exists(FileName))
            {
                System.Windows.Forms.DialogResult result = System.Windows.Forms.MessageBox.Show(ClassLibrary1.Rr.XrMacro("11558_%1 already exists. Do you want to replace it?", FileName), "Zenrara", MessageBoxButtons.YesNo);
                if (result == System.Windows.Forms.DialogResult.Yes)
                {
                    // do nothing
                }
                else
                {

                    ADRAW.theFormWriteProgram.Dispose();
                    ADRAW.theFormWriteProgram = null;
                    return;
                }
            }

            // The script is written before the launch below, so the editor or shell opens the
            // finished file.
            WriteProgramToFileName(FileName, CConfig.Config.Language, CConfig.Config.Syntax);
            // A VB script is opened in the program editor, located through the ZenraraProgram
            // environment variable. Other languages are opened with the shell's default handler,
            // and a failure there only shows a message.
            if (CConfig.Config.Language == languageEnum.VB)
            {
                string ZenraraProgramDir = Environment.GetEnvironmentVariable("ZenraraProgram");
                // The file name is wrapped in double quotes so a path containing spaces reaches
                // ProgramEditorCLI.exe as one argument.
                Process.Start(ClassLibrary1.Su.Append_separator(ZenraraProgramDir) + "ProgramEditorCLI.exe", "\"" + FileName + "\"");
            }
            else
            {   // python or any other language.
                try
                {
                    Process.Start(FileName);
                }
                catch (Exception)
                {
                    // The error message shows only the file name, not its directory.
                    var filename_only = Path.GetFileName(FileName);
                    var msg = ClassLibrary1.Rr.XrMacro("12010_The file, %1, cannot be displayed.", filename_only);
                    ClassLibrary1.Su.WinformsErrorMessageBox(msg);
                }
            }
        }

        /// <summary>
        /// StreamWriter(string) creates the file or overwrites an existing one. The static writer
        /// is set only for the call and cleared after Close.
        /// </summary>
        public static void WriteProgramToFileName(string FileName, languageEnum language, syntaxEnum syntax)
        {
            writer = new StreamWriter(FileName);
            WriteProgramToFileStream(language, syntax);
            writer.Close();
            writer = null;
        }

        /// <summary>
        /// Order matters. The header opens the imports and, for VB, Module MainModule. The two
        /// routines are defined next. The footer comes last because its top-level Python code calls
        /// ModelSpecification and AnalysisProperties, which must already be defined when the script
        /// runs.
        /// </summary>
        public static void WriteProgramToFileStream(languageEnum language, syntaxEnum syntax)
        {
            // Must be assigned before anything else here, because Q, QN, SwWriteIndent2 and
            // MStructure read it.
            outputLanguage = language;

            WriteHeader(language);
            ModelSpecification(language, syntax);
            DoAnalysisProperties(language);
            WriteFooter(language);
        }

        public static void SwWriteLine(string s, languageEnum language)
        {
            // Base indent only: four spaces for VB, none for Python.
            writer.WriteLine(IndentString(language) + s);
        }

        public static void SwWriteLineNoindent(string s)
        {
            writer.WriteLine(s);
        }

        /// <summary>
        /// VB code sits inside Module MainModule, so it gets a four-space base. Python routines are
        /// top-level defs, so they get none. For example, SwWriteLineIndent("x", VB) writes eight
        /// spaces before x, and the Python version writes four.
        /// </summary>
        private static string IndentString(languageEnum language)
        {
            string indent = "";

            if (language == languageEnum.VB)
                return Tab1;
            else
                return indent;
        }

        public static void SwWrite(string s, languageEnum language)
        {
            writer.Write(IndentString(language) + s);
        }

        public static void SwWriteNoIndent(string s)
        {
            writer.Write(s);
        }

        public static void SwWriteLineIndent(string s, languageEnum language)
        {
            // One level below the base, for statements inside a Sub, def or try block.
            writer.WriteLine(IndentString(language) + Tab1 + s);
        }

        public static void SwWriteIndent(string s, languageEnum language)
        {
            writer.Write(IndentString(language) + Tab1 + s);
        }

        public static void SwWriteLineIndent2(string s, languageEnum language)
        {
            // Two levels below the base indent.
            writer.WriteLine(IndentString(language) + Tab2 + s);
        }

        public static void SwWriteIndent2(string s)
        {
            // Despite its name, this adds the same single Tab1 as SwWriteIndent. It takes the
            // language from outputLanguage rather than a parameter.
            writer.Write(IndentString(outputLanguage) + Tab1 + s);
        }

        /// <summary>
        /// The generated Python loads Zenrara.EngineLib.dll from the folder named by the
        /// ZenraraProgram environment variable when the script runs, then imports ZenraraEngine.
        /// </summary>
        static void WriteHeaderPython()
        {
            SwWriteLineNoindent("import clr, System, os");
            SwWriteLineNoindent("clr.AddReference(str(os.getenv('ZenraraProgram')) + '/Zenrara.EngineLib.dll')");
            SwWriteLineNoindent("from SyleLia import ZenraraEngine");
        }

        /// <summary>
        /// Opens Module MainModule, which only WriteFooterVB closes with End Module. The header and
        /// footer must therefore be written in the same language.
        /// </summary>
        static void WriteHeaderVB()
        {
            SwWriteLineNoindent("#Region \"Header\"");
            SwWriteLineNoindent("Imports System");
            SwWriteLineNoindent("Imports System.Diagnostics");
            SwWriteLineNoindent("Imports Microsoft.VisualBasic");
            SwWriteLineNoindent("Imports SyleLia");
            SwWriteLineNoindent("Imports Zenrara");
            SwWriteLineNoindent("Imports SyleLia.ZenraraEngine.TMatrixID");
            SwWriteLineNoindent("#End Region");
            SwWriteLineNoindent("Module MainModule");
        }

        public static void WriteHeader(languageEnum language)
        {
            switch (language)
            {
                case languageEnum.PYTHON:
                    WriteHeaderPython();
                    break;
                case languageEnum.VB:
                default:
                    WriteHeaderVB();
                    break;
            }
        }


        /// <summary>
        /// Everything here is top-level Python. Engine calls sit inside try/finally, so
        /// Sem.Dispose() runs even if fitting raises. The last line has no indent for Python, so it
        /// runs after the finally block and opens the output file in the temp folder.
        /// </summary>
        static void WriteFooterPython()
        {
            SwWriteLineNoindent("Sem = ZenraraEngine()");
            SwWriteLineNoindent("");
            SwWriteLineNoindent("try:");
            // SendTitle indents one level, which places the title lines inside the try block.
            SendTitle(languageEnum.PYTHON);
            SwWriteLineIndent("Sem.TextOutput()", languageEnum.PYTHON);
            SwWriteLineIndent("AnalysisProperties(Sem)", languageEnum.PYTHON);
            SwWriteLineIndent("ModelSpecification(Sem)", languageEnum.PYTHON);
            SwWriteLineIndent("Sem.FitAllModels()", languageEnum.PYTHON);
            SwWriteLineNoindent("finally:");
            SwWriteLineIndent("Sem.Dispose()", languageEnum.PYTHON);
            SwWriteLine("System.Diagnostics.Process.Start(str(os.getenv('temp')) + '/amostemp/amosscratch.amosoutput')", languageEnum.PYTHON);
        }


        /// <summary>
        /// Main creates the engine, sends the title, calls both routines, fits and disposes. There
        /// is no Try/Finally, so Dispose runs only if the earlier calls complete.
        /// </summary>
        static void WriteFooterVB()
        {
            SwWriteLine("Public Sub Main()", languageEnum.VB);
            SwWriteLineIndent("Dim Sem as ZenraraEngine", languageEnum.VB);
            SwWriteLineIndent("Sem = new ZenraraEngine", languageEnum.VB);
            SendTitle(languageEnum.VB);
            SwWriteLineIndent("Sem.TextOutput()", languageEnum.VB);
            SwWriteLineIndent("AnalysisProperties(Sem)", languageEnum.VB);
            SwWriteLineIndent("ModelSpecification(Sem)", languageEnum.VB);
            SwWriteLineIndent("Sem.FitAllModels()", languageEnum.VB);
            SwWriteLineIndent("Sem.Dispose()", languageEnum.VB);
            SwWriteLine("End Sub", languageEnum.VB);
            SwWriteLineNoindent("End Module");
        }

        public static void WriteFooter(languageEnum language)
        {
            switch (language)
            {
                case languageEnum.PYTHON:
                    WriteFooterPython();
                    break;
                case languageEnum.VB:
                default:
                    WriteFooterVB();
                    break;
            }
        }

        /// <summary>
        /// Writes a Sem.Title call only when DescribeText is non-empty. VB uses a single string
        /// literal with line continuations; Python builds a variable named message line by line.
        /// </summary>
        public static void SendTitle(languageEnum language)
        {
            var text = AnalysisProperties.DescribeText;

            if (!string.IsNullOrEmpty(text))
            {
                if (language == languageEnum.VB)
                {
                    text = EscapeLiteral(text, language);
                    // Each line break first becomes a quoted vbCrLf join marked with " __".
                    // Inserting a real CRLF here would let the next replacement rewrite its \n a
                    // second time.
                    text = ClassLibrary1.Su.Replace_every_string(text, "\r\n", "\" __& vbCrLf & \"");
                    text = ClassLibrary1.Su.Replace_every_string(text, "\n", "\" __& vbCrLf & \"");
                    // Turns each " __" marker into a VB line continuation " _" followed by a
                    // newline and eight spaces. For example, "A\r\nB" becomes "A" _, then a new
                    // line with & vbCrLf & "B".
                    text = ClassLibrary1.Su.Replace_every_string(text, " __", " _\r\n        ");
                    SwWriteLineIndent("Sem.Title(\"" + text + "\")", language);
                }
                else
                {
                    // Splits on Environment.NewLine. Each piece is escaped on its own and added to
                    // message with +=.
                    var lines = text.Split(new string[] { Environment.NewLine }, StringSplitOptions.None);
                    if (lines.Length > 0)
                    {
                        SwWriteLineIndent("message = '" + EscapeLiteral(lines[0], language) + "'", language);
                        for (int i = 1; i < lines.Length; i++)
                        {
                            SwWriteLineIndent("message += '" + EscapeLiteral(lines[i], language) + "'", language);
                        }
                        SwWriteLineIndent("Sem.Title(message)", language);
                    }
                }
            }
        }

        /// <summary>
        /// Writes the ModelSpecification routine. The Python def has no closing line; VB ends with
        /// End Sub. GenerateDefaultCovariances(False) is always emitted, so covariances come only
        /// from the elements written below. False is a valid literal in both VB and Python.
        /// </summary>
        public static void ModelSpecification(languageEnum language, syntaxEnum syntax)
        {
            // Blank separator line. For VB it carries four spaces of indent and nothing else.
            SwWriteLine("", language);
            if (language == languageEnum.PYTHON)
                SwWriteLineNoindent("def ModelSpecification(Sem):");
            else
                SwWriteLine("Sub ModelSpecification(Sem as ZenraraEngine)", language);

            if (MultigroupModel.EstimatingMeans)
                SendMethod("ModelMeansAndIntercepts", language);
            SendMethod2("GenerateDefaultCovariances", "False", language);

            // These locals are passed by ref to GetDataTable and overwritten for each group in
            // turn.
            MiscZenraraTypes.CDatabaseFormat DbFormat = default(MiscZenraraTypes.CDatabaseFormat);
            string DataFileName = "";
            string TableName = "";
            string Field = "";
            object GroupingValue = null;

            // Groups are indexed from 1 to Ngroups inclusive. If Ngroups is 0, only the header
            // lines and the submodels are written.
            for (int g = 1; g <= MultigroupModel.Ngroups; g++)
            {
                PXMLPersist.CGroup group = MultigroupModel.Group(g);
                group.DataTable.GetDataTable(ref DbFormat, ref DataFileName, ref TableName, ref Field, ref GroupingValue);
                // Removes one trailing $ from the table name before it goes into BeginGroup.
                TableName = StripTrailingDollar(TableName);
                WriteBeginGroup(DbFormat, DataFileName, TableName, Field, GroupingValue, language, syntax);

                // GroupName follows that group's BeginGroup, then its paths, covariances,
                // variances and means.
                SwWriteLineIndent("Sem.GroupName(\"" + EscapeLiteral(group.Name, language) + "\")", language);
                WritePathDiagram(group, MultigroupModel.EstimatingMeans, language, syntax);
            }
            // Submodels are written once, after all groups.
            WriteModels(language);


            if (language == languageEnum.VB)
                SwWriteLine("End Sub", language);
        }

        /// <summary>
        /// Writes one Sem.Model(name, constraints) per submodel, from 1 to Nsubmodels, with both
        /// strings escaped for the target language. If Nsubmodels is 0, nothing is written.
        /// </summary>
        public static void WriteModels(languageEnum language)
        {
            PXMLPersist.CSubModel sm = new PXMLPersist.CSubModel();
            for (int m = 1; m <= MultigroupModel.Nsubmodels; m++)
            {
                sm = MultigroupModel.Submodel(m);
                SwWriteLineIndent("Sem.Model(\"" + EscapeLiteral(sm.Name, language) + "\", \"" + EscapeLiteral(sm.Constraints, language) + "\")", language);
            }
        }

        /// <summary>
        /// The argument list grows from file to file and table, then to file, table, grouping
        /// variable and value. The table is written whenever a grouping variable exists, even if
        /// the table is empty, so arguments keep their positions. For example, VB with file
        /// C:\d\x.sav, no table, variable sex and value "M" gives Sem.BeginGroup("C:/d/x.sav", "",
        /// "sex", "M").
        /// </summary>
        public static void WriteBeginGroup(MiscZenraraTypes.CDatabaseFormat DbFormat, string DataFileName, string DataTableName, string GroupingVariable, object GroupingValue, languageEnum language, syntaxEnum fmt)
        {
            switch (fmt)
            {
                case syntaxEnum.EQUATION:
                case syntaxEnum.GRAPHIC:
                case syntaxEnum.PATHCOV:
                    SwWriteLine("", language);
                    // Backslashes in the data path become forward slashes before escaping.
                    SwWriteIndent("Sem.BeginGroup(\"" + EscapeLiteral(DataFileName.Replace("\\", "/"), language) + "\"", language);
                    if (!string.IsNullOrEmpty(DataTableName) || !string.IsNullOrEmpty(GroupingVariable))
                    {
                        SwWriteNoIndent(", \"" + EscapeLiteral(DataTableName, language) + "\"");
                    }
                    if (!string.IsNullOrEmpty(GroupingVariable))
                    {
                        SwWriteNoIndent(", \"" + EscapeLiteral(GroupingVariable, language) + "\",");
                        // String grouping values are quoted and escaped. Any other type is written
                        // bare through Convert.ToString, for example 2 becomes " 2".
                        if (GroupingValue is string)
                        {
                            SwWriteNoIndent(" \"" + EscapeLiteral(Convert.ToString(GroupingValue), language) + "\"");
                        }
                        else
                        {
                            SwWriteNoIndent(" " + Convert.ToString(GroupingValue));
                        }
                    }
                    SwWriteLineNoindent(")");
                    break;

                case syntaxEnum.MACHINE:
                    // No SendStatement.
                    break;
            }
        }
        /// <summary>
        /// Writes one group's structure and returns -1 in every case. Arrays are sized ne+1 so that
        /// they can be indexed from 1 like the elements. HasOutgoingPath marks the Index2 end of
        /// every PATH_REG element, which the equation step treats as the dependent variable.
        /// RelevantVar marks both ends of every path and covariance.
        /// </summary>
        public static int WritePathDiagram(PXMLPersist.CGroup group, bool EstimatingMeans, languageEnum language, syntaxEnum fmt)
        {
            int ne = group.NElements;

            // Must run before any DNameOrCaption call for this group.
            ModDummyNames.Init(group);

            bool[] HasOutgoingPath = new bool[ne + 1];
            bool[] RelevantVar = new bool[ne + 1];
            int i, j, k;

            for (i = 1; i <= ne; i++)
            {
                HasOutgoingPath[i] = false;
                RelevantVar[i] = false;
            }
            for (i = 1; i <= ne; i++)
            {
                var e = group.Element(i);
                switch (e.O_type)
                {
                    case PXMLPersist.CMultigroupModel.EnumElementType.PATH_REG:
                    case PXMLPersist.CMultigroupModel.EnumElementType.COVARIANCE:
                        RelevantVar[e.Index1] = true;
                        RelevantVar[e.Index2] = true;
                        if (e.O_type == PXMLPersist.CMultigroupModel.EnumElementType.PATH_REG)
                        {
                            j = e.Index2;
                            HasOutgoingPath[j] = true;
                        }
                        break;
                }
            }

            if (fmt == ModWriteBasic.syntaxEnum.EQUATION)
            {
                /// Regression Weights
                for (k = 1; k <= ne; k++)
                {
                    var depvar = group.Element(k);
                    if (HasOutgoingPath[k])
                    {
                        int equations_found = 0;
                        // Example: dependent y with means estimated, intercept "0", a path from x1
                        // with weight "b" and a path from x2 with no weight gives
                        // Sem.AStructure("y = (0) + (b) x1 + x2"). Without means it gives "y = (b)
                        // x1 + x2".
                        SwWriteIndent("Sem.AStructure(\"" + EscapeLiteral(ModDummyNames.DNameOrCaption(depvar), language) + " = ", language);
                        if (EstimatingMeans)
                        {
                            SwWriteNoIndent("(" + EscapeLiteral(Convert.ToString(depvar.GetValue2AsVariant()), language) + ")");
                            // Counting the intercept as a term makes the first predictor get a
                            // leading " + ".
                            equations_found++;
                        }

                        // Find all of the equations with var k on the left side
                        //  and write them out.
                        for (i = 1; i <= ne; i++)
                        {
                            var indepvar = group.Element(i);
                            // Only regression paths ending at k; covariances are written below.
                            if (indepvar.Index2 == k && indepvar.O_type == PXMLPersist.CMultigroupModel.EnumElementType.PATH_REG)
                            {
                                if (equations_found > 0)
                                {
                                    SwWriteNoIndent(" + ");
                                }
                                equations_found++;
                                // An empty weight writes the predictor name alone, leaving it
                                // free.
                                if (!string.IsNullOrEmpty(Convert.ToString(indepvar.GetValue1AsVariant())))
                                {
                                    SwWriteNoIndent("(" + EscapeLiteral(Convert.ToString(indepvar.GetValue1AsVariant()), language) + ") ");
                                }
                                SwWriteNoIndent(EscapeLiteral(ModDummyNames.DNameOrCaption(group.Element(indepvar.Index1)), language));
                            }
                        }

                        SwWriteLineNoindent("\")");
                    }
                }

                /// Covariance Weights
                SwWriteLine("", language);
                // Equations carry no covariances, so they are written separately in the "<-->"
                // form.
                for (i = 1; i <= ne; i++)
                {
                    var eachelem = group.Element(i);
                    switch (eachelem.O_type)
                    {
                        case PXMLPersist.CMultigroupModel.EnumElementType.COVARIANCE:
                            var twovars = group.Element(eachelem.Index2);
                            var onevar = group.Element(eachelem.Index1);
                            var name2 = ModDummyNames.DNameOrCaption(twovars);
                            var name1 = ModDummyNames.DNameOrCaption(onevar);
                            var v = Convert.ToString(eachelem.GetValue1AsVariant());
                            // The name at Index2 is passed first, so the output reads "Index2 <-->
                            // Index1".
                            WriteCov(name2, name1, v, language, fmt);
                            break;
                        default:
                            break;
                    }
                }


            }

            // GRAPHIC, PATHCOV and MACHINE walk the elements once and write paths and covariances
            // in element order. Under MACHINE, WritePath and WriteCov write nothing.
            if (fmt != ModWriteBasic.syntaxEnum.EQUATION)
            {
                /// Regression Weights and Covariances
                for (k = 1; k <= ne; k++)
                {
                    var elem = group.Element(k);
                    switch (elem.O_type)
                    {
                        case PXMLPersist.CMultigroupModel.EnumElementType.COVARIANCE:
                        case PXMLPersist.CMultigroupModel.EnumElementType.PATH_REG:
                            var twovars = group.Element(elem.Index2);
                            var onevar = group.Element(elem.Index1);
                            var name2 = ModDummyNames.DNameOrCaption(twovars);
                            var name1 = ModDummyNames.DNameOrCaption(onevar);
                            var v = Convert.ToString(elem.GetValue1AsVariant());

                            // For paths, the Index2 name goes on the left, as in "y <-- x" or
                            // Sem.Path("y", "x").
                            if (elem.O_type == PXMLPersist.CMultigroupModel.EnumElementType.PATH_REG)
                                WritePath(name2, name1, v, language, fmt);
                            else
                                WriteCov(name2, name1, v, language, fmt);
                            break;
                    }
                }
            }

            /// Variances
            SwWriteLine("", language);

            // Only observed or control variables without an incoming regression path get a
            // variance line.
            for (i = 1; i <= ne; i++)
            {
                var elem = group.Element(i);
                if (elem.O_type == PXMLPersist.CMultigroupModel.EnumElementType.CTRL_VAR ||
                    elem.O_type == PXMLPersist.CMultigroupModel.EnumElementType.OBS_VAR)
                {
                    if (!HasOutgoingPath[i])
                    {
                        // A variable is written if it has a variance value, or if it appears in no
                        // path or covariance at all, so it still enters the model. A variable with
                        // an empty value that appears only in covariances is left out.
                        if (!string.IsNullOrEmpty(Convert.ToString(elem.GetValue1AsVariant())) || !RelevantVar[i])
                        {
                            var name = ModDummyNames.DNameOrCaption(elem);
                            WriteVar(name, Convert.ToString(elem.GetValue1AsVariant()), language, fmt);
                        }
                    }
                }
            }

            /// Intercepts
            if (EstimatingMeans)
            {
                SwWriteLine("", language);
                for (i = 1; i <= ne; i++)
                {
                    var elem = group.Element(i);
                    if (elem.O_type == PXMLPersist.CMultigroupModel.EnumElementType.CTRL_VAR ||
                        elem.O_type == PXMLPersist.CMultigroupModel.EnumElementType.OBS_VAR)
                    {
                        // Means are written only when IsZero reports false for the element's
                        // second value.
                        if (!ClassLibrary1.Su.IsZero(Convert.ToString(elem.GetValue2AsVariant())))
                        {
                            if (HasOutgoingPath[i])
                            {
                                // In EQUATION format the intercept is already inside the
                                // variable's equation, so it is not written again.
                                if (fmt != ModWriteBasic.syntaxEnum.EQUATION)
                                {
                                    WriteIntercept(ModDummyNames.DNameOrCaption(elem), Convert.ToString(elem.GetValue2AsVariant()), fmt);
                                }
                            }
                            else
                            {
                                // Variables without an incoming path get a mean instead of an
                                // intercept.
                                WriteMean(ModDummyNames.DNameOrCaption(elem), Convert.ToString(elem.GetValue2AsVariant()), fmt);
                            }
                        }
                    }
                }
            }

            return -1;
        }

        public static string Q(string S)
        {
            // Uses outputLanguage. Double quotes are valid string delimiters in both languages,
            // and the escaping covers embedded quotes of either kind.
            return "\"" + EscapeLiteral(S, outputLanguage) + "\"";
        }

        /// <summary>
        /// Null or empty input is returned unchanged. For Python, backslashes are doubled first so
        /// the backslashes added for quotes and line breaks are not doubled again; for example a"b\
        /// becomes a\"b\\. For VB, straight quotes are doubled, and the typographic quotes U+201C
        /// and U+201D become "" because VB also treats them as string delimiters.
        /// </summary>
        private static string EscapeLiteral(string s, languageEnum language)
        {
            if (string.IsNullOrEmpty(s))
                return s;
            if (language == languageEnum.PYTHON)
                return s.Replace("\\", "\\\\").Replace("\"", "\\\"").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n");
            return s.Replace("\"", "\"\"").Replace("\u201C", "\"\"").Replace("\u201D", "\"\"");
        }

        public static string QN(string S)
        {
            string tempQN;

            // A numeric value is written bare, after going through double.Parse and
            // NumericHelper.Val. Any other value is written as a quoted parameter label, so "0.5"
            // gives 0.5 and "b1" gives "b1" in quotes.
            if (NumericHelper.IsNumeric(S))
            {
                tempQN = NumericHelper.Val(double.Parse(S)).ToString();
            }
            else
            {
                tempQN = Q(S);
            }
            return tempQN;
        }

        /// <summary>
        /// Puts the whole relation into one AStructure string. For example, Structure2("&lt;--",
        /// "y", "x", "b", VB) writes Sem.AStructure("y &lt;-- x (b)"). An empty value omits the
        /// parenthesized part.
        /// </summary>
        public static void Structure2(string arrow, string S1, string S2, string Value, languageEnum language)
        {
            SwWriteIndent("Sem.AStructure(\"" + EscapeLiteral(S1, language) + " " + arrow + " " + EscapeLiteral(S2, language), language);
            if (!string.IsNullOrEmpty(Value))
            {
                SwWriteNoIndent(" (" + EscapeLiteral(Value, language) + ")");
            }
            SwWriteLineNoindent("\")");
        }

        /// <summary>
        /// PATHCOV form with separate arguments, for example Sem.Path("y", "x", 0.5) or
        /// Sem.Cov("a", "b", "c1"). The language comes from outputLanguage.
        /// </summary>
        public static void PathCov2(string PathOrCov, string S1, string S2, string Value)
        {
            SwWriteIndent2("Sem." + PathOrCov + "(" + Q(S1) + ", " + Q(S2));
            if (!string.IsNullOrEmpty(Value))
            {
                SwWriteNoIndent(", " + QN(Value));
            }
            SwWriteLineNoindent(")");
        }

        /// <summary>
        /// Single-variable PATHCOV form, such as Sem.Var("e1") or Sem.Mean("x", 0).
        /// </summary>
        public static void PathCov1(string VarMeanIntercept, string S1, string Value)
        {
            SwWriteIndent2("Sem." + VarMeanIntercept + "(" + Q(S1));
            if (!string.IsNullOrEmpty(Value))
            {
                SwWriteNoIndent(", " + QN(Value));
            }
            SwWriteLineNoindent(")");
        }

        public static void WritePath(string S1, string S2, string Value, languageEnum language, syntaxEnum fmt)
        {
            switch (fmt)
            {
                case ModWriteBasic.syntaxEnum.GRAPHIC:
                    Structure2("<--", S1, S2, Value, language);
                    break;

                case ModWriteBasic.syntaxEnum.PATHCOV:
                    PathCov2("Path", S1, S2, Value);
                    break;

                // Regression paths are already part of each AStructure equation in this format.
                case ModWriteBasic.syntaxEnum.EQUATION:
                    // No write command.
                    break;
                case ModWriteBasic.syntaxEnum.MACHINE:
                    // No write command.
                    break;
            }
        }

        public static void WriteCov(string S1, string S2, string Value, languageEnum language, syntaxEnum fmt)
        {
            switch (fmt)
            {
                case syntaxEnum.GRAPHIC:
                // EQUATION shares the arrow form with GRAPHIC because equations have no place for
                // covariances.
                case syntaxEnum.EQUATION:
                    Structure2("<-->", S1, S2, Value, language);
                    break;

                case syntaxEnum.PATHCOV:
                    PathCov2("Cov", S1, S2, Value);
                    break;

                case syntaxEnum.MACHINE:
                default:
                    // No write command.
                    break;
            }
        }

        public static void WriteVar(string S1, string Value, languageEnum language, syntaxEnum fmt)
        {
            switch (fmt)
            {
                case syntaxEnum.GRAPHIC:
                case syntaxEnum.EQUATION:
                    // A variance is written as the bare variable name, with an optional
                    // parenthesized value and no arrow, for example Sem.AStructure("x (1)").
                    SwWriteIndent("Sem.AStructure(\"" + EscapeLiteral(S1, language), language);
                    if (!string.IsNullOrEmpty(Value))
                    {
                        SwWriteNoIndent(" (" + EscapeLiteral(Value, language) + ")");
                    }
                    SwWriteLineNoindent("\")");
                    break;

                case syntaxEnum.PATHCOV:
                    PathCov1("Var", S1, Value);
                    break;

                case syntaxEnum.MACHINE:
                default:
                    // No write command.
                    break;
            }
        }

        public static void MStructure(string S1, string Value)
        {
            // Writes Sem.Mstructure("x (value)") using outputLanguage, since WriteMean and
            // WriteIntercept have no language parameter.
            SwWriteIndent2("Sem.Mstructure(\"" + EscapeLiteral(S1, outputLanguage));
            if (!string.IsNullOrEmpty(Value))
            {
                SwWriteNoIndent(" (" + EscapeLiteral(Value, outputLanguage) + ")");
            }
            SwWriteLineNoindent("\")");
        }

        public static void WriteIntercept(string S1, string Value, syntaxEnum fmt)
        {
            switch (fmt)
            {
                case syntaxEnum.GRAPHIC:
                    MStructure(S1, Value);
                    break;

                case syntaxEnum.PATHCOV:
                    PathCov1("Intercept", S1, Value);
                    break;

                // The intercept appears as the leading parenthesized term of the equation instead.
                case syntaxEnum.EQUATION:
                    // No write command.
                    break;

                case syntaxEnum.MACHINE:
                default:
                    // No write command.
                    break;
            }
        }

        public static void WriteMean(string S1, string Value, syntaxEnum fmt)
        {
            switch (fmt)
            {
                case syntaxEnum.EQUATION:
                case syntaxEnum.GRAPHIC:
                    MStructure(S1, Value);
                    break;

                case syntaxEnum.PATHCOV:
                    PathCov1("Mean", S1, Value);
                    break;

                case syntaxEnum.MACHINE:
                default:
                    // No write command.
                    break;
            }
        }

        /// <summary>
        /// Removes only one trailing $, so "Sheet1$" becomes "Sheet1" and "a$$" becomes "a$".
        /// </summary>
        public static string StripTrailingDollar(string S)
        {
            if (S.EndsWith("$"))
            {
                return S.Substring(0, S.Length - 1);
            }
            else
            {
                return S;
            }
        }

        public static void SendMethod(string S, languageEnum language)
        {
            // This writes
            //  "Sem.Method()"
            SwWriteLineIndent("Sem." + S + "()", language);
        }

        public static void SendMethod2(string S1, string S2, languageEnum language)
        {
            // This writes
            //  "Sem.Method(2)"
            SwWriteLineIndent("Sem." + S1 + "(" + S2 + ")", language);
        }

        public static void SendTextBox(string TextboxText, string MethodName, languageEnum language)
        {
            // Write only if TextboxText is not an empty string.
            if (!string.IsNullOrEmpty(TextboxText))
            {
                // The text goes in raw as a method argument, for example Sem.Iterations(50).
                SendMethod2(MethodName, TextboxText, language);
            }
        }

        public static void SendCheckBox(bool Checked, string MethodName, languageEnum language)
        {
            if (Checked)
            {
                // A false box writes nothing.
                SendMethod(MethodName, language);
            }
        }

        /// <summary>
        /// Writes the AnalysisProperties routine in a fixed order of statements. A DiscrepOption
        /// other than the five listed cases writes no estimation method. The Python def, like
        /// ModelSpecification, needs no closing line.
        /// </summary>
        public static void DoAnalysisProperties(languageEnum language)
        {
            double d;
            SwWriteLine("", language);
            if (language == languageEnum.PYTHON)
                SwWriteLineNoindent("def AnalysisProperties(Sem):");
            else
                SwWriteLine("Sub AnalysisProperties(Sem as ZenraraEngine)", language);

            switch (AnalysisProperties.DiscrepOption)
            {
                case "Ml":
                    // No need to handle this. ml is the default. 
                    break;
                case "Gls":
                    SendMethod("Gls", language);
                    break;
                case "Uls":
                    SendMethod("Uls", language);
                    break;
                case "Sls":
                    SendMethod("Sls", language);
                    break;
                case "Adf":
                    SendMethod("Adf", language);
                    break;
            }

            if (AnalysisProperties.EmulisrelCheck)
            {
                SendMethod("Emulisrel6", language);
            }
            // Chicorrect is either an integer (such as 10, -20) or (in theory) nothing.
            SendTextBox(AnalysisProperties.ChicorrectText, "ChiCorrect", language);

            // The default value for Crit1 is 1E-05, and Crit2 is 0.001.
            //  So there is no need to output those values; they have no effect.
            d = double.Parse(AnalysisProperties.Crit1Text);
            // The exact comparison works for any spelling of the default, such as "1e-5". Other
            // values are re-formatted by ToString, for example 2e-5 is written as 2E-05, which
            // both VB and Python read as a number. An empty or non-numeric Crit1Text makes
            // double.Parse throw and stops the write.
            if (d != 0.00001)
            {
                SendTextBox(d.ToString(), "Crit1", language);
            }
            d = double.Parse(AnalysisProperties.Crit2Text);
            if (d != .001)
            {
                SendTextBox(d.ToString(), "Crit2", language);
            }
            // Iterations is an integer
            SendTextBox(AnalysisProperties.IterationText, "Iterations", language);

            // Fisher is an integer
            if (!string.Equals(AnalysisProperties.FisherText, "0", StringComparison.OrdinalIgnoreCase))
            {
                SendTextBox(AnalysisProperties.FisherText, "Fisher", language);
            }
            SendCheckBox(AnalysisProperties.NonpositiveCheck, "NonPositive", language);
            SendCheckBox(AnalysisProperties.UnidentifiedCheck, "AllowUnidentified", language);
            // Any value other than "ml", in any case, selects the unbiased form. The same holds
            // for UseBiasOption below.
            if (string.Equals(AnalysisProperties.BiasOption, "ml", StringComparison.OrdinalIgnoreCase))
            {
                SendMethod("InputMLMoments", language);
            }
            else
            {
                SendMethod("InputUnbiasedMoments", language);
            }
            if (string.Equals(AnalysisProperties.UseBiasOption, "ml", StringComparison.OrdinalIgnoreCase))
            {
                SendMethod("FitMLMoments", language);
            }
            else
            {
                SendMethod("FitUnbiasedMoments", language);
            }

            // These are CheckBoxes
            SendCheckBox(AnalysisProperties.StandardizedCheck, "Standardized", language);
            SendCheckBox(AnalysisProperties.SmcCheck, "Smc", language);
            SendCheckBox(AnalysisProperties.SampleMomCheck, "SampleMoments", language);
            SendCheckBox(AnalysisProperties.DSeparationCheck, "DSeparation", language);
            SendCheckBox(AnalysisProperties.ImpliedMomCheck, "ImpliedMoments", language);

            SendCheckBox(AnalysisProperties.AllImpliedMomCheck, "AllImpliedMoments", language);

            SendCheckBox(AnalysisProperties.ResidualMomCheck, "ResidualMoments", language);
            SendCheckBox(AnalysisProperties.TotalEffectsCheck, "TotalEffects", language);
            SendCheckBox(AnalysisProperties.FactorScoresCheck, "FactorScoreWeights", language);
            SendCheckBox(AnalysisProperties.CovestCheck, "Covest", language);
            SendCheckBox(AnalysisProperties.CorestCheck, "Corest", language);
            SendCheckBox(AnalysisProperties.CrdiffCheck, "Crdiff", language);
            SendCheckBox(AnalysisProperties.NormalityCheckCheck, "NormalityCheck", language);
            SendCheckBox(AnalysisProperties.ObservedInfoCheck, "ObservedInfo", language);
            if (AnalysisProperties.ModsCheck)
            {
                // The text is parsed and re-formatted before being written, so a non-numeric
                // ModsText throws here.
                d = double.Parse(AnalysisProperties.ModsText);
                SendMethod2("Mods", d.ToString(), language);
            }

            // These are "Bootstrap" CheckBoxes and TextBoxes.

            if (AnalysisProperties.DoBootstrapCheck)
            {
                SendTextBox(AnalysisProperties.BootstrapText, "Bootstrap", language);
                SendCheckBox(AnalysisProperties.BootVerifyCheck, "BootVerify", language);
                SendCheckBox(AnalysisProperties.BootNormalCheck, "MonteCarlo", language);
                SendCheckBox(AnalysisProperties.BootADFCheck, "BootAdf", language);
                SendCheckBox(AnalysisProperties.BootMLCheck, "BootMl", language);
                SendCheckBox(AnalysisProperties.BootGLSCheck, "BootGls", language);
                SendCheckBox(AnalysisProperties.BootSLSCheck, "BootSls", language);
                SendCheckBox(AnalysisProperties.BootULSCheck, "BootUls", language);
                SendCheckBox(AnalysisProperties.BootBSCheck, "BootBS", language);

                if (AnalysisProperties.ConfidencePCCheck)
                {
                    // The confidence level text is passed through raw and may be empty, giving
                    // ConfidencePC().
                    SendMethod2("ConfidencePC", AnalysisProperties.ConfidencePCText, language);
                }

                if (AnalysisProperties.ConfidenceBCCheck)
                {
                    SendMethod2("ConfidenceBC", AnalysisProperties.ConfidenceBCText, language);
                }

                SendTextBox(AnalysisProperties.BootFactorText, "BootFactor", language);
            }

            // These are "Permute" CheckBoxes, RadioButtons, and Textboxes

            if (AnalysisProperties.DoPermuteCheck)
            {
                SendCheckBox(AnalysisProperties.PermuteDetailCheck, "PermuteDetail", language);
                // A non-random permutation run is written as Permute(0). A random run passes
                // PermuteText raw.
                if (AnalysisProperties.PermuteRandom)
                {
                    SendMethod2("Permute", AnalysisProperties.PermuteText, language);
                }
                else
                {
                    SendMethod2("Permute", "0", language);
                }
            }

            // Seed and Specran are written regardless of the bootstrap and permutation settings.
            SendTextBox(AnalysisProperties.SeedText, "Seed", language);
            SendCheckBox(AnalysisProperties.SpecranCheck, "Specran", language);

            if (language == languageEnum.VB)
                SwWriteLine("End Sub", language);
        }

    }
}
