using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ClassLibrary1;

namespace Zenrara
{
  /// <summary>
  /// Writes lavaan.txt in the Zenrara temp folder: first a per-group table of parameter labels,
  /// then the model in lavaan syntax, section by section.
  /// </summary>
  internal static class ModExportToLavaan
  {
    /// <summary>
    /// Collects warnings raised while one output line is built; each flush writes them after that
    /// line and resets them.
    /// </summary>
    private static MessageAccumulator ma;
    public static void ExportToLavaan()
    {
      // The file is created or overwritten before any check, so an export refused below leaves it
      // empty.
      using (StreamWriter writetext = new StreamWriter(GetPaths.ZenraraTemp() + "lavaan.txt"))
      {
        ma = new MessageAccumulator();

        // Determine whether the model allows different path diagrams for different groups in this multiple-group model.
        if (Pd.GetNGroups() > 1)
        {
          if (ADRAW.default_allow_distinct)
          {
            Su.ErrorMsgBox(Rr.Xr("11990_This multiple-group model allows different path diagrams for different groups. Because of this the model cannot be exported to lavaan."));
            return;
          }
        }

        string[,] value1ByGroup = null; // Correct Value1s
        string[,] value2ByGroup = null;
        // All groups' labels are read first, because ADRAW.Objects holds only the current group's
        // values.
        GetParameterLabelsForAllGroups(ref value1ByGroup, ref value2ByGroup, writetext);

        // Get the subset of PDElements that are needed.
        List<PDElement> theseObjects = new List<PDElement>();
        foreach (PDElement e in ADRAW.Objects)
        {
          if (e.IsPath())
          {
            // A path from a latent, or from a unique with a non-unit weight, to an observed
            // variable is written as a "=~" term. It is kept out of the regression set so it is
            // not written twice.
            bool canThrowAway = IsLatentOrUniqueWithNonUnitWeight(value1ByGroup, ADRAW.Objects[e.Obj1])
                                && ADRAW.Objects[e.Obj2].IsObservedVariable();
            if (!canThrowAway)
            {
              theseObjects.Add(e);
            }
          }
        }

        writetext.WriteLine(""); // To separate what's being explored from the entire model.
        writetext.WriteLine("#Latent variables");
        // first the latent variables
        foreach (PDElement latent in ADRAW.Objects)
        {
          // A weighted unique is exported as a factor of its own. Example output: "F1 =~ x1 + 2 *
          // x2".
          if (IsLatentOrUniqueWithNonUnitWeight(value1ByGroup, latent))
          {
            bool found = false;
            foreach (PDElement observed in ADRAW.Objects) // Which observed variables emanate from this latent?
            {
              if (observed.IsPath())
              {
                if (ADRAW.Objects[observed.Obj1] == latent && ADRAW.Objects[observed.Obj2].IsObservedVariable())
                {
                  if (found)
                  {
                    writetext.Write(" + ");
                  }
                  else
                  {
                    writetext.Write(ADRAW.Objects[observed.Obj1].NameOrCaption + " =~ ");
                    found = true;
                  }

                  writetext.Write(PremultiplyByVec(value1ByGroup, observed.MyIndex) + ADRAW.Objects[observed.Obj2].NameOrCaption);
                }
              }
            }

            if (found)
            {
              writetext.WriteLine("");
              ma.ShowAnyMessages(writetext);
            }
          }
        }

        writetext.WriteLine(""); // To separate what's being explored from the entire model.
        writetext.WriteLine("#Regression weights");
        // Regression weights
        foreach (PDElement endogenous in ADRAW.Objects)
        {
          if (endogenous.IsEndogenousVariable())
          {
            bool found = false;
            foreach (PDElement parentID in theseObjects)
            {
              // Paths leaving unique variables are never written as regressions.
              if (ADRAW.Objects[parentID.Obj2] == endogenous && !ADRAW.Objects[parentID.Obj1].IsUniqueVariable())
              {
                if (found)
                {
                  writetext.Write(" + " + PremultiplyByVec(value1ByGroup, parentID.MyIndex) + ADRAW.Objects[parentID.Obj1].NameOrCaption);
                }
                else
                {
                  // Example output: "y ~ b1 * x1 + x2".
                  writetext.Write(ADRAW.Objects[parentID.Obj2].NameOrCaption + " ~ " + PremultiplyByVec(value1ByGroup, parentID.MyIndex) + ADRAW.Objects[parentID.Obj1].NameOrCaption);
                  found = true;
                }
              }
            }

            if (found)
            {
              writetext.WriteLine("");
              ma.ShowAnyMessages(writetext);
            }
          }
        }

        writetext.WriteLine("");
        writetext.WriteLine("#Variances");
        // Variances
        for (int exoVarIsUnique = 0; exoVarIsUnique <= 1; exoVarIsUnique++)
        {
          foreach (PDElement exogenous in ADRAW.Objects)
          {
            if (exogenous.IsExogenousVariable())
            {
              PDElement trueExogenousVariable = GetVariableOrItsUniqueVariable(value1ByGroup, exogenous);
              // Note: trueExogenousVariable will equal exogenous UNLESS the exogenous variable is unique. If
              // exogenous is indeed unique (and not premultiplied at all), then the variance for the unique will
              // be exported as a variance for the parent latent variable.
              if ((exoVarIsUnique == 0) != exogenous.IsUniqueVariable()) // Export either the latent variances or the unique variances on this pass.
              {
                // For a unique folded into its target, the name is the target's but the label is
                // the unique's own, e.g. "y1 ~~ v * y1".
                writetext.WriteLine(trueExogenousVariable.NameOrCaption + " ~~ " + PremultiplyByVec(value1ByGroup, exogenous.MyIndex) + trueExogenousVariable.NameOrCaption);
                ma.ShowAnyMessages(writetext);
              }
            }
          }
        }

        writetext.WriteLine("");
        writetext.WriteLine("#Covariances");
        // Covariances
        for (int exoVar1IsUnique = 0; exoVar1IsUnique <= 1; exoVar1IsUnique++)
        {
          for (int exoVar2IsUnique = 0; exoVar2IsUnique <= 1; exoVar2IsUnique++)
          {
            foreach (PDElement exogenous in ADRAW.Objects)
            {
              if (exogenous.IsExogenousVariable())
              {
                foreach (PDElement covSp in ADRAW.Objects)
                {
                  if (covSp.IsCovariance())
                  {
                    if (ADRAW.Objects[covSp.Obj1] == exogenous)
                    {
                      var var1 = ADRAW.Objects[covSp.Obj1];
                      var var2 = ADRAW.Objects[covSp.Obj2];
                      if (((exoVar1IsUnique == 0) != var1.IsUniqueVariable()) && ((exoVar2IsUnique == 0) != var2.IsUniqueVariable()))
                      {
                        // Export the covariance if the two variables are allowed to vary on this pass AND
                        // if their variances are either unique or not, as specified on this pass.
                        writetext.WriteLine(GetVariableOrItsUniqueVariable(value1ByGroup, var1).NameOrCaption + " ~~ " + PremultiplyByVec(value1ByGroup, covSp.MyIndex) + GetVariableOrItsUniqueVariable(value1ByGroup, var2).NameOrCaption);
                        ma.ShowAnyMessages(writetext);
                      }
                    }
                  }
                }
              }
            }
          }
        }

        // Intercepts (means)
        if (ADRAW.AnalysisPropertiesForm.IsEstimatingMeans())
        {
          writetext.WriteLine("");
          writetext.WriteLine("#Intercepts");
          foreach (PDElement v in ADRAW.Objects)
          {
            // The intercept is left out only when Value2 is zero in every group, and the multiplier
            // covers every group, e.g. "y ~ c(m1,m2) * 1".
            if (v.IsVariable() && Enumerable.Range(0, value2ByGroup.GetLength(1)).Any(g => !IsZero(value2ByGroup[v.MyIndex - 1, g])))
            {
              // Export the intercept for this variable.
              writetext.WriteLine(v.NameOrCaption + " ~ " + PremultiplyByVec(value2ByGroup, v.MyIndex) + "1");
              ma.ShowAnyMessages(writetext);
            }
          }
        }

        writetext.WriteLine("");
        writetext.WriteLine("#Parameter Constraints");

        // Define Constraints using := AND constraints per se. There seems to be no benefit to writing parameter constraints one way or the other.
        // The '' = '' way is more familiar to Zenrara users and is less typing.
        string[] nameArray = null; // Model labels.
        string[] constraintArray = null;
        Pd.GetModels(ref nameArray, ref constraintArray);

        // Model list positions start at 0, while nameArray is used from index 1.
        int modelNumber = ADRAW.cmf.MFmodelList.SelectedIndex + 1;
        DoOneConstraint(nameArray, constraintArray, modelNumber, writetext);
      }
    }

