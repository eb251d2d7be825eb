/*
 * Feeds a shared FrmPosterior plot with one value or one pair per sampler iteration, for chosen
 * cases and variables of a Gibbs group. The caller sets the cases and variables, then calls
 * SetGibbsGroup and InitUnivariate or InitBivariate. The first call to AddTheHandlers picks the
 * data source. If either variable number exceeds the count of ordinary variables, values come
 * through the static IGMC2 delegate with a conditional probability array. Otherwise they come from
 * the group's ImputationComplete event and DS_DataScalar. The instance disposes itself and unhooks
 * its handlers when the form's Closed event fires or a callback finds the form's mCallingObject is
 * another object.
 */
#pragma warning disable CS8618

using System;
using System.Diagnostics;

namespace PImputerMC;

internal class CDataPosterior : IDisposable
{
    /// <summary>
    /// Count of ordinary variables. Higher variable numbers index rows of the conditional
    /// probability array instead of the sampler's data.
    /// </summary>
    private readonly int mNumberOfVariables = 0;
    private FrmPosterior mPlotForm;
    private CGibbsGroup m_GibbsGroup;
    private int m_groupNumber;
    private bool mIsDisposed;
    private bool mHandlersExist;
    private int mCase1Number = 0;
    private int mCase2Number = 0;
    private int mVariable1Number = 0;
    private int mVariable2Number = 0;
    private string mVariable1Name = "";
    private string mVariable2Name = "";
    /// <summary>
    /// These two flags guard against re-entry. A callback that arrives while the previous one is
    /// still adding a point is dropped, not queued.
    /// </summary>
    private bool m_GibbsGroup_ImputationComplete_Busy;
    private bool anIGMC2_Busy;

    internal void SetGibbsGroup(CGibbsGroup gg)
    {
        // Switching to a different group unhooks the old one first. The same group keeps its
        // handlers and only gets its caption refreshed.
        if (!ReferenceEquals(m_GibbsGroup, gg))
        {
            if (m_GibbsGroup is not null)
            {
                RemoveTheHandlers();
            }

            m_GibbsGroup = gg;
            AddTheHandlers();
            m_groupNumber = m_GibbsGroup.GetGroupNumber();
        }

        mPlotForm.SetFirstLineOfCaption(gg.AmyFileTitle());
    }

    internal void SetCase1Number(int n)
    {
        mCase1Number = n;
    }

    internal void SetCase2Number(int n)
    {
        mCase2Number = n;
    }

    internal void SetVariable1NumberAndName(int variableNumber, string variableName)
    {
        mVariable1Number = variableNumber;
        mVariable1Name = variableName;
    }

    internal void SetVariable2NumberAndName(int variablenumber, string variableName)
    {
        mVariable2Number = variablenumber;
        mVariable2Name = variableName;
    }

