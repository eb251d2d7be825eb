/*
 * Searches the subsets of ModSpecSearch.NOptional optional parts heuristically, scoring each
 * subset as a CFunctionValue fitted against BranchBound.gSem and handing the results to
 * BranchBound.AddToExhaustive. Forward and Backward greedily add or remove one part per step,
 * starting from the empty or the full set. Stepwise and SimulatedAnnealing first fill StepwiseBest
 * with one subset per size from a random nested chain. Stepwise then alternates sweeps that
 * improve neighbouring sizes, while SimulatedAnnealing runs an interchange search at each size.
 * Loops stop early once BranchBound.StopPending is set, and defining TRACE keeps the Trace output
 * in TraceF.
 */
#define TRACE

using System;
using System.Diagnostics;
using ZenvoNix;
using PZenraraSeedManager3;

namespace Zenrara.NSSpecSearch;

internal static class ModStepwise
{
    /// <summary>
    /// Set to -1 by StepwiseInit, reset to 0 at the start of Stepwise and of each size in
    /// SimulatedAnnealing, and raised by one per finished pass.
    /// </summary>
    public static int gNPassesCompleted;

    /// <summary>
    /// Slot s holds the best subset found so far with s - 1 parts included, for s from 1 to
    /// NOptional + 1; slot 0 is unused.
    /// </summary>
    private static CFunctionValue[] StepwiseBest;

    /// <summary>
    /// Maps a uniform draw u onto Low..High as floor(u * (High - Low + 1)) + Low. With Low 3, High
    /// 5 and u 0.5 this gives floor(1.5) + 3 = 4, and a draw that would land on High + 1 is
    /// redrawn.
    /// </summary>
    private static int RandomInt(int Low, int High, CZenraraRanGen ARand)
    {
        int value;
        do
        {
            value = checked((int)Math.Round(Math.Floor(ARand.NextUniform() * (double)(High - Low + 1))) + Low);
        }
        while (value > High);
        return value;
    }

    /// <summary>
    /// Fills Map with a 1-based permutation of 1..N, leaving slot 0 unused, using a new generator
    /// seeded from the "SpecSearch" stream on each call. Each position j from 1 to N - 1 is swapped
    /// with a random position from j + 1 to N, and an N of 0 or 1 leaves the identity.
    /// </summary>
    private static void MakeRandomPermutation(ref int[] Map, int N)
    {
        CZenraraRanGen cZenraraRanGen = new CZenraraRanGen();
        CZenraraSeedManager3 cZenraraSeedManager = new CZenraraSeedManager3(false);
        cZenraraRanGen.Initialize(cZenraraSeedManager.NextSeed("SpecSearch"));
        Map = new int[checked(N + 1)];
        for (int i = 1; i <= N; i = checked(i + 1))
        {
            Map[i] = i;
        }

        for (int j = 1; j < N; j = checked(j + 1))
        {
            int swapIndex = RandomInt(checked(j + 1), N, cZenraraRanGen);
            int temp = Map[j];
            Map[j] = Map[swapIndex];
            Map[swapIndex] = temp;
        }
    }

    /// <summary>
    /// Runs the interchange search from every subset size in turn, each of which fixes the number
    /// of included parts. Every size is reported afterwards.
    /// </summary>
    public static void SimulatedAnnealing()
    {
        StepwiseInit();
        BranchBound.NDo = 0;
        for (int size = 1; size <= checked(ModSpecSearch.NOptional + 1); size = checked(size + 1))
        {
            gNPassesCompleted = 0;
            // Interchange replaces StepwiseBest[size] in place through ref with the best model
            // seen during the search.
            Interchange(ref StepwiseBest[size]);
        }

        // Results are reported only after every size has been searched.
        int count = checked(ModSpecSearch.NOptional + 1);
        for (int i = 1; i <= count; i = checked(i + 1))
        {
            BranchBound.AddToExhaustive(StepwiseBest[i]);
        }
    }