    /// <summary>
    /// True for every latent variable. Also true for a unique whose path weight is not exactly 1 in
    /// at least one group; such a unique is exported as a factor instead of being folded into its
    /// target.
    /// </summary>
    private static bool IsLatentOrUniqueWithNonUnitWeight(string[,] value1ByGroup, PDElement eVariable)
    {
      // The main use is to determine which elements can be left out of the lavaan package. These would obscure the existence of
      // unique variables with non-unit weights. The other use is to determine the true exogenous variable.
      int nGroups = value1ByGroup.GetLength(1);
      if (eVariable.IsLatentVariable())
      {
        return true;
      }
      else
      {
        if (eVariable.IsUniqueVariable())
        {
          PDElement uniquesPath = GetPathFromVariable(eVariable);
          for (int groupNumber = 0; groupNumber < nGroups; groupNumber++)
            if (!IsOne(value1ByGroup[uniquesPath.MyIndex - 1, groupNumber]))
            {
              return true;
            }
        }

        return false;
      }
    }

    private static void GetParameterLabelsForAllGroups(ref string[,] groupLabels1, ref string[,] groupLabels2, StreamWriter writetext)
    {
      // The previous group is restored in the finally block, so the diagram shows the same group
      // even after an exception.
      int previouslyDisplayedGroup = ADRAW.gCurrentGroup;
      MODULE1.Stow_current_group();

      // Get a matrix of all the correct parameter labels Values (both 1 and 2). The matrix contains labels (not numbers) because of the use of "r", etc.
      int nGroups = Pd.GetNGroups();
      // Rows are object number minus 1 and columns are group number minus 1.
      groupLabels1 = new string[ADRAW.NObjects + 1, nGroups];
      groupLabels2 = new string[ADRAW.NObjects + 1, nGroups];
      try
      {
        // The array width comes from Pd.GetNGroups(); this loop assumes dbGraphics.ngroups holds
        // the same count.
        for (int groupNumber = 1; groupNumber <= CPublicVariables.dbGraphics.ngroups; groupNumber++)
        {
          Module1d.MakeCurrentGroup(groupNumber);
          for (int objNumber = 1; objNumber <= ADRAW.NObjects; objNumber++)
          {
            groupLabels1[objNumber - 1, groupNumber - 1] = ADRAW.Objects[objNumber].Value1;
            groupLabels2[objNumber - 1, groupNumber - 1] = ADRAW.Objects[objNumber].Value2;
          }
        }
      }
      finally
      {
        Module1d.MakeCurrentGroup(previouslyDisplayedGroup);
      }

      // Show the full matrix of all the correct parameter labels.
      for (int objNumber = 1; objNumber <= ADRAW.NObjects; objNumber++)
      {
        PDElement obj = ADRAW.Objects[objNumber];
        if (obj.IsVariable())
        {
          writetext.Write(obj.NameOrCaption + " ");
        }
        else if (obj.IsCovariance() || obj.IsPath())
        {
          writetext.Write(ADRAW.Objects[obj.Obj1].NameOrCaption + ".." + ADRAW.Objects[obj.Obj2].NameOrCaption + "  ");
        }

        for (int groupNumber = 1; groupNumber <= nGroups; groupNumber++)
        {
          writetext.Write("=== [" + groupLabels1[objNumber - 1, groupNumber - 1] + "] [" + groupLabels2[objNumber - 1, groupNumber - 1] + "],   ");
        }

        writetext.WriteLine("");
      }
    }

