using System;
using ClassLibrary1;

namespace PImputerMC
{
    /// <summary>The imputer's groups (colGroups, numbered from 1) and the accessor of their cells.</summary>
    public static class ModGibbs
    {
        /// <summary>The number that stands for a missing value in data files and recodes.</summary>
        public const double ZenraraMissingValue = -1.79E+308;

        public static VBCollection colGroups = new VBCollection();
        public static CGibbsDataServer gib = new CGibbsDataServer();

        /// <summary>The file in which the data layer hands a group's raw data to the imputer.</summary>
        public static string ZenraraDataFileName()
        {
            return GetPaths.ZenraraTemp() + "Data.ZenraraZ";
        }

        /// <summary>Throws when an accessor of the imputer's data returned an error code.</summary>
        public static void ECheck(int errorCode)
        {
            if (errorCode != 0)
            {
                throw new Exception(Su.Macro(Rr.NoTranslate("The imputer's data could not be read (error %1)."), errorCode));
            }
        }
    }

    /// <summary>
    /// Reads single cells of the groups' data by group, case and variable, all numbered from 1.
    /// Each call returns 0, or 1 when a number is out of range.
    /// </summary>
    public class CGibbsDataServer
    {
        private static CGibbsData DataOf(int groupB1, int caseB1, int variableB1)
        {
            if (groupB1 < 1 || groupB1 > ModGibbs.colGroups.Count)
            {
                return null;
            }
            CGibbsData d = ((CGibbsGroup)ModGibbs.colGroups[groupB1]).m_Data;
            return caseB1 < 1 || caseB1 > d.NCases || variableB1 < 1 || variableB1 > d.NVariables ? null : d;
        }

        public int DS_DataScalar(int groupB1, int caseB1, int variableB1, ref double value)
        {
            CGibbsData d = DataOf(groupB1, caseB1, variableB1);
            if (d == null)
            {
                return 1;
            }
            value = d.X[caseB1 - 1, variableB1 - 1];
            return 0;
        }

        public int DS_ConstraintTypeScalar(int groupB1, int caseB1, int variableB1, ref int constraintType)
        {
            CGibbsData d = DataOf(groupB1, caseB1, variableB1);
            if (d == null)
            {
                return 1;
            }
            constraintType = (int)d.Type[caseB1 - 1, variableB1 - 1];
            return 0;
        }

        /// <summary>The number of cases held by group 1, which holds every case when clustering.</summary>
        public int DS_GetGroupOneTotalSampleSize(ref int n)
        {
            if (ModGibbs.colGroups.Count < 1)
            {
                return 1;
            }
            n = ((CGibbsGroup)ModGibbs.colGroups[1]).m_Data.NCases;
            return 0;
        }
    }
}