    /// <summary>
    /// Builds a nested chain. The empty subset goes into slot 1, then parts are switched on in the
    /// random order Map[1], Map[2], ..., and the subset with k parts goes into slot k + 1. With
    /// NOptional 3 and Map 2, 3, 1 the slots hold {}, {2}, {2, 3} and {1, 2, 3}.
    /// </summary>
    private static void StepwiseInit()
    {
        int[] Map = null;
        StepwiseBest = new CFunctionValue[checked(ModSpecSearch.NOptional + 2)];
        gNPassesCompleted = -1;
        MakeRandomPermutation(ref Map, ModSpecSearch.NOptional);
        bool[] flags = new bool[checked(ModSpecSearch.NOptional + 1)];
        for (int i = 1; i <= ModSpecSearch.NOptional; i = checked(i + 1))
        {
            flags[i] = false;
        }

        CFunctionValue cFunctionValue = new CFunctionValue();
        cFunctionValue.EvaluateBinaryFlags(BranchBound.gSem, flags);
        IncrementFlood();
        StepwiseBest[1] = cFunctionValue;
        for (int k = 1; k <= ModSpecSearch.NOptional; k = checked(k + 1))
        {
            flags[Map[k]] = true;
            cFunctionValue = new CFunctionValue();
            cFunctionValue.EvaluateBinaryFlags(BranchBound.gSem, flags);
            checked
            {
                // Progress here counts chain positions out of NOptional + 1, not NDo.
                FrmProgress.DefInstance.Flood(k + 1, ModSpecSearch.NOptional + 1);
                StepwiseBest[checked(k + 1)] = cFunctionValue;
            }
        }
    }

    internal static void TraceAllF()
    {
        int count = checked(ModSpecSearch.NOptional + 1);
        for (int i = 1; i <= count; i = checked(i + 1))
        {
            TraceF(i, StepwiseBest[i]);
        }
    }

    /// <summary>
    /// Writes the fit figures of f, then one line per entry of its unpacked subset.
    /// </summary>
    internal static void TraceF(int i, CFunctionValue f)
    {
        Trace.WriteLine("i = " + i);
        Trace.WriteLine("y_Status = " + f.y_Status);
        Trace.WriteLine("y_Admissible = " + f.y_Admissible);
        Trace.WriteLine("y_NParameters = " + f.y_NParameters);
        Trace.WriteLine("y_P = " + f.y_P);
        Trace.WriteLine("y_Stable = " + f.y_Stable);
        Trace.WriteLine("y_Value = " + f.y_Value);
        bool[] Flags = null;
        ModSpecSearch.UnpackPackedSubsetToBoolean(ModSpecSearch.NOptional, ref Flags, f.y_PackedSubset);
        Trace.Write("subset: ");
        for (int k = 0; k < Flags.Length; k = checked(k + 1))
        {
            Trace.WriteLine(" " + Flags[k]);
        }

        Trace.WriteLine("");
        Trace.WriteLine("");
    }

    /// <summary>
    /// Tries adding each excluded part to the subset in slot i, keeps the best result in slot i + 1
    /// and returns true if any slot improved. i stops below NOptional because only one subset has
    /// every part. FirstTimeThrough starts halfway, at slot 3 for NOptional 7. Because i ascends, a
    /// subset just improved into slot i + 1 is extended again at the next i within the same sweep.
    /// </summary>
    private static bool StepwiseForward(bool FirstTimeThrough)
    {
        bool[] Flags = null;
        BranchBound.NDo = 0;
        bool result = false;
        int first = (FirstTimeThrough ? (ModSpecSearch.NOptional / 2) : 1);
        for (int i = first; i < ModSpecSearch.NOptional; i = checked(i + 1))
        {
            ModSpecSearch.UnpackPackedSubsetToBoolean(ModSpecSearch.NOptional, ref Flags, StepwiseBest[i].y_PackedSubset);
            for (int j = 1; j <= ModSpecSearch.NOptional; j = checked(j + 1))
            {
                if (BranchBound.StopPending)
                {
                    break;
                }

                if (!Flags[j])
                {
                    // Flipping on, evaluating and flipping back makes every j start from slot i's
                    // own subset.
                    Flags[j] = !Flags[j];
                    CFunctionValue cFunctionValue = new CFunctionValue();
                    cFunctionValue.EvaluateBinaryFlags(BranchBound.gSem, Flags);
                    IncrementFlood();
                    if (cFunctionValue.BetterThan(StepwiseBest[checked(i + 1)]))
                    {
                        StepwiseBest[checked(i + 1)] = cFunctionValue;
                        result = true;
                    }

                    Flags[j] = !Flags[j];
                }
            }

            if (BranchBound.StopPending)
            {
                break;
            }
        }

        return result;
    }

    /// <summary>
    /// Counts one more evaluated model and shows the count against BranchBound.gProjectedNmodels.
    /// </summary>
    private static void IncrementFlood()
    {
        BranchBound.NDo = checked(BranchBound.NDo + 1);
        FrmProgress.DefInstance.Flood(BranchBound.NDo, BranchBound.gProjectedNmodels);
    }