    private static void DoOneConstraint(string[] nameArray, string[] constraintArray, int modelNumber, StreamWriter writetext)
    {
      // Blanking the name of the model being expanded stops any later reference to it from
      // matching, so cyclic references end. A model named twice is expanded only once; the second
      // mention reaches DoMultipleEqualities with no "=" and writes nothing.
      nameArray[modelNumber] = ""; // For avoiding recursion problems, there are two ways to do this, e.g., using a hash table or just wiping out the constraint as we go.

      // Break the constraints down into individual constraints, separated by semicolons.
      string accumulatedConstraintsOneModel = constraintArray[modelNumber];
      // For example, "a = b; M2" gives the equality "a = b" and a reference to the model named M2.
      string[] ar = accumulatedConstraintsOneModel.Split(';');
      for (int j = 0; j < ar.Count(); j++)
      {
        // An individual constraint is either a series of variables chained together with "=" signs, or it's a model name.
        string s = ar[j].Trim();
        if (!string.IsNullOrEmpty(s))
        {
          var nextModelNum = GetModelNumberFromName(nameArray, s);
          if (nextModelNum == 0)
          {
            DoMultipleEqualities(ar[j], writetext);
          }
          else
          {
            DoOneConstraint(nameArray, constraintArray, nextModelNum, writetext); // Jump to that model and continue.
          }
        }
      }
    }

