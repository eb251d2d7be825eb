using System.Collections.Generic;
using Zenrara;

namespace NS_ExportStan
{
    /// <summary>
    /// What the Stan export needs to know about the path diagram: its observed variable names, its
    /// variables by role, and the sets of exogenous variables joined by covariances (each set gets
    /// one covariance matrix).
    /// </summary>
    internal class CModelInfo
    {
        /// <summary>Names of the observed variables in the model, lower case, each once.</summary>
        public List<string> ObservedVariableNamesInModel = new List<string>();
        /// <summary>Lower-case name to the name as the data file spells it.</summary>
        public Dictionary<string, string> OriginalCaseVariableNames = new Dictionary<string, string>();
        public List<PDElement> ExogenousVariables = new List<PDElement>();
        public List<PDElement> EndogenousVariables = new List<PDElement>();
        public List<PDElement> ExogenousLatentVariables = new List<PDElement>();
        public List<PDElement> EndogenousLatentVariables = new List<PDElement>();
        public List<PDElement> ExogenousObservedVariables = new List<PDElement>();
        public List<PDElement> ExogenousUniqueVariables = new List<PDElement>();
        /// <summary>The connected sets, of two or more variables, that covariances make among the variables.</summary>
        public List<List<PDElement>> CorrelatedVariableSubsets = new List<List<PDElement>>();
        /// <summary>For element i (at index i - 1), the set it belongs to, or null.</summary>
        public List<PDElement>[] MapElementsToSubsets;

        public int NObservedVariablesInModel
        {
            get { return ObservedVariableNamesInModel.Count; }
        }

        public CModelInfo()
        {
            int n = Pd.PDElements.Count;
            MapElementsToSubsets = new List<PDElement>[n];
            for (int i = 1; i <= n; i++)
            {
                PDElement e = Pd.PDElements[i];
                if (!e.IsVariable())
                    continue;
                if (e.IsObservedVariable() && !ObservedVariableNamesInModel.Contains(e.NameOrCaption.ToLower()))
                    ObservedVariableNamesInModel.Add(e.NameOrCaption.ToLower());
                if (e.IsExogenousVariable())
                {
                    ExogenousVariables.Add(e);
                    if (e.IsLatentVariable()) ExogenousLatentVariables.Add(e);
                    if (e.IsObservedVariable()) ExogenousObservedVariables.Add(e);
                    if (e.IsUniqueVariable()) ExogenousUniqueVariables.Add(e);
                }
                else
                {
                    EndogenousVariables.Add(e);
                    if (e.IsLatentVariable()) EndogenousLatentVariables.Add(e);
                }
            }
            // Each covariance joins the sets of its two ends.
            for (int i = 1; i <= n; i++)
            {
                PDElement c = Pd.PDElements[i];
                if (!c.IsCovariance())
                    continue;
                List<PDElement> a = SubsetOf(c.Obj1);
                List<PDElement> b = SubsetOf(c.Obj2);
                if (a == b)
                    continue;
                foreach (PDElement e in b)
                {
                    a.Add(e);
                    MapElementsToSubsets[e.MyIndex - 1] = a;
                }
                CorrelatedVariableSubsets.Remove(b);
            }
            foreach (List<PDElement> subset in CorrelatedVariableSubsets)
                subset.Sort((x, y) => x.MyIndex.CompareTo(y.MyIndex));
        }

        private List<PDElement> SubsetOf(int elementNumber)
        {
            if (MapElementsToSubsets[elementNumber - 1] == null)
            {
                List<PDElement> subset = new List<PDElement> { Pd.PDElements[elementNumber] };
                MapElementsToSubsets[elementNumber - 1] = subset;
                CorrelatedVariableSubsets.Add(subset);
            }
            return MapElementsToSubsets[elementNumber - 1];
        }
    }
}