    /// <summary>
    /// Works like StepwiseForward in reverse, removing each included part from the subset in slot i
    /// and keeping the best result in slot i - 1. i stops at 3, so slot 1, the one empty subset, is
    /// never a target. FirstTimeThrough starts at NOptional / 2 + 1, and because i descends,
    /// improvements carry downward within one sweep.
    /// </summary>
    private static bool StepwiseBackward(bool FirstTimeThrough)
    {
        bool[] Flags = null;
        BranchBound.NDo = 0;
        bool result = false;
        int first = (FirstTimeThrough ? checked(ModSpecSearch.NOptional / 2 + 1) : checked(ModSpecSearch.NOptional + 1));
        for (int i = first; i >= 3; i = checked(i - 1))
        {
            ModSpecSearch.UnpackPackedSubsetToBoolean(ModSpecSearch.NOptional, ref Flags, StepwiseBest[i].y_PackedSubset);
            for (int j = 1; j <= ModSpecSearch.NOptional; j = checked(j + 1))
            {
                if (BranchBound.StopPending)
                {
                    break;
                }

                if (Flags[j])
                {
                    Flags[j] = !Flags[j];
                    CFunctionValue cFunctionValue = new CFunctionValue();
                    cFunctionValue.EvaluateBinaryFlags(BranchBound.gSem, Flags);
                    IncrementFlood();
                    if (cFunctionValue.BetterThan(StepwiseBest[checked(i - 1)]))
                    {
                        StepwiseBest[checked(i - 1)] = cFunctionValue;
                        result = true;
                    }

                    Flags[j] = !Flags[j];
                }
            }

            if (BranchBound.StopPending)
            {
                break;
            }
        }

        return result;
    }

    /// <summary>
    /// Splits one random permutation: its first NIncluded entries become Included and the next
    /// NExcluded entries become Excluded, both 1-based, so the two counts together may not exceed
    /// NOptional.
    /// </summary>
    private static void MakeRandomIndices(ref int[] Included, int NIncluded, ref int[] Excluded, int NExcluded)
    {
        int[] Map = null;
        MakeRandomPermutation(ref Map, ModSpecSearch.NOptional);
        Included = new int[checked(ModSpecSearch.NOptional + 1)];
        Excluded = new int[checked(ModSpecSearch.NOptional + 1)];
        for (int i = 1; i <= NIncluded; i = checked(i + 1))
        {
            Included[i] = Map[i];
        }

        for (int j = 1; j <= NExcluded; j = checked(j + 1))
        {
            Excluded[j] = Map[checked(NIncluded + j)];
        }
    }

    /// <summary>
    /// Tries every swap of one Included entry with one Excluded entry, fitting the model from the
    /// Excluded list. A swap is kept when its fit is better than CurrentF, or, when both fits
    /// converged and it is worse by more than 0.001, with probability exp(-delta / Temperature).
    /// Otherwise it is swapped back. With delta 0.5 and Temperature 1 the chance is about 0.61.
    /// Returns the number of kept swaps.
    /// </summary>
    private static int InterchangeOnePass(int[] Included, int NIncluded, int[] Excluded, int NExcluded, ref CFunctionValue CurrentF, CZenraraRanGen ARand, double Temperature, ref double Percentage, ref double Spread, ref CFunctionValue BestEverF)
    {
        int result = 0;
        Spread = 0.0;
        double nUphill = 0.0;
        double nUphillAccepted = 0.0;
        int nEvaluated = 0;
        for (int i = 1; i <= NIncluded; i = checked(i + 1))
        {
            for (int j = 1; j <= NExcluded; j = checked(j + 1))
            {
                if (BranchBound.StopPending)
                {
                    break;
                }

                int temp = Included[i];
                Included[i] = Excluded[j];
                Excluded[j] = temp;
                CFunctionValue cFunctionValue = new CFunctionValue();
                cFunctionValue.Evaluate(BranchBound.gSem, Excluded, NExcluded);
                BranchBound.NDo = checked(BranchBound.NDo + 1);
                nEvaluated = checked(nEvaluated + 1);
                FrmProgress.DefInstance.Flood(nEvaluated, checked(NIncluded * NExcluded));
                bool accept = false;
                // BestEverF can change only on a move that beats the current fit.
                if (cFunctionValue.BetterThan(CurrentF))
                {
                    accept = true;
                    if (cFunctionValue.BetterThan(BestEverF))
                    {
                        BestEverF = cFunctionValue;
                    }
                }
                else if (cFunctionValue.y_Status == EDerivStatus.kConverged && CurrentF.y_Status == EDerivStatus.kConverged)
                {
                    // Every converged try that is not better counts as uphill, including those
                    // within 0.001, which are never kept.
                    double delta = cFunctionValue.y_Value - CurrentF.y_Value;
                    nUphill += 1.0;
                    if (delta > 0.001 && ARand.NextUniform() < Math.Exp((0.0 - delta) / Temperature))
                    {
                        nUphillAccepted += 1.0;
                        accept = true;
                    }
                }

                if (accept)
                {
                    result = checked(result + 1);
                    if (cFunctionValue.y_Status == EDerivStatus.kConverged && CurrentF.y_Status == EDerivStatus.kConverged)
                    {
                        // Spread ends as the largest value change among kept swaps between
                        // converged fits.
                        double change = Math.Abs(cFunctionValue.y_Value - CurrentF.y_Value);
                        if (change > Spread)
                        {
                            Spread = change;
                        }
                    }

                    CurrentF = cFunctionValue;
                }
                else
                {
                    temp = Included[i];
                    Included[i] = Excluded[j];
                    Excluded[j] = temp;
                }
            }

            if (BranchBound.StopPending)
            {
                break;
            }
        }

        // Percentage is the share of uphill tries that were kept, or 0 when there were none.
        if (nUphill > 0.0)
        {
            Percentage = 100.0 * (nUphillAccepted / nUphill);
        }
        else
        {
            Percentage = 0.0;
        }

        return result;
    }