    private static void DoMultipleEqualities(string multipleEqualities, StreamWriter writetext)
    {
      // For example, "a = b = c" writes "a == b" and "b == c". An empty piece, as in "a = = b",
      // writes a comment and no constraint.
      string[] equality = multipleEqualities.Split('=');
      for (int j = 0; j < equality.Length; j++)
      {
        equality[j] = equality[j].Trim();
        if (string.IsNullOrEmpty(equality[j]))
        {
          writetext.WriteLine($"# {Rr.Xr("999999_A model constraint cannot be parsed:")} {multipleEqualities}");
          return;
        }
      }

      for (int j = 1; j < equality.Length; j++)
      {
        writetext.WriteLine(equality[j - 1] + " == " + equality[j]);
      }
    }

    // Returns 0 if the constraint refers to a simple expression (variable or covariance), rather than a reference to another model.
    private static int GetModelNumberFromName(string[] nameArray, string name)
    {
      // Index 0 is skipped, so model numbers start at 1; names are compared ignoring case.
      for (int i = 1; i < nameArray.Count(); i++)
      {
        if (nameArray[i].ToLower() == name.ToLower())
        {
          return i;
        }
      }

      return 0;
    }

    private static string PremultiplyBy(string s)
    {
      // For example, "2" gives "2 * ", and a blank label gives "", which leaves the term without a
      // multiplier.
      s = RemoveStartValues(s.Trim());
      if (string.IsNullOrEmpty(s))
      {
        return s;
      }
      else
      {
        return s + " * ";
      }
    }

    private static string PremultiplyByVec(string[,] groupLabels, int objectNumber)
    {
      // The multiplier when multiplying two variables can either be a constant or an easily definable function of the
      // group membership variable. Here, we distinguish among these cases.

      int nGroups = groupLabels.GetLength(1); // The second dimension
      // One group gives a scalar multiplier. More groups give an R vector, e.g. labels "2", "",
      // "2" give "c(2,NA,2) * ".
      if (nGroups == 1)
      {
        // Common case; no vectorization needed.
        return PremultiplyBy(groupLabels[objectNumber - 1, 0]);
      }
      else
      {
        // Otherwise, the multiplier is a vector.
        string[] nonblankLabels = new string[nGroups];
        bool atLeastOneNumericLabel, atLeastOneNonnumericLabel;
        for (int groupNumber = 0; groupNumber < nGroups; groupNumber++)
        {
          nonblankLabels[groupNumber] = groupLabels[objectNumber - 1, groupNumber].Trim();
          nonblankLabels[groupNumber] = RemoveStartValues(nonblankLabels[groupNumber]);
        }

        atLeastOneNumericLabel = false;
        atLeastOneNonnumericLabel = false;
        for (int groupNumber = 0; groupNumber < nGroups; groupNumber++)
        {
          if (string.IsNullOrEmpty(nonblankLabels[groupNumber]))
          {
            continue;
          }
          else if (NumericHelper.IsNumeric(nonblankLabels[groupNumber]))
          {
            atLeastOneNumericLabel = true;
          }
          else
          {
            atLeastOneNonnumericLabel = true;
          }
        }

        if (!atLeastOneNumericLabel && !atLeastOneNonnumericLabel)
        {
          // The labels are all blank, which means they were all equal to 1 (since the obvious value is assumed when the label is missing.
          // You do not need to premultiply anything.
          return "";
        }
        else
        {
          // At least one group has a non-blank label.
          if (atLeastOneNumericLabel || atLeastOneNonnumericLabel)
          {
            // The multiplier is a vector of constants or labels. Replace the missing values in the vector with "NA"
            for (int groupNumber = 0; groupNumber < nGroups; groupNumber++)
            {
              // Blanks become NA whether the non-blank labels are numeric or not.
              if (string.IsNullOrEmpty(nonblankLabels[groupNumber]))
              {
                nonblankLabels[groupNumber] = "NA";
              }
            }
          }

          // The vector is still written; the error comment follows the line.
          if (atLeastOneNumericLabel && atLeastOneNonnumericLabel)
          {
            // Not allowed to mix constants and labels in the same multiplication vector.
            ma.FoundMixedNumericAndNonnumeric();
          }

          // All other cases (label improper though it may be) fall through to here, which constructs the multiplier.
          string vec = "c(";
          for (int groupNumber = 0; groupNumber < nGroups; groupNumber++)
          {
            vec += nonblankLabels[groupNumber];
            if (groupNumber == (nGroups - 1))
            {
              vec += ")";
            }
            else
            {
              vec += ",";
            }
          }

          return vec + " * ";
        }
      }
    }