    private void Handler_GibbsGroup_ImputationComplete(CGibbsGroup theGibbsGroup)
    {
        // If the form's mCallingObject is no longer this instance, it unhooks itself instead of
        // drawing into another object's plot.
        if (mPlotForm.mCallingObject != this)
        {
            Dispose();
            return;
        }

        (double x, double y) point;
        double value;
        if (m_GibbsGroup_ImputationComplete_Busy)
        {
            return;
        }

        m_GibbsGroup_ImputationComplete_Busy = true;
        // Trace, histogram, sorted-bar and density plots take variable 1 of case 1. Scatterplot
        // and bivariate plots take x from case 1/variable 1 and y from case 2/variable 2. Any
        // other plot type adds nothing.
        var loopTo = mPlotForm.mPlotType;
        switch (loopTo)
        {
            case FrmPosterior.EnumPlotType.Trace:
            case FrmPosterior.EnumPlotType.Histogram:
            case FrmPosterior.EnumPlotType.BarsSorted:
            case FrmPosterior.EnumPlotType.Density:
                {
                    value = default;
                    // DS_DataScalar writes the sampled value through the ref argument, and its
                    // return code goes to ECheck.
                    ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(m_groupNumber, mCase1Number, mVariable1Number, ref value));
                    mPlotForm.AddPointUnivariate(value);
                    break;
                }

            case FrmPosterior.EnumPlotType.Scatterplot:
            case FrmPosterior.EnumPlotType.Bivariate:
                {
                    point = default;
                    ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(m_groupNumber, mCase1Number, mVariable1Number, ref point.x));
                    ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(m_groupNumber, mCase2Number, mVariable2Number, ref point.y));
                    mPlotForm.AddPointBivariate(point.x, point.y);
                    break;
                }
        }

        m_GibbsGroup_ImputationComplete_Busy = false;
    }

    private void AnIGMC2(double[,] conditionalProbabilities, int[] imputedGroupIDs)
    {
        if (mPlotForm.mCallingObject != this)
        {
            Dispose();
            return;
        }

        (double x, double y) point;
        double value;
        if (anIGMC2_Busy)
        {
            return;
        }

        anIGMC2_Busy = true;
        var loopTo = mPlotForm.mPlotType;
        switch (loopTo)
        {
            case FrmPosterior.EnumPlotType.Trace:
            case FrmPosterior.EnumPlotType.Histogram:
            case FrmPosterior.EnumPlotType.BarsSorted:
            case FrmPosterior.EnumPlotType.Density:
                {

                    // conditionalProbabilities is indexed 0-based for both index variables
                    // An ordinary variable, picked after a pair that set up this path, is read from the sampler
                    value = default;
                    // Both indices are shifted to 0-based. For example, with 5 ordinary variables,
                    // variable 7 and case 3 read row 7-5-1=1, column 2.
                    if (mVariable1Number > mNumberOfVariables)
                        value = conditionalProbabilities[mVariable1Number - mNumberOfVariables - 1, mCase1Number - 1];
                    else
                        ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(m_groupNumber, mCase1Number, mVariable1Number, ref value));
                    mPlotForm.AddPointUnivariate(value);
                    break;
                }

            case FrmPosterior.EnumPlotType.Scatterplot:
            case FrmPosterior.EnumPlotType.Bivariate:
                {

                    // conditionalProbabilities is indexed 0-based for both index variables
                    // An ordinary variable in the pair is read from the sampler instead
                    point = default;
                    if (mVariable1Number > mNumberOfVariables)
                        point.x = conditionalProbabilities[mVariable1Number - mNumberOfVariables - 1, mCase1Number - 1];
                    else
                        ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(m_groupNumber, mCase1Number, mVariable1Number, ref point.x));
                    if (mVariable2Number > mNumberOfVariables)
                        point.y = conditionalProbabilities[mVariable2Number - mNumberOfVariables - 1, mCase2Number - 1];
                    else
                        ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(m_groupNumber, mCase2Number, mVariable2Number, ref point.y));
                    mPlotForm.AddPointBivariate(point.x, point.y);
                    break;
                }
        }

        anIGMC2_Busy = false;
    }

    private void AddTheHandlers()
    {
        if (!mHandlersExist)
        {
            // The variable numbers at the first call decide the path for the life of the
            // subscription, so they must be set before SetGibbsGroup or the Init methods.
            if (mVariable1Number > mNumberOfVariables || mVariable2Number > mNumberOfVariables)
            {
                CGibbsGroup.SetIGMC2Delegate(AnIGMC2);
            }
            else
            {
                m_GibbsGroup.ImputationComplete += Handler_GibbsGroup_ImputationComplete;
                mPlotForm.Closed += MPlotForm_Closed;
            }

            // Set on both paths, so later calls from SetGibbsGroup or the Init methods never add a
            // second subscription.
            mHandlersExist = true;
        }
    }

    private void RemoveTheHandlers()
    {
        // The static delegate is cleared unconditionally, even when this instance used the event
        // path.
        CGibbsGroup.SetIGMC2Delegate(null);
        if (mHandlersExist)
        {
            mPlotForm.Closed -= MPlotForm_Closed;
            m_GibbsGroup.ImputationComplete -= Handler_GibbsGroup_ImputationComplete;
            mHandlersExist = false;
        }
    }

    private void MPlotForm_Closed(object sender, EventArgs e)
    {
        try
        {
            // Exceptions go to the general handler, since this runs inside a form event.
            Dispose();
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    private bool Dispose_FDisposed = false;
    /// <summary>
    /// Reaching the finalizer means Dispose was never called, and the assertion reports that before
    /// the cleanup runs.
    /// </summary>
    ~CDataPosterior() // Destructor, super rarely called
    {
        Trace.Assert(false, "Finalizer has been called for " + GetType().Name + ".");
        Dispose();
    }

    public void Dispose()
    {
        // Repeated calls return at once.
        if (Dispose_FDisposed)
        {
            return;
        }

        RemoveTheHandlers();
        mIsDisposed = true;
        Dispose_FDisposed = true;
        GC.SuppressFinalize(this);
    }

    public CDataPosterior(int numberOfVariables)
    {
        // The form comes from a shared instance, and GetPlotForm re-reads it and stores the
        // result.
        mPlotForm = FrmPosterior.GetInstance;
        mNumberOfVariables = numberOfVariables;
    }

    public bool IsDisposed()
    {
        return mIsDisposed;
    }

    public FrmPosterior GetPlotForm()
    {
        mPlotForm = FrmPosterior.GetInstance;
        return mPlotForm;
    }

    /// <summary>
    /// Needs the group, cases and variable names set first. Each axis gets a name such as "Age
    /// #12".
    /// </summary>
    public void InitBivariate()
    {
        AddTheHandlers();
        mPlotForm.SetFirstLineOfCaption(m_GibbsGroup.AmyFileTitle());
        mPlotForm.SetVariable1Name(CombineVariableNameAndCaseNumber(mVariable1Name, mCase1Number));
        mPlotForm.SetVariable2Name(CombineVariableNameAndCaseNumber(mVariable2Name, mCase2Number));
        mPlotForm.InitBivariateData(this);
    }

    private string CombineVariableNameAndCaseNumber(string variableName, int caseNumber)
    {
        // For example, "Age" with case 12 gives "Age #12".
        return variableName + " #" + caseNumber.ToString();
    }

    /// <summary>
    /// Unlike InitBivariate, it leaves the caption to SetGibbsGroup.
    /// </summary>
    public void InitUnivariate()
    {
        AddTheHandlers();
        mPlotForm.SetVariable1Name(CombineVariableNameAndCaseNumber(mVariable1Name, mCase1Number));
        mPlotForm.InitUnivariateData(this);
    }
}