    /// <summary>
    /// The first pass runs at 1E+20, where exp(-delta / 1E+20) is about 1, so nearly every uphill
    /// move is kept while Spread is measured. The temperature then becomes Spread / 10, or 100 when
    /// Spread is 0, and is multiplied by 0.9 after each later pass: Spread 5 gives 0.5, then 0.45,
    /// then 0.405. Passes stop when one keeps no swap or a stop is pending, and CurrentF ends as
    /// the best fit seen.
    /// </summary>
    private static void Interchange(ref CFunctionValue CurrentF)
    {
        CZenraraRanGen ARand = new CZenraraRanGen();
        int[] Included = null;
        int[] Excluded = null;
        CFunctionValue bestEver = CurrentF;
        // The excluded count is the packed subset length of the fit passed in, and the rest of
        // NOptional is included.
        int nExcluded = CurrentF.y_PackedSubset.Length;
        int nIncluded = checked(ModSpecSearch.NOptional - nExcluded);
        MakeRandomIndices(ref Included, nIncluded, ref Excluded, nExcluded);
        double Percentage = 0.0;
        double Spread = 0.0;
        double Temperature = 1E+20;
        InterchangeOnePass(Included, nIncluded, Excluded, nExcluded, ref CurrentF, ARand, Temperature, ref Percentage, ref Spread, ref bestEver);
        gNPassesCompleted = checked(gNPassesCompleted + 1);
        if (Spread == 0.0)
        {
            Temperature = 100.0;
        }
        else
        {
            Temperature = Spread / 10.0;
        }

        while (true)
        {
            if (BranchBound.StopPending)
            {
                break;
            }

            if (InterchangeOnePass(Included, nIncluded, Excluded, nExcluded, ref CurrentF, ARand, Temperature, ref Percentage, ref Spread, ref bestEver) == 0)
            {
                break;
            }

            Temperature *= 0.9;
            gNPassesCompleted = checked(gNPassesCompleted + 1);
        }

        CurrentF = bestEver;
    }

    /// <summary>
    /// Alternates sweeps, forward first. The loop can end only after at least two passes, so a
    /// first forward sweep with no gain is still followed by a backward one. After that, any sweep
    /// without improvement ends it, and every slot is then reported.
    /// </summary>
    public static void Stepwise()
    {
        StepwiseInit();
        bool forward = true;
        gNPassesCompleted = 0;
        while (true)
        {
            bool improved = (forward ? StepwiseForward(FirstTimeThrough: false) : StepwiseBackward(FirstTimeThrough: false));
            forward = !forward;
            gNPassesCompleted = checked(gNPassesCompleted + 1);
            if (gNPassesCompleted >= 2 && !improved)
            {
                break;
            }

            if (BranchBound.StopPending)
            {
                break;
            }
        }

        int count = checked(ModSpecSearch.NOptional + 1);
        for (int i = 1; i <= count; i = checked(i + 1))
        {
            BranchBound.AddToExhaustive(StepwiseBest[i]);
        }
    }