    /// <summary>
    /// A label ending in "?" is dropped entirely. With a ":", only the text before the first colon
    /// is kept, e.g. "b1 : 0.7" gives "b1". Both cases raise the start-value warning.
    /// </summary>
    private static string RemoveStartValues(string s)
    {
      if (string.IsNullOrEmpty(s))
      {
        return "";
      }
      else if (s.Trim().EndsWith("?"))
      {
        ma.FoundStartValues();
        return ""; // Indicates to change the value to 1.
      }
      else if (s.Contains(":"))
      {
        ma.FoundStartValues();
        string[] parts = s.Split(':');
        return parts[0].Trim();
      }
      else
      {
        return s;
      }
    }

    private static bool IsZero(string s)
    {
      // Non-numeric text is never zero or one, so a non-numeric weight on a unique's path counts
      // as non-unit.
      return NumericHelper.IsNumeric(s) && double.Parse(s) == 0;
    }

    private static bool IsOne(string s)
    {
      return NumericHelper.IsNumeric(s) && double.Parse(s) == 1;
    }

    /// <summary>
    /// A unique whose weight is 1 in every group is replaced by the variable its path points to.
    /// Its variance and covariances are then written under that name.
    /// </summary>
    private static PDElement GetVariableOrItsUniqueVariable(string[,] value1ByGroup, PDElement ePossiblyUnique)
    {
      // If a variable is unique, export the variable its path points to.
      if (!ePossiblyUnique.IsUniqueVariable())
      {
        return ePossiblyUnique;
      }
      else if (IsLatentOrUniqueWithNonUnitWeight(value1ByGroup, ePossiblyUnique))
      {
        return ePossiblyUnique;
      }

      return ADRAW.Objects[GetPathFromVariable(ePossiblyUnique).Obj2];
    }

    /// <summary>
    /// Uses the first path leaving eVariable; callers pass only unique variables.
    /// </summary>
    private static PDElement GetPathFromVariable(PDElement eVariable)
    {
      // assume it IsUniqueVariable()
      PDElement foundElement = null;
      foreach (PDElement maybe in ADRAW.Objects)
      {
        foundElement = maybe;
        if (maybe.IsPath() && ADRAW.Objects[maybe.Obj1] == eVariable)
        {
          break;
        }
      }

      return foundElement;
    }
  }

  /// <summary>
  /// Flags stay set until ShowAnyMessages writes them, so each warning follows the line whose
  /// building raised it.
  /// </summary>
  internal class MessageAccumulator
  {
    // Class for accumulating messages for the user about the export. Different types of messages are possible.

    public MessageAccumulator()
    {
      this.Init();
    }

    private void Init()
    {
      mixedNumericAndNonnumeric = false;
      startValuesNotExported = false;
    }

    private bool mixedNumericAndNonnumeric;
    public void FoundMixedNumericAndNonnumeric()
    {
      mixedNumericAndNonnumeric = true;
    }

    private bool startValuesNotExported;
    public void FoundStartValues()
    {
      startValuesNotExported = true;
    }

    public void ShowAnyMessages(StreamWriter writetext)
    {
      if (mixedNumericAndNonnumeric)
      {
        writetext.WriteLine("# " + Rr.Xr("999999_(ERROR) On the previous line, a parameter has a numeric value for at least one group, and a non-numeric value for at least one group. lavaan does not allow this."));
      }

      if (startValuesNotExported)
      {
        writetext.WriteLine("# " + Rr.Xr("999999_(WARNING) On the previous line, one or more parameter start values were not exported to lavaan."));
      }

      Init();
    }
  }
}
