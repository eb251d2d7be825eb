/*
 * When the user-defined estimand option is on and a "use this" script file exists, the script is
 * compiled and the engine is given three callbacks that run its IEstimand. The first compile error
 * stops preparation with an exception. Otherwise the plugin declares its estimands once, and the
 * callbacks report how many there are, calculate them for one group, copy their values into the
 * engine's result buffer and return their names one character at a time.
 */
using System;
using System.IO;
using ClassLibrary1;

namespace SyleLia
{
    /// <summary>
    /// The user-defined estimand: the script chosen in the program editor ("use this" file) is
    /// compiled, its IEstimand declares the estimands and calculates them for the estimates and
    /// for every bootstrap sample; the engine shows and bootstraps their values.
    /// </summary>
    public partial class ZenraraEngine
    {
        partial void PrepareUserDefinedEstimand()
        {
            if (!useUserDefinedEstimand || !CyveTia.FrmScript.UserFunctionEditorUseThisFilePathExists()) return;
            string file = CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath();
            var results = CyveTia.CustomCode.TheCompilerResults(File.ReadAllText(file), CyveTia.CustomCode.LanguageFromSourceFileName(file));
            if (results.Errors.Count > 0)
            {
                throw new UserDefinedEstimandException(CyveTia.FrmScript.GetUserFunctionEditorUseThisEstimandName() + ": " + results.Errors[0].ErrorText);
            }
            IEstimand estimand = CyveTia.CustomCode.GetPluginInstance("IEstimand") as IEstimand;
            // Without an IEstimand plugin the callback fields stay as they were, and the fits pass
            // them on unchanged.
            if (estimand == null) return;
            CyveTia.CustomEstimand.InitializeCollection();
            estimand.DeclareEstimands();
            estimandInitialize = (ref int rows, ref int columns) => { rows = columns = 0; return 0; };
            estimandCalculate = (groupNumber, sample, count) =>
            {
                // A count of -1 asks only for the number of estimands; the group is not set and
                // nothing is calculated.
                if (count == -1) return CyveTia.CustomEstimand.NumberOfEstimands();
                ce.SetCurrentGroup(groupNumber);
                // A non-empty message from the script makes the callback return -1 without copying
                // any value.
                if (!string.IsNullOrEmpty(estimand.CalculateEstimands(this))) return -1;
                unsafe
                {
                    for (int i = 0; i < CyveTia.CustomEstimand.NumberOfEstimands(); i++) ce.resultMatrixTemp[i] = CyveTia.CustomEstimand.Estimand(i).Value;
                }
                return 0;
            };
            estimandLabel = (select, index, character, groupNumber) =>
            {
                string name = CyveTia.CustomEstimand.Estimand(index - 1).Name ?? "";
                // The index is 1-based. Past the end of the name the result is 0, so the engine
                // can read characters until it gets 0; for "ab" it gets 'a', 'b' and then 0.
                return character < name.Length ? name[character] : 0;
            };
        }
    }
}