    /// <summary>
    /// Reports the empty subset, then in each of NOptional steps switches on the part whose model
    /// is best and reports that model. This gives a chain of NOptional + 1 models ending at the
    /// full set.
    /// </summary>
    public static void Forward()
    {
        CFunctionValue cFunctionValue = new CFunctionValue();
        bool[] array = new bool[checked(ModSpecSearch.NOptional + 1)];
        for (int i = 1; i <= ModSpecSearch.NOptional; i = checked(i + 1))
        {
            array[i] = false;
        }

        cFunctionValue.EvaluateBinaryFlags(BranchBound.gSem, array);
        IncrementFlood();
        BranchBound.AddToExhaustive(cFunctionValue);
        for (int step = 1; step <= ModSpecSearch.NOptional; step = checked(step + 1))
        {
            ForwardStep(array);
        }
    }

    /// <summary>
    /// Same as Forward, but it starts from the full set and switches one part off per step.
    /// </summary>
    public static void Backward()
    {
        CFunctionValue cFunctionValue = new CFunctionValue();
        bool[] array = new bool[checked(ModSpecSearch.NOptional + 1)];
        for (int i = 1; i <= ModSpecSearch.NOptional; i = checked(i + 1))
        {
            array[i] = true;
        }

        cFunctionValue.EvaluateBinaryFlags(BranchBound.gSem, array);
        IncrementFlood();
        BranchBound.AddToExhaustive(cFunctionValue);
        for (int step = 1; step <= ModSpecSearch.NOptional; step = checked(step + 1))
        {
            BackwardStep(array);
            FrmProgress.DefInstance.Flood(BranchBound.NDo, BranchBound.gProjectedNmodels);
        }
    }

    /// <summary>
    /// Tries switching off each included part in turn, restoring it after each try. The first try
    /// is fitted straight into best, and later ones go into candidate and replace best only when
    /// BetterThan holds, so ties keep the lower index. The winner is reported and its flag cleared
    /// in b, which the caller reuses for the next step.
    /// </summary>
    private static void BackwardStep(bool[] b)
    {
        int bestIndex = 0;
        CFunctionValue candidate = new CFunctionValue();
        CFunctionValue best = new CFunctionValue();
        bool haveBest = false;
        for (int i = 1; i <= ModSpecSearch.NOptional; i = checked(i + 1))
        {
            if (b[i])
            {
                b[i] = !b[i];
                if (haveBest)
                {
                    candidate.EvaluateBinaryFlags(BranchBound.gSem, b);
                    IncrementFlood();
                    if (candidate.BetterThan(best))
                    {
                        best = candidate;
                        bestIndex = i;
                        // best now refers to this object, so the next try needs a fresh one.
                        candidate = new CFunctionValue();
                    }
                }
                else
                {
                    best.EvaluateBinaryFlags(BranchBound.gSem, b);
                    IncrementFlood();
                    bestIndex = i;
                    haveBest = true;
                }

                b[i] = !b[i];
            }
        }

        BranchBound.AddToExhaustive(best);
        b[bestIndex] = !b[bestIndex];
    }

    /// <summary>
    /// Switches on each excluded part in turn and keeps the one giving the best fit, following the
    /// same scheme as BackwardStep. It then sets that flag in the caller's array.
    /// </summary>
    private static void ForwardStep(bool[] b)
    {
        int bestIndex = 0;
        CFunctionValue candidate = new CFunctionValue();
        CFunctionValue best = new CFunctionValue();
        bool haveBest = false;
        for (int i = 1; i <= ModSpecSearch.NOptional; i = checked(i + 1))
        {
            if (!b[i])
            {
                b[i] = !b[i];
                if (haveBest)
                {
                    candidate.EvaluateBinaryFlags(BranchBound.gSem, b);
                    IncrementFlood();
                    if (candidate.BetterThan(best))
                    {
                        best = candidate;
                        bestIndex = i;
                        candidate = new CFunctionValue();
                    }
                }
                else
                {
                    best.EvaluateBinaryFlags(BranchBound.gSem, b);
                    IncrementFlood();
                    bestIndex = i;
                    haveBest = true;
                }

                b[i] = !b[i];
            }
        }

        BranchBound.AddToExhaustive(best);
        b[bestIndex] = !b[bestIndex];
    }
}

/// <summary>Status of a fit: FitModel gives 0 when the estimation converged.</summary>
internal static class EDerivStatus
{
    /// <summary>
    /// InterchangeOnePass applies its uphill test and measures Spread only when both fits have this
    /// status.
    /// </summary>
    public const int kConverged = 0;
}
