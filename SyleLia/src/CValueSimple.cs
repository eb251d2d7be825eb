using System;
using System.Collections.Generic;
using System.Linq;
using ClassLibrary1;
using System.ComponentModel;
using SyleLia.t;

namespace SyleLia
{
    /// <summary>
    /// A <b>CValueSimple</b> is an object that allows one to find the value of a linear functions of the parameters of a structural model.
    /// </summary>
    public class CValueSimple
    {
        /// <summary>
        /// This is the inclusive slot range of HiddenAndVisibleModelVariables: 1..n, or 2..n+1 when
        /// the group models means.
        /// </summary>
        internal int minVariableNumber;
        internal int maxVariableNumber;
        /// <summary>
        /// The array is indexed directly by engine variable numbers. It holds hidden duplicates
        /// too, and null below minVariableNumber.
        /// </summary>
        internal Variable[] HiddenAndVisibleModelVariables;
        /// <summary>
        /// The list holds the first occurrence of each name, in slot order.
        /// </summary>
        protected VariableList UnhiddenVariables;
        /// <summary>
        /// This is the group whose names and means flag set up the slots. The engine result calls
        /// below take no group argument.
        /// </summary>
        protected int CurrentGroupNumber;

        /// <summary>
        /// Creates a <b>CValueSimple</b> for a group of the model and marks the variables of that group.
        /// </summary>
        /// <param name="sem">The engine holding the model.</param>
        /// <param name="groupNumber">The group whose variables are used.</param>
        public CValueSimple(ZenraraEngine sem, int groupNumber)
        {
            // m_sem and CurrentGroupNumber must be set first, because the variable count, the
            // means check and every name lookup below read them.
            m_sem = sem;
            CurrentGroupNumber = groupNumber;
            // The count comes from Sem for CurrentGroupNumber, so both fields must already be set.
            int nVariables = NumberOfVariablesForCurrentGroup();
            // When the group models means, array slots run 2..n+1 instead of 1..n, and
            // VariableName subtracts one so the names still come from positions 1..n. With n = 3
            // and means, slots 2, 3 and 4 are filled and slots 0 and 1 stay null.
            if (ModelingMeansAndInterceptsInCurrentGroup())
            {
                minVariableNumber = 2;
                maxVariableNumber = nVariables + 1;
            }
            else
            {
                minVariableNumber = 1;
                maxVariableNumber = nVariables;
            }
            // The array is sized max+1 so that a slot number can be used directly as an index.
            // Slots below minVariableNumber are never filled and stay null.
            HiddenAndVisibleModelVariables = new Variable[maxVariableNumber + 1];
            for (int i = minVariableNumber; i <= maxVariableNumber; i += 1)
            {
                // Every slot in the range gets its own Variable, even when names repeat. The
                // hidden marking below sorts out the duplicates.
                HiddenAndVisibleModelVariables[i] = new Variable(i, VariableName(i));
            }
            // The order of these steps matters. Hidden marks must exist before the unhidden list
            // and the unique marks are built from them. The endogenous marks map engine indices
            // through the already-filled array. DisplayVariablesForDebugging reads the unhidden
            // list and the endogenous marks, so it comes last.
            MarkHiddenVariables();
            MakeListOfUnhiddenVariables();
            MarkObservedVariables();
            MarkUniqueVariables();
            MarkEndogenousVariables();
            DisplayVariablesForDebugging();
        }

        #region DLL/CValueSimple Methods

        #region Implied Covariances Methods

        /// <summary>
        /// Gets the implied covariance between two variables in the model.
        /// </summary>
        /// <param name="variable1">A variable in the model.</param>
        /// <param name="variable2">Another variable in the model.</param>
        /// <returns>The implied covariance between <i>variable1</i> and <i>variable2</i>.</returns>
        public double ImpliedCovariance(Variable variable1, Variable variable2)
        {
            return GetSymmetricMatrixElement("All Implied Covariances", new GetSymmetricMatrixDelegate(GetAllImpliedCovariancesMatrix), variable1, variable2);
        }
        /// <summary>
        /// Finds the dimensions of the all-implied-covariances matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nVariables">The number of variables in the model.</param>
        private void GetAllImpliedCovariancesMatrixDimensions(ref int nVariables)
        {
            m_sem.ce.BootGetAllImpliedCovariancesMatrixDimensions(ref nVariables);
        }
        /// <summary>
        /// This method fills in the elements of a symmetric matrix of all implied covariances.
        /// <para>
        /// It is an internally called method that should not generally be called by user code.
        /// </para> 
        /// </summary>
        /// <param name="theSymmetricMatrix">The matrix of all implied covariances will be returned in this parameter.</param>
        /// <param name="variables">The variables corresponding to the rows (and columns) of the symmetric matrix will be returned in this parameter.</param>
        protected void GetAllImpliedCovariancesMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            int nVariables = 0;

            GetAllImpliedCovariancesMatrixDimensions(ref nVariables);
            // Only the lower triangle is stored: n(n+1)/2 values, for example 10 for four
            // variables. The dimension query must come first because the engine writes into arrays
            // sized here.
            theSymmetricMatrix = new double[(nVariables * (nVariables + 1)) / 2];
            int[] variableIndices = new int[nVariables];
            // With no variables the engine is not asked to fill anything. The empty list then
            // makes any lookup end in the "no such variable" message rather than an index error.
            if (nVariables > 0)
            {
                m_sem.ce.BootGetAllImpliedCovariancesMatrix(theSymmetricMatrix, variableIndices);
            }
            variables = VariableListFromVariableIndices(variableIndices, nVariables);
        }

        #endregion Implied Covariances Methods

        #region Implied Correlations Methods
        /// <summary>
        /// Gets the implied correlation between two variables in the model.
        /// </summary>
        /// <param name="variable1">A variable in the model.</param>
        /// <param name="variable2">Another variable in the model.</param>
        /// <returns>The implied correlation between <i>variable1</i> and <i>variable2</i>.</returns>
        public double ImpliedCorrelation(Variable variable1, Variable variable2)
        {
            return GetSymmetricMatrixElement("All Implied Correlations", new GetSymmetricMatrixDelegate(GetAllImpliedCorrelationsMatrix), variable1, variable2);
        }

        /// <summary>
        /// Finds the dimensions of the all-implied-correlations matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nVariables">The number of variables in the model.</param>
        private void GetAllImpliedCorrelationsMatrixDimensions(ref int nVariables)
        {
            m_sem.ce.BootGetAllImpliedCorrelationsMatrixDimensions(ref nVariables);
        }
        /// <summary>
        /// This method fills in the elements of a symmetric matrix of all implied correlations.
        /// <para>
        /// It is an internally called method that should not generally be called by user code.
        /// </para> 
        /// </summary>
        /// <param name="theSymmetricMatrix">The matrix of all implied correlations will be returned in this parameter.</param>
        /// <param name="variables">The variables corresponding to the rows (and columns) of the symmetric matrix will be returned in this parameter.</param>
        protected void GetAllImpliedCorrelationsMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            int nVariables = 0;

            GetAllImpliedCorrelationsMatrixDimensions(ref nVariables);
            // Correlations use the same packed lower-triangle layout and size as the implied
            // covariances.
            theSymmetricMatrix = new double[(nVariables * (nVariables + 1)) / 2];
            int[] variableIndices = new int[nVariables];
            if (nVariables > 0)
            {
                m_sem.ce.BootGetAllImpliedCorrelationsMatrix(theSymmetricMatrix, variableIndices);
            }
            variables = VariableListFromVariableIndices(variableIndices, nVariables);
        }
        #endregion Implied Correlations Methods
        #region Implied Means Methods
        /// <summary>
        /// Gets the implied mean of a variable in the model.
        /// </summary>
        /// <param name="theVariable">A variable in the model.</param>
        /// <returns>The implied mean of <i>theVariable</i>.</returns>
        public double ImpliedMean(Variable theVariable)
        {
            return GetVectorElement("All Implied Means", new GetVectorDelegate(GetAllImpliedMeansVector), theVariable);
        }
        /// <summary>
        /// Finds the dimensions of the all-implied-means vector.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nVariables">The number of variables in the model.</param>
        private void GetAllImpliedMeansVectorDimensions(ref int nVariables)
        {
            m_sem.ce.BootGetAllImpliedMeansVectorDimensions(ref nVariables);
        }
        /// <summary>
        /// This method fills in the elements of a vector of all implied means.
        /// <para>
        /// It is an internally called method that should not generally be called by user code.
        /// </para> 
        /// </summary>
        /// <param name="theVector">The vector of all implied means will be returned in this parameter.</param>
        /// <param name="variables">The variables corresponding to the elements the vector of all implied means will be returned in this parameter.</param>
        protected void GetAllImpliedMeansVector(ref double[] theVector, ref VariableList variables)
        {
            // This check throws before any engine call, so no dimension query or fill happens when
            // means are not estimated.
            CheckIfImpliedMeansAreAvailable();
            int nVariables = 0;

            GetAllImpliedMeansVectorDimensions(ref nVariables);
            theVector = new double[nVariables];
            int[] variableIndices = new int[nVariables];
            if (nVariables > 0)
            {
                m_sem.ce.BootGetAllImpliedMeansVector(theVector, variableIndices);
            }
            variables = VariableListFromVariableIndices(variableIndices, nVariables);
        }
        /// <summary>
        /// Checks whether implied means are available in the current model.
        /// </summary>
        protected void CheckIfImpliedMeansAreAvailable()
        {
            if (!Sem.IsModelingMeansAndIntercepts())
            {
                //11326
                string message = Rr.XrMacro("11326_The user-defined estimand, %1, has requested implied means, but means are not estimated in your model.", EstimandName());
                message += "\r\n\r\n" + StringToEstimateMeans();

                throw new UserDefinedEstimandException(message);
            }
        }

        /// <summary>
        /// Returns a string with two messages that are displayed when errors that occur when means are not being estimated.
        /// </summary>
        /// <returns>A string with two messages.</returns>
        protected string StringToEstimateMeans()
        {
            //11328
            return Rr.Xr("11328_To estimate means in Zenrara Graphics, place a check mark next to 'Estimate means and intercepts' in the 'Analysis Properties' window. In programming the Zenrara engine, use the ModelMeansAndIntercepts method.");
        }
        #endregion Implied Means Methods
        #region Sample Correlations Methods
        /// <summary>
        /// Gets the sample correlation between two variables in the dataset.
        /// </summary>
        /// <param name="variable1">A variable in the model.</param>
        /// <param name="variable2">Another variable in the model.</param>
        /// <returns>The sample correlation between <i>variable1</i> and <i>variable2</i>.</returns>
        public double SampleCorrelation(Variable variable1, Variable variable2)
        {
            return GetSymmetricMatrixElement("Sample Correlations", new GetSymmetricMatrixDelegate(GetSampleCorrelationsMatrix), variable1, variable2);
        }
        /// <summary>
        /// Finds the dimensions of the sample-correlations matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nVariables">The number of variables in the model.</param>
        private void GetSampleCorrelationsMatrixDimensions(ref int nVariables)
        {
            m_sem.ce.BootGetSampleCorrelationsMatrixDimensions(ref nVariables);
        }
        /// <summary>
        /// This method fills in the elements of a symmetric matrix of sample correlations.
        /// <para>
        /// It is an internally called method that should not generally be called by user code.
        /// </para> 
        /// </summary>
        /// <param name="theSymmetricMatrix">The matrix of sample correlations will be returned in this parameter.</param>
        /// <param name="variables">The variables corresponding to the rows (and columns) of the symmetric matrix will be returned in this parameter.</param>
        protected void GetSampleCorrelationsMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            int nVariables = 0;

            GetSampleCorrelationsMatrixDimensions(ref nVariables);
            // Same packed layout, with the size taken from the sample-correlation dimensions.
            theSymmetricMatrix = new double[(nVariables * (nVariables + 1)) / 2];
            int[] variableIndices = new int[nVariables];
            if (nVariables > 0)
            {
                m_sem.ce.BootGetSampleCorrelationsMatrix(theSymmetricMatrix, variableIndices);
            }
            variables = VariableListFromVariableIndices(variableIndices, nVariables);
        }

        #endregion Sample Correlations Methods
        #region Sample Covariances Methods
        /// <summary>
        /// Gets the sample covariance between two variables in the dataset.
        /// </summary>
        /// <param name="variable1">A variable in the model.</param>
        /// <param name="variable2">Another variable in the model.</param>
        /// <returns>The sample covariance between <i>variable1</i> and <i>variable2</i>.</returns>
        public double SampleCovariance(Variable variable1, Variable variable2)
        {
            return GetSymmetricMatrixElement("Sample Covariances", new GetSymmetricMatrixDelegate(GetSampleCovariancesMatrix), variable1, variable2);
        }
        /// <summary>
        /// Finds the dimensions of the sample-covariances matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nVariables">The number of variables in the model.</param>
        private void GetSampleCovariancesMatrixDimensions(ref int nVariables)
        {
            m_sem.ce.BootGetSampleCovariancesMatrixDimensions(ref nVariables);
        }
        /// <summary>
        /// This method fills in the elements of a symmetric matrix of sample covariances.
        /// <para>
        /// It is an internally called method that should not generally be called by user code.
        /// </para> 
        /// </summary>
        /// <param name="theSymmetricMatrix">The matrix of sample covariances will be returned in this parameter.</param>
        /// <param name="variables">The variables corresponding to the rows (and columns) of the symmetric matrix will be returned in this parameter.</param>
        protected void GetSampleCovariancesMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            int nVariables = 0;

            GetSampleCovariancesMatrixDimensions(ref nVariables);
            // Same packed layout, with the size taken from the sample-covariance dimensions.
            theSymmetricMatrix = new double[(nVariables * (nVariables + 1)) / 2];
            int[] variableIndices = new int[nVariables];
            if (nVariables > 0)
            {
                m_sem.ce.BootGetSampleCovariancesMatrix(theSymmetricMatrix, variableIndices);
            }
            variables = VariableListFromVariableIndices(variableIndices, nVariables);
        }
        #endregion Sample Covariances Methods

        #region Helper Methods
        private string VariableName(int unadjustedVariableIndex)
        {
            // With means modeled, slot i holds the engine's variable i-1, so slots 2..n+1 take
            // names 1..n. Without means, slot and engine number agree. For n = 3 with means, slot
            // 4 gets name 3.
            if (m_sem.ce.needmo(CurrentGroupNumber) != 0)
            {
                return Sem.VariableName(unadjustedVariableIndex - 1, CurrentGroupNumber);
            }
            else
            {
                return Sem.VariableName(unadjustedVariableIndex, CurrentGroupNumber);
            }
        }
        private int NumberOfVariablesForCurrentGroup()
        {
            return Sem.NumberOfVariables(CurrentGroupNumber);
        }
        #endregion Helper Methods
        #endregion DLL/CValueSimple Methods

        ~CValueSimple()
        {

        }

        #region Regression Weights Methods

        /// <summary>
        /// Finds the dimensions of the regression-weights list.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nWeights">The number of regression weights in the model.</param>
        private void GetRegressionWeightsDimensions(ref int nWeights)
        {
            m_sem.ce.BootGetRegressionWeightsDimensions(ref nWeights);
        }
        /// <summary>
        /// Gets a list of the regression weights in the model.
        /// </summary>
        /// <returns>A list, of type <b>List(Of OrderedPairAndValue)</b>.</returns>
        protected List<OrderedPairAndValue> GetRegressionWeightList()
        {
            int nWeights = 0;
            GetRegressionWeightsDimensions(ref nWeights);
            double[] weights = new double[nWeights];
            int[] toVariables = new int[nWeights];
            int[] fromVariables = new int[nWeights];

            // When the model has no regression weights, an empty list is returned and no variable
            // is marked endogenous.
            if (nWeights > 0)
            {
                m_sem.ce.BootGetRegressionWeights(weights, toVariables, fromVariables);
            }
            // ToVariable holds the first element of each pair, and MarkEndogenousVariables relies
            // on it being the target of the weight.
            return GetOrderedVariablePairAndValueList(weights, toVariables, fromVariables, nWeights);
        }

        #endregion Regression Weights Methods

        #region MarkingAndListingVariables
        /// <summary>
        /// Marks the hidden variables in the <b>HiddenAndVisibleModelVariables</b> array.
        /// </summary>
        private void MarkHiddenVariables()
        {
            // A variable is hidden when an earlier slot has the same Name, so the first occurrence
            // stays visible. For names A, B, A, only the third is marked hidden. The outer loop
            // starts at the second slot because the first has nothing before it. The scan is
            // quadratic in the number of variables.
            for (int j = minVariableNumber + 1; j <= maxVariableNumber; j += 1)
            {
                // Only earlier slots are compared, so the first variable with a given name is
                // never marked hidden.
                for (int i = minVariableNumber, loopTo = j; i < loopTo; i += 1)
                {
                    if (HiddenAndVisibleModelVariables[j].Name == HiddenAndVisibleModelVariables[i].Name)
                    {
                        HiddenAndVisibleModelVariables[j].IsHidden = true;
                        // One earlier match is enough to mark the variable hidden, so the inner
                        // scan stops there.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Makes the list of unhidden variables <see cref="UnhiddenVariables"/>.
        /// </summary>
        private void MakeListOfUnhiddenVariables()
        {
            UnhiddenVariables = new VariableList();
            for (int i = minVariableNumber; i <= maxVariableNumber; i += 1)
            {
                // Hidden duplicates are left out, so a name appears only once in the list.
                if (HiddenAndVisibleModelVariables[i].IsHidden == false)
                {
                    UnhiddenVariables.Add(HiddenAndVisibleModelVariables[i]);
                }
            }
        }

        /// <summary>
        /// Marks variables as to whether they are unique (i.e. have uniqueness parameters). 
        /// <para>
        /// This method marks each unhidden variable in the <see cref="HiddenAndVisibleModelVariables"/> array that follows a hidden variable as unique.
        /// </para>
        /// </summary>
        /// <remarks>
        /// By default, the <b>IsUnique</b> property of each variable in the <see cref="HiddenAndVisibleModelVariables"/> array is set to False.
        /// </remarks>
        private void MarkUniqueVariables()
        {
            bool markedUnique;
            markedUnique = false;
            // The flag never resets. Once a hidden variable has been seen, every later unhidden
            // variable is marked unique, not just the one right after it. Names A, B, A, C make C
            // unique but not B. Hidden variables themselves are never marked unique.
            for (int i = minVariableNumber; i <= maxVariableNumber; i += 1)
            {
                if (HiddenAndVisibleModelVariables[i].IsHidden)
                {
                    markedUnique = true;
                }
                else
                {
                    if (markedUnique)
                    {
                        HiddenAndVisibleModelVariables[i].IsUnique = true;
                    }
                }
            }
        }
        private void MarkEndogenousVariables()
        {
            List<OrderedPairAndValue> regressionWeightPairList = GetRegressionWeightList();
            // Any variable that receives a regression weight is marked endogenous. ToVariable is
            // not resolved through the u-indices, so a hidden variable can be marked here, yet
            // ListOfEndogenousVariables only returns unhidden ones.
            foreach (OrderedPairAndValue d in regressionWeightPairList)
            {
                d.ToVariable.IsEndogenous = true;
            }
        }

        /// <summary>
        /// Marks observed variables as being observed.
        /// <para>
        /// This method marks the observed variables in the <see cref="HiddenAndVisibleModelVariables"/> array as being observed variables.
        /// </para>
        /// </summary>
        /// <remarks>
        /// By default, the <b>IsObserved</b> property of each variable in the <see cref="HiddenAndVisibleModelVariables"/> array is set to False.
        /// </remarks>
        private void MarkObservedVariables()
        {
            int nObserved;
            nObserved = m_sem.ce.BootGetNobsvm();
            // When the group models means, the loop starts at position 1, so position 0 of the
            // engine's observed list is not marked. Otherwise positions 0..nObserved-1 are all
            // marked. The values from BootGetIndobs are used directly as slots in
            // HiddenAndVisibleModelVariables.
            if (ModelingMeansAndInterceptsInCurrentGroup())
            {
                for (int i = 1; i < nObserved; i += 1)
                {
                    HiddenAndVisibleModelVariables[m_sem.ce.BootGetIndobs(i)].IsObserved = true;
                }
            }
            else
            {
                for (int i = 0; i < nObserved; i += 1)
                {
                    HiddenAndVisibleModelVariables[m_sem.ce.BootGetIndobs(i)].IsObserved = true;
                }
            }
        }

        /// <summary>
        /// Walks the variables and the endogenous variables for debugging.
        /// <para>
        /// This method produces no output.
        /// </para>
        /// </summary>
        private void DisplayVariablesForDebugging()
        {
            for (int i = minVariableNumber; i <= maxVariableNumber; i += 1)
            {
            }
            foreach (Variable e in ListOfEndogenousVariables())
            {
            }
        }
        #endregion MarkingAndListingVariables

        #region VariablesMethods

        /// <summary>
        /// Finds the list of endogenous variables.
        /// <para>
        /// This method returns a list containing the endogenous variables.
        /// </para>
        /// </summary>
        /// <returns>A list of variables.</returns>
        protected VariableList ListOfEndogenousVariables()
        {
            VariableList endogenousVariables = new VariableList();
            // Hidden variables are skipped even if they were marked endogenous.
            foreach (Variable v in UnhiddenVariables)
            {
                if (v.IsEndogenous)
                {
                    endogenousVariables.Add(v);
                }
            }
            return endogenousVariables;
        }
        /// <summary>
        /// Converts integer variable indices into a list of variables.
        /// </summary>
        /// <param name="variableIndices">An array of integers representing indices of variables in the <see cref="HiddenAndVisibleModelVariables"/> array.</param>
        /// <param name="n">The number of variables in the list of variables that will be returned.</param>
        /// <returns>A list of variables.</returns>
        protected VariableList VariableListFromVariableIndices(int[] variableIndices, int n)
        {
            VariableList variableList;
            variableList = new VariableList();
            // Each engine index is used as-is as a slot in HiddenAndVisibleModelVariables, so it
            // must lie in minVariableNumber..maxVariableNumber. A larger value throws
            // IndexOutOfRangeException, and a slot below the range adds a null entry. Only the
            // first n indices are read.
            for (int i = 0; i < n; i += 1)
            {
                variableList.Add(HiddenAndVisibleModelVariables[variableIndices[i]]);
            }
            return variableList;
        }
        #endregion VariablesMethods

        protected ZenraraEngine m_sem = null;
        protected internal ZenraraEngine Sem
        {
            protected get { return m_sem; }
            // The setter only replaces the engine. The variable array and marks built in the
            // constructor are not rebuilt, so they keep describing the engine used at
            // construction.
            set { m_sem = value; }
        }

        #region ConversionsFromDLLToSyleLia

        /// <summary>
        /// Converts arrays of numbers (floating point values and integers) and strings into a list of variables and values.
        /// </summary>
        /// <param name="values">A single-dimensional array of <b>Doubles</b>.</param>
        /// <param name="variableIndices">An array of variable indicies corresponding to a <b>Variable</b> object.  This array is parallel to the <b>values</b> parameter.</param>
        /// <param name="uVariableIndices">The <b>uvariable</b> parameters corresponding to a <b>Variable</b> object. This array is parallel to the <b>values</b> and <b>variableIndices</b> parameters.  If the <i>nth</i> element of the <b>variableIndices</b> array is a hidden variable, then the <i>nth</i> element of the <b>uvariable</b> corresponds to a <b>Variable</b> object for the hidden variable; otherwise, the value is ignored.</param>
        /// <param name="n">The length of the parallel arrays (<b>values</b>, <b>variableIndices</b>, <b>uVariableIndices</b>).</param>
        /// <returns>A list of objects of type <b>VariableAndValue</b>.</returns>
        protected List<VariableAndValue> GetVariableAndValueList(double[] values, int[] variableIndices, int[] uVariableIndices, int n)
        {
            List<VariableAndValue> variableAndValueList = new List<VariableAndValue>();

            for (int i = 0; i < n; i += 1)
            {
                Variable V;
                V = HiddenAndVisibleModelVariables[variableIndices[i]];
                // A hidden variable is replaced by the slot at the same position of
                // uVariableIndices. That array is read only in this case, and its entry must then
                // be a valid slot.
                if (V.IsHidden)
                {
                    V = HiddenAndVisibleModelVariables[uVariableIndices[i]];
                }
                variableAndValueList.Add(new VariableAndValue(V, values[i]));
            }
            return variableAndValueList;
        }

        /// <summary>
        /// Converts arrays of numbers (floating point values and integers) and strings into a list of pairs of variables and values.
        /// </summary>
        /// <param name="values">A single-dimensional array of <b>Doubles</b>.</param>
        /// <param name="variableIndicesA">An array of variable indicies corresponding to a <b>Variable</b> object.  This array is parallel to the <b>values</b> parameter.</param>
        /// <param name="uVariableIndicesA">The <b>uvariable</b> parameters corresponding to a <b>Variable</b> object. This array is parallel to the <b>values</b>, <b>variableIndicesA</b>, and <b>variableIndicesB</b> parameters.  If the <i>nth</i> element of the <b>variableIndicesA</b> array is a hidden variable, then the <i>nth</i> element of the <b>uvariableIndicesA</b> corresponds to a <b>Variable</b> object for the hidden variable; otherwise, the value is ignored.</param>
        /// <param name="variableIndicesB">An array of variable indicies corresponding to a <b>Variable</b> object.  This array is parallel to the <b>values</b> parameter.</param>
        /// <param name="uVariableIndicesB">The <b>uvariable</b> parameters corresponding to a <b>Variable</b> object. This array is parallel to the <b>values</b>, <b>variableIndicesA</b>, <b>variableIndicesB</b>, and <b>uvariableIndicesB</b> parameters.  If the <i>nth</i> element of the <b>variableIndicesB</b> array is a hidden variable, then the <i>nth</i> element of the <b>uvariableIndicesB</b> corresponds to a <b>Variable</b> object for the hidden variable; otherwise, the value is ignored.</param>
        /// <param name="n">The length of the parallel arrays (<b>values</b>, <b>variableIndicesA</b>, <b>uVariableIndicesA</b>, <b>variableIndicesB</b>, <b>uVariableIndecesB</b>).</param>
        /// <returns>A list of objects of type <b>UnorderedPairAndValue.</b></returns>
        protected List<UnorderedPairAndValue> GetUnOrderedVariablePairAndValueList(double[] values, int[] variableIndicesA, int[] uVariableIndicesA, int[] variableIndicesB, int[] uVariableIndicesB, int n)
        {
            List<UnorderedPairAndValue> variablePairAndValueList = new List<UnorderedPairAndValue>();
            for (int i = 0; i < n; i += 1)
            {
                Variable A;
                A = HiddenAndVisibleModelVariables[variableIndicesA[i]];
                // Each end of the pair is resolved on its own, and only a hidden end is replaced
                // by its u-index entry.
                if (A.IsHidden)
                {
                    A = HiddenAndVisibleModelVariables[uVariableIndicesA[i]];
                }
                Variable B;
                B = HiddenAndVisibleModelVariables[variableIndicesB[i]];
                if (B.IsHidden)
                {
                    B = HiddenAndVisibleModelVariables[uVariableIndicesB[i]];
                }
                variablePairAndValueList.Add(new UnorderedPairAndValue(A, B, values[i]));
            }
            return variablePairAndValueList;
        }

        /// <summary>
        /// Converts arrays of numbers (floating point values and integers) and strings into a list of pairs of variables and values.
        /// </summary>
        /// <param name="values">A single-dimensional array of <b>Doubles</b>.</param>
        /// <param name="toVariableIndices">An array of variable indicies corresponding to a <b>Variable</b> object.  This array is parallel to the <b>values</b> parameter.</param>
        /// <param name="fromVariableIndices">An array of variable indicies corresponding to a <b>Variable</b> object. This array is parallel to the <b>values</b>, and <b>toVariableIndices</b> parameters.</param>
        /// <param name="n">The length of the parallel arrays (<b>values</b>, <b>toVariableIndices</b>, <b>fromVariableIndices</b>).</param>
        /// <returns>A list of objects of type <b>OrderedPairAndValue</b>.</returns>
        protected List<OrderedPairAndValue> GetOrderedVariablePairAndValueList(double[] values, int[] toVariableIndices, int[] fromVariableIndices, int n)
        {
            List<OrderedPairAndValue> OrderedVariablePairAndValueList = new List<OrderedPairAndValue>();
            for (int i = 0; i < n; i += 1)
            {
                // Unlike the other two conversions, neither end is resolved through u-indices, so
                // either end may be a hidden variable.
                Variable TO;
                TO = HiddenAndVisibleModelVariables[toVariableIndices[i]];
                Variable FROM;
                FROM = HiddenAndVisibleModelVariables[fromVariableIndices[i]];
                OrderedVariablePairAndValueList.Add(new OrderedPairAndValue(TO, FROM, values[i]));
            }
            return OrderedVariablePairAndValueList;
        }



        #endregion ConversionsFromDLLToSyleLia

        #region VariousOtherClasses
        /// <summary>
        /// Encapsulates a method to get a rectangular matrix.
        /// </summary>
        /// <param name="theMatrix">A two-dimensional array of Double.  The rectangular matrix is returned in this parameter.</param>
        /// <param name="rowVariables">A list of objects of type Variable.  This list of variables corresponds to the rows of <b>theMatrix</b>.  This parameter is returned.</param>
        /// <param name="columnVariables">A list of objects of type Variable.  This list of variables corresponds to the columns of <b>theMatrix</b>.  This parameter is returned.</param>
        public delegate void GetRectanglarMatrixDelegate(ref double[,] theMatrix, ref VariableList rowVariables, ref VariableList columnVariables);

        /// <summary>
        /// Encapsulates a method to get a symmetric matrix.
        /// </summary>
        /// <param name="theMatrix">A single-dimensional array of Double, representing a symmetric matrix.  The symmetric matrix is returned in this parameter.</param>
        /// <param name="rowVariables">A list of objects of type Variable.  This list of variables corresponds to the rows (and columns) of <b>theMatrix</b>.  This parameter is returned.</param>
        public delegate void GetSymmetricMatrixDelegate(ref double[] theMatrix, ref VariableList rowVariables);

        /// <summary>
        /// Encapsulates a method to get a vector.
        /// </summary>
        /// <param name="theVector">An array of Double are returned in this parameter.</param>
        /// <param name="theVariables">A list of objects of type Variable.  This list of variables corresponds to the elements of <b>theVector</b>.  This parameter is returned.</param>
        public delegate void GetVectorDelegate(ref double[] theVector, ref VariableList theVariables);
        #endregion VariousOtherClasses

        #region Rectangular Matrix Methods

        /// <summary>
        /// Gets an element from a rectangular matrix.
        /// </summary>
        /// <param name="matrixName">The name of the matrix, as a storng.</param>
        /// <param name="getTheMatrix">A method that fills in a rectangular matrix, a list of row variables, and a list of column variables.</param>
        /// <param name="rowVariable">The variable corresponding to the row of the matrix element the estimand object needs.</param>
        /// <param name="columnVariable">The variable corresponding to the column of the matrix element the estimand object needs.</param>
        /// <returns>The element of the rectangular matrix.</returns>
        protected double GetRectangularMatrixElement(string matrixName, GetRectanglarMatrixDelegate getTheMatrix, Variable rowVariable, Variable columnVariable)
        {
            double[,] theMatrix = null;
            VariableList rowVariables = null;
            VariableList columnVariables = null;

            // The whole matrix is fetched from the engine on every element request and nothing is
            // cached, so reading many elements repeats the full copy each time.
            getTheMatrix.Invoke(ref theMatrix, ref rowVariables, ref columnVariables);

            // The matrix is not symmetric. Rows and columns have their own variable lists, so
            // swapping the two arguments reads a different entry or fails the lookup.
            int rowNumber = rowVariables.IndexOf(rowVariable);
            if (rowNumber == -1)
            {
                //11329
                throw new UserDefinedEstimandException(Rr.XrMacro3("11329_The user-defined estimand, %1, refers to a row variable named %2 in the %3 matrix. However, the %3 matrix has no row variable named %2.", EstimandName(), rowVariable.Name, matrixName));
            }
            // The column is checked separately because the row and column lists can differ in both
            // content and length.
            int columnNumber = columnVariables.IndexOf(columnVariable);
            if (columnNumber == -1)
            {
                //11330
                throw new UserDefinedEstimandException(Rr.XrMacro3("11330_The user-defined estimand, %1, refers to a column variable named %2 in the %3 matrix. However, the %3 matrix has no column variable named %2.", EstimandName(), columnVariable.Name, matrixName));
            }
            return theMatrix[rowNumber, columnNumber];
        }
        #endregion Rectangular Matrix Methods
        #region Symmetric Matrix Methods

        /// <summary>
        /// Gets an element from a symmetric matrix.
        /// </summary>
        /// <param name="matrixName">The name of the matrix, as a strong.</param>
        /// <param name="getTheMatrix">A method that fills in a symmetric matrix and a list of variables.</param>
        /// <param name="rowVariable">The variable corresponding to the row of the matrix element the estimand object needs.</param>
        /// <param name="columnVariable">The variable corresponding to the column of the matrix element the estimand object needs.</param>
        /// <returns>An element of the symmetric matrix.</returns>
        protected double GetSymmetricMatrixElement(string matrixName, GetSymmetricMatrixDelegate getTheMatrix, Variable rowVariable, Variable columnVariable)
        {
            double[] theMatrix = null;
            VariableList variables = null;

            // As with the rectangular case, the full packed matrix is fetched again for each
            // element.
            getTheMatrix.Invoke(ref theMatrix, ref variables);

            // Both variables are looked up in the same list, because a symmetric matrix has one
            // variable list for rows and columns.
            int rowNumber = variables.IndexOf(rowVariable);
            if (rowNumber == -1)
            {
                //11329
                throw new UserDefinedEstimandException(Rr.XrMacro3(UntranslatedString_RefersToARowVariable, EstimandName(), rowVariable.Name, matrixName));
            }
            int columnNumber = variables.IndexOf(columnVariable);
            if (columnNumber == -1)
            {
                //11330
                throw new UserDefinedEstimandException(Rr.XrMacro3(UntranslatedString_RefersToAColumnVariable, EstimandName(), columnVariable.Name, matrixName));
            }
            int ROW;
            int COLUMN;
            // Putting the larger index in ROW keeps the lookup inside the stored lower triangle.
            // On the diagonal both branches give the same pair.
            if (rowNumber > columnNumber)
            {
                ROW = rowNumber;
                COLUMN = columnNumber;
            }
            else
            {
                ROW = columnNumber;
                COLUMN = rowNumber;
            }
            // Symmetric matrices are packed as a lower triangle, row by row: entry (r, c) with r
            // >= c sits at r*(r+1)/2 + c. With three variables the array holds six values, and (2,
            // 1) is at 2*3/2 + 1 = 4. The pair (1, 2) is swapped to the same slot, so argument
            // order does not matter.
            return theMatrix[ROW * (ROW + 1) / 2 + COLUMN];
        }
        /// <summary>
        /// Translatable string, retrieved by <see cref="Rr.XrMacro(string, object, object, object, object, object, object)">Rr.XrMacro</see>.
        /// Untranslatable string type 11329: "11329_The user-defined estimand, %1, refers to a row variable named %2 in the %3 matrix. However, the %3 matrix has no row variable named %2."
        /// </summary>
        private const string UntranslatedString_RefersToARowVariable = "11329_The user-defined estimand, %1, refers to a row variable named %2 in the %3 matrix. However, the %3 matrix has no row variable named %2.";
        /// <summary>
        /// Translatable string, retrieved by <see cref="Rr.XrMacro(string, object, object, object, object, object, object)">Rr.XrMacro</see>.
        /// Untranslatable string type 11330: "11330_The user-defined estimand, %1, refers to a column variable named %2 in the %3 matrix. However, the %3 matrix has no column variable named %2."
        /// </summary>
        private const string UntranslatedString_RefersToAColumnVariable = "11330_The user-defined estimand, %1, refers to a column variable named %2 in the %3 matrix. However, the %3 matrix has no column variable named %2.";
        /// <summary>
        /// Translatable string, retrieved by <see cref="Rr.XrMacro2(string, object, object)">Rr.XrMacro2</see>.
        /// Untranslatable string type 11325: "11325_The user-defined estimand, %1, refers to an endogenous variable named %2. However, there is no endogenous variable named %2."
        /// </summary>
        protected const string UntranslatedString_NoSuchEndogenousVariableName = "11325_The user-defined estimand, %1, refers to an endogenous variable named %2. However, there is no endogenous variable named %2.";

        #endregion Symmetric Matrix Methods

        #region Vector Methods

        /// <summary>
        /// Gets an element from a vector.
        /// </summary>
        /// <param name="vectorName">The name of the vector, as a strong.</param>
        /// <param name="getTheVector">A method that fills in a vector and a list of variables.</param>
        /// <param name="theVariable">The variable corresponding to the element of the vector the estimand object needs.</param>
        /// <returns>An element of the vector.</returns>
        protected double GetVectorElement(string vectorName, GetVectorDelegate getTheVector, Variable theVariable)
        {
            double[] theVector = null;
            VariableList variables = null;

            getTheVector.Invoke(ref theVector, ref variables);

            // A variable that is not in the list throws 11331 naming the vector. A zero-length
            // vector from the engine always ends here.
            int variableNumber = variables.IndexOf(theVariable);
            if (variableNumber == -1)
            {
                //11331
                throw new UserDefinedEstimandException(Rr.XrMacro3("11331_The user-defined estimand, %1, refers to a variable named %2 in the %3 vector. However, the %3 vector has no element corresponding to a variable named %2.", EstimandName(), theVariable.Name, vectorName));
            }
            return theVector[variableNumber];
        }

        #endregion Vector Methods

        #region Implied Effects Methods

        /// <summary>
        /// Gets the direct effect of one variable on another.
        /// </summary>
        /// <param name="dependentVariable">The dependent variable.</param>
        /// <param name="independentVariable">The independent variable.</param>
        /// <returns>The direct effects matrix element corresponding to the dependent variable and the independent variable.</returns>
        public double DirectEffect(Variable dependentVariable, Variable independentVariable)
        {
            // The dependent variable selects the row and the independent variable selects the
            // column.
            return GetRectangularMatrixElement("Direct Effects", new GetRectanglarMatrixDelegate(GetDirectEffectsMatrix), dependentVariable, independentVariable);
        }

        /// <summary>
        /// Gets the direct-effects matrix.
        /// </summary>
        /// <param name="theDirectEffects">A two-dimensional array of Double,  representing a rectangular matrix. This parameter is returned.</param>
        /// <param name="rowVariables">A list of variables corresponding to the rows of the direct-effects matrix.  This parameter is returned.</param>
        /// <param name="columnVariables">A list of variables corresponding to the columns of the direct-effects matrix.  This parameter is returned.</param>
        protected void GetDirectEffectsMatrix(ref double[,] theDirectEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {

            int nRows = 0;
            int nColumns = 0;

            // Dimensions come first because the engine writes into the arrays allocated here, so
            // their sizes must match what it reports.
            GetDirectEffectsMatrixDimensions(ref nRows, ref nColumns);
            theDirectEffects = new double[nRows, nColumns];
            int[] rowVariableIndices = new int[nRows];
            int[] columnVariableIndices = new int[nColumns];
            // The fill is skipped when either dimension is zero. The result is an empty matrix and
            // empty lists, and the element lookup then reports the missing variable.
            if (nRows > 0 && nColumns > 0)
            {
                m_sem.ce.BootGetDirectEffectsMatrix(theDirectEffects, rowVariableIndices, columnVariableIndices);
            }
            rowVariables = VariableListFromVariableIndices(rowVariableIndices, nRows);
            columnVariables = VariableListFromVariableIndices(columnVariableIndices, nColumns);
        }
        /// <summary>
        /// Gets the dimensions of the direct-effects matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nRows">The number of rows of the matrix.</param>
        /// <param name="nColumns">The number of columns of the matrix.</param>
        private void GetDirectEffectsMatrixDimensions(ref int nRows, ref int nColumns)
        {
            m_sem.ce.BootGetDirectEffectsMatrixDimensions(ref nRows, ref nColumns);
        }

        /// <summary>
        /// Gets the indirect effect of one variable on another.
        /// </summary>
        /// <param name="dependentVariable">The dependent variable.</param>
        /// <param name="independentVariable">The independent variable.</param>
        /// <returns>The indirect effects matrix element corresponding to the dependent variable and the independent variable.</returns>
        public double IndirectEffect(Variable dependentVariable, Variable independentVariable)
        {
            return GetRectangularMatrixElement("Indirect Effects", new GetRectanglarMatrixDelegate(GetIndirectEffectsMatrix), dependentVariable, independentVariable);
        }

        /// <summary>
        /// Gets the indirect-effects matrix.
        /// </summary>
        /// <param name="theIndirectEffects">A two-dimensional array of Double, representing a rectangular matrix. This parameter is returned.</param>
        /// <param name="rowVariables">A list of variables corresponding to the rows of the indirect-effects matrix. This parameter is returned.</param>
        /// <param name="columnVariables">A list of variables corresponding to the columns of the indirect-effects matrix. This parameter is returned.</param>
        protected void GetIndirectEffectsMatrix(ref double[,] theIndirectEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            int nRows = 0;
            int nColumns = 0;

            GetIndirectEffectsMatrixDimensions(ref nRows, ref nColumns);
            theIndirectEffects = new double[nRows, nColumns];
            int[] rowVariableIndices = new int[nRows];
            int[] columnVariableIndices = new int[nColumns];
            if (nRows > 0 && nColumns > 0)
            {
                m_sem.ce.BootGetIndirectEffectsMatrix(theIndirectEffects, rowVariableIndices, columnVariableIndices);
            }
            rowVariables = VariableListFromVariableIndices(rowVariableIndices, nRows);
            columnVariables = VariableListFromVariableIndices(columnVariableIndices, nColumns);
        }
        /// <summary>
        /// Gets the dimensions of the indirect-effects matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nRows">The number of rows of the matrix</param>
        /// <param name="nColumns">The number of columns of the matrix</param>
        private void GetIndirectEffectsMatrixDimensions(ref int nRows, ref int nColumns)
        {
            m_sem.ce.BootGetIndirectEffectsMatrixDimensions(ref nRows, ref nColumns);

        }

        /// <summary>
        /// Gets the total effect of one variable on another.
        /// </summary>
        /// <param name="dependentVariable">The dependent variable.</param>
        /// <param name="independentVariable">The independent variable.</param>
        /// <returns>The total effects matrix element corresponding to the dependent variable and the independent variable.</returns>
        public double TotalEffect(Variable dependentVariable, Variable independentVariable)
        {
            return GetRectangularMatrixElement("Total Effects", new GetRectanglarMatrixDelegate(GetTotalEffectsMatrix), dependentVariable, independentVariable);
        }

        /// <summary>
        /// Gets the total-effects matrix.
        /// </summary>
        /// <param name="theTotalEffects">A two-dimensional array of Double, representing a rectangular matrix. This parameter is returned.</param>
        /// <param name="rowVariables">A list of variables corresponding to the rows of the total-effects matrix. This parameter is returned.</param>
        /// <param name="columnVariables">A list of variables corresponding to the columns of the total-effects matrix.  This parameter is returned.</param>
        protected void GetTotalEffectsMatrix(ref double[,] theTotalEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            int nRows = 0;
            int nColumns = 0;

            GetTotalEffectsMatrixDimensions(ref nRows, ref nColumns);
            theTotalEffects = new double[nRows, nColumns];
            int[] rowVariableIndices = new int[nRows];
            int[] columnVariableIndices = new int[nColumns];
            if (nRows > 0 && nColumns > 0)
            {
                m_sem.ce.BootGetTotalEffectsMatrix(theTotalEffects, rowVariableIndices, columnVariableIndices);
            }
            rowVariables = VariableListFromVariableIndices(rowVariableIndices, nRows);
            columnVariables = VariableListFromVariableIndices(columnVariableIndices, nColumns);

        }
        /// <summary>
        /// Gets the dimensions of the total-effects matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nRows">The number of rows of the matrix.</param>
        /// <param name="nColumns">The number of columns of the matrix.</param>
        private void GetTotalEffectsMatrixDimensions(ref int nRows, ref int nColumns)
        {
            m_sem.ce.BootGetTotalEffectsMatrixDimensions(ref nRows, ref nColumns);

        }

        /// <summary>
        /// Gets the standardized direct effect of one variable on another.
        /// </summary>
        /// <param name="dependentVariable">The dependent variable.</param>
        /// <param name="independentVariable">The independent variable.</param>
        /// <returns>The standardized direct effects matrix element corresponding to the dependent variable and the independent variable.</returns>
        public double StandardizedDirectEffect(Variable dependentVariable, Variable independentVariable)
        {
            return GetRectangularMatrixElement("Standardized Direct Effects", new GetRectanglarMatrixDelegate(GetStandardizedDirectEffectsMatrix), dependentVariable, independentVariable);
        }

        /// <summary>
        /// Gets the standardized direct-effects matrix.
        /// </summary>
        /// <param name="theStandardizedDirectEffects">A two-dimensional array of Double, representing a matrix.  This parameter is returned.</param>
        /// <param name="rowVariables">A list of variables corresponding to the rows of the standardized-direct-effects matrix.  This parameter is returned.</param>
        /// <param name="columnVariables">A list of variables corresponding to the columns of the standardized-direct-effects matrix.  This parameter is returned.</param>
        protected void GetStandardizedDirectEffectsMatrix(ref double[,] theStandardizedDirectEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            int nRows = 0;
            int nColumns = 0;

            GetStandardizedDirectEffectsMatrixDimensions(ref nRows, ref nColumns);
            theStandardizedDirectEffects = new double[nRows, nColumns];
            int[] rowVariableIndices = new int[nRows];
            int[] columnVariableIndices = new int[nColumns];
            if (nRows > 0 && nColumns > 0)
            {
                m_sem.ce.BootGetStandardizedDirectEffectsMatrix(theStandardizedDirectEffects, rowVariableIndices, columnVariableIndices);
            }
            rowVariables = VariableListFromVariableIndices(rowVariableIndices, nRows);
            columnVariables = VariableListFromVariableIndices(columnVariableIndices, nColumns);
        }
        /// <summary>
        /// Gets the dimensions of the standardized-direct-effects matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nRows">The number of rows of the matrix.</param>
        /// <param name="nColumns">The number of columns of the matrix.</param>
        private void GetStandardizedDirectEffectsMatrixDimensions(ref int nRows, ref int nColumns)
        {
            m_sem.ce.BootGetStandardizedDirectEffectsMatrixDimensions(ref nRows, ref nColumns);
        }

        /// <summary>
        /// Gets the standardized indirect effect of one variable on another.
        /// </summary>
        /// <param name="dependentVariable">The dependent variable.</param>
        /// <param name="independentVariable">The independent variable.</param>
        /// <returns>The standardized indirect effects matrix element corresponding to the dependent variable and the independent variable.</returns>
        public double StandardizedIndirectEffect(Variable dependentVariable, Variable independentVariable)
        {
            return GetRectangularMatrixElement("Standardized Indirect Effects", new GetRectanglarMatrixDelegate(GetStandardizedIndirectEffectsMatrix), dependentVariable, independentVariable);
        }

        /// <summary>
        /// Gets the standardized indirect-effects matrix.
        /// </summary>
        /// <param name="theStandardizedIndirectEffects">A two-dimensional array of Double, representing a matrix. This parameter is returned.</param>
        /// <param name="rowVariables">A list of variables corresponding to the rows of the standardized-indirect-effects matrix.  This parameter is returned.</param>
        /// <param name="columnVariables">A list of variables corresponding to the columns of the standardized-indirect-effects matrix.  This parameter is returned.</param>
        protected void GetStandardizedIndirectEffectsMatrix(ref double[,] theStandardizedIndirectEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            int nRows = 0;
            int nColumns = 0;
            GetStandardizedIndirectEffectsMatrixDimensions(ref nRows, ref nColumns);
            theStandardizedIndirectEffects = new double[nRows, nColumns];
            int[] rowVariableIndices = new int[nRows];
            int[] columnVariableIndices = new int[nColumns];
            if (nRows > 0 && nColumns > 0)
            {
                m_sem.ce.BootGetStandardizedIndirectEffectsMatrix(theStandardizedIndirectEffects, rowVariableIndices, columnVariableIndices);
            }
            rowVariables = VariableListFromVariableIndices(rowVariableIndices, nRows);
            columnVariables = VariableListFromVariableIndices(columnVariableIndices, nColumns);

        }
        /// <summary>
        /// Gets the dimensions of the standardized-indirect-effects matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nRows">The number of rows of the matrix.</param>
        /// <param name="nColumns">The number of columns of the matrix.</param>
        private void GetStandardizedIndirectEffectsMatrixDimensions(ref int nRows, ref int nColumns)
        {
            m_sem.ce.BootGetStandardizedIndirectEffectsMatrixDimensions(ref nRows, ref nColumns);
        }
        /// <summary>
        /// Gets the standardized total effect of one variable on another.
        /// </summary>
        /// <param name="dependentVariable">The dependent variable.</param>
        /// <param name="independentVariable">The independent variable.</param>
        /// <returns>The standardized total effects matrix element corresponding to the dependent variable and the independent variable.</returns>
        public double StandardizedTotalEffect(Variable dependentVariable, Variable independentVariable)
        {
            return GetRectangularMatrixElement("Standardized Total Effects", new GetRectanglarMatrixDelegate(GetStandardizedTotalEffectsMatrix), dependentVariable, independentVariable);
        }
        /// <summary>
        /// Gets the standardized total-effects matrix.
        /// </summary>
        /// <param name="theStandardizedTotalEffects">A two-dimensional array of Double, representing a matrix.  This parameter is returned.</param>
        /// <param name="rowVariables">A list of variables corresponding to the rows of the standardized-total-effects matrix.  This parameter is returned.</param>
        /// <param name="columnVariables">A list of variables corresponding to the columns of the standardized-total-effects matrix.  This parameter is returned.</param>
        protected void GetStandardizedTotalEffectsMatrix(ref double[,] theStandardizedTotalEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {

            int nRows = 0;
            int nColumns = 0;

            GetStandardizedTotalEffectsMatrixDimensions(ref nRows, ref nColumns);
            theStandardizedTotalEffects = new double[nRows, nColumns];
            int[] rowVariableIndices = new int[nRows];
            int[] columnVariableIndices = new int[nColumns];
            if (nRows > 0 && nColumns > 0)
            {
                m_sem.ce.BootGetStandardizedTotalEffectsMatrix(theStandardizedTotalEffects, rowVariableIndices, columnVariableIndices);
            }
            rowVariables = VariableListFromVariableIndices(rowVariableIndices, nRows);
            columnVariables = VariableListFromVariableIndices(columnVariableIndices, nColumns);
        }
        /// <summary>
        /// Gets the dimensions of the standardized-total-effects matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nRows">The number of rows of the matrix.</param>
        /// <param name="nColumns">The number of columns of the matrix.</param>
        private void GetStandardizedTotalEffectsMatrixDimensions(ref int nRows, ref int nColumns)
        {
            m_sem.ce.BootGetStandardizedTotalEffectsMatrixDimensions(ref nRows, ref nColumns);
        }
        #endregion Implied Effects Methods
        #region Factor Score Weights Methods

        /// <summary>
        /// Gets the factor score weight of one variable for another.
        /// </summary>
        /// <param name="latentVariable">The latent variable.</param>
        /// <param name="observedVariable">The observed variable.</param>
        /// <returns>The factor-score-weights matrix element corresponding to the latent variable and the observed variable.</returns>
        public double FactorScoreWeight(Variable latentVariable, Variable observedVariable)
        {
            // The latent variable selects the row and the observed variable selects the column.
            return GetRectangularMatrixElement("Factor Score Weights", new GetRectanglarMatrixDelegate(GetFactorScoreWeightsMatrix), latentVariable, observedVariable);
        }
        /// <summary>
        /// Gets the factor-score-weights matrix.
        /// </summary>
        /// <param name="theFactorScoreWeights">A two-dimensional array of Double, representing a matrix. This parameter is returned.</param>
        /// <param name="rowVariables">A list of variables corresponding to the rows of the factor-score-weights matrix.  This parameter is returned.</param>
        /// <param name="columnVariables">A list of variables corresponding to the columns of the factor-score-weights matrix.  This parameter is returned.</param>
        protected void GetFactorScoreWeightsMatrix(ref double[,] theFactorScoreWeights, ref VariableList rowVariables, ref VariableList columnVariables)
        {

            int nRows = 0;
            int nColumns = 0;

            GetFactorScoreWeightsMatrixDimensions(ref nRows, ref nColumns);
            theFactorScoreWeights = new double[nRows, nColumns];
            int[] rowVariableIndices = new int[nRows];
            int[] columnVariableIndices = new int[nColumns];
            if (nRows > 0 && nColumns > 0)
            {
                m_sem.ce.BootGetFactorScoreWeightsMatrix(theFactorScoreWeights, rowVariableIndices, columnVariableIndices);
            }
            rowVariables = VariableListFromVariableIndices(rowVariableIndices, nRows);
            columnVariables = VariableListFromVariableIndices(columnVariableIndices, nColumns);
        }
        /// <summary>
        /// Gets the dimensions of the factor-score-weights matrix.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nRows">The number of rows of the factor-score-weights matrix.</param>
        /// <param name="nColumns">The number of columns of the factor-score-weights matrix.</param>
        private void GetFactorScoreWeightsMatrixDimensions(ref int nRows, ref int nColumns)
        {
            m_sem.ce.BootGetFactorScoreWeightsMatrixDimensions(ref nRows, ref nColumns);
        }
        #endregion Factor Score Weights Methods

        #region Data Methods

        /// <summary>
        /// Gets the sample mean of a variable in the dataset.
        /// </summary>
        /// <param name="theVariable">A variable in the model.</param>
        /// <returns>The sample mean of <i>theVariable</i>.</returns>
        public double SampleMean(Variable theVariable)
        {
            return GetVectorElement("Sample Means", new GetVectorDelegate(GetSampleMeansVector), theVariable);
        }
        /// <summary>
        /// Gets the vector of sample means.
        /// </summary>
        /// <param name="theVector">A single-dimensional array of Double, representing the vector of sample means. This parameter is returned.</param>
        /// <param name="variables">A list of variables corresponding to the elements of the vector of sample means.  This parameter is returned.</param>
        protected void GetSampleMeansVector(ref double[] theVector, ref VariableList variables)
        {
            // Sample means also require means estimation. This throws 11327 before the engine is
            // queried, whereas Intercept has no such check.
            if (Sem.IsModelingMeansAndIntercepts() == false)
            {
                //11327
                string message = Rr.XrMacro("11327_The user-defined estimand, %1, has requested sample means, but means are not estimated in your model.", EstimandName());
                message += "\r\n\r\n" + StringToEstimateMeans();

                throw new UserDefinedEstimandException(message);
            }
            int nVariables = 0;
            GetSampleMeansVectorDimensions(ref nVariables);
            theVector = new double[nVariables];
            int[] variableIndices = new int[nVariables];
            if (nVariables > 0)
            {
                m_sem.ce.BootGetSampleMeansVector(theVector, variableIndices);
            }
            variables = VariableListFromVariableIndices(variableIndices, nVariables);
        }
        /// <summary>
        /// Gets the dimensions of the vector of sample means.
        /// <para>
        /// This is an internally called method that should not generally be called by user code.
        /// </para>
        /// </summary>
        /// <param name="nVariables">The number of variables in the model.</param>
        private void GetSampleMeansVectorDimensions(ref int nVariables)
        {
            m_sem.ce.BootGetSampleMeansVectorDimensions(ref nVariables);
        }
        /// <summary>
        /// Gets the squared multiple correlation of an endogenous variable in the model.
        /// </summary>
        /// <param name="theVariable">The endogenous variable in the model.</param>
        /// <returns>The squared multiple correlation of <i>theVariable</i>.</returns>
        public double Smc(Variable theVariable)
        {
            // The whole SMC list is fetched from the engine on every call.
            List<VariableAndValue> smcList = GetSmcList();

            // Only variables with a listed SMC match. Any other variable, or an empty list, falls
            // through to the 11325 error instead of returning a value.
            foreach (VariableAndValue vv in smcList)
            {
                if (vv.Variable == theVariable)
                {
                    return vv.Value;
                }
            }

            //11325
            throw new UserDefinedEstimandException(Rr.XrMacro2(UntranslatedString_NoSuchEndogenousVariableName, EstimandName(), theVariable.Name));
        }
        /// <summary>
        /// Gets the list of squared multiple correlations.
        /// </summary>
        /// <returns>A list, of type VariableAndValue, containing the squared multiple correlations.</returns>
        protected List<VariableAndValue> GetSmcList()
        {
            int nElements = 0;
            GetSmcDimensions(ref nElements);
            double[] theVector = new double[nElements];
            int[] variableIndices = new int[nElements];
            int[] uVariableIndices = new int[nElements];
            if (nElements > 0)
            {
                m_sem.ce.BootGetSmc(theVector, variableIndices, uVariableIndices);
            }
            // Hidden entries are resolved through uVariableIndices, so the listed variable may be
            // a different slot from the one in variableIndices.
            return GetVariableAndValueList(theVector, variableIndices, uVariableIndices, nElements);
        }

        private void GetSmcDimensions(ref int nElements)
        {
            m_sem.ce.BootGetSmcDimensions(ref nElements);
        }

        /// <summary>
        /// Gets the intercept of a variable in the model.
        /// </summary>
        /// <param name="theVariable">A variable in the model.</param>
        /// <returns>The intercept of <i>theVariable</i>.</returns>
        public double Intercept(Variable theVariable)
        {
            List<VariableAndValue> interceptsList = GetInterceptList();
            if (interceptsList != null)
            {
                foreach (VariableAndValue vv in interceptsList)
                {
                    if (vv.Variable == theVariable)
                    {
                        return vv.Value;
                    }
                }
            }
            // A variable with no listed intercept yields 0.0 rather than an error, unlike Smc,
            // which throws for a missing variable.
            return 0.0;
        }
        /// <summary>
        /// Gets the list of intercepts.
        /// </summary>
        /// <returns>A list, of type VariableAndValue, containing the intercepts for the variables in the model.</returns>
        protected List<VariableAndValue> GetInterceptList()
        {
            int nElements = 0;
            GetInterceptsDimensions(ref nElements);
            double[] theVector = new double[nElements];
            int[] variableIndices = new int[nElements];
            int[] uVariableIndices = new int[nElements];
            if (nElements > 0)
            {
                // The values, variable indices and u-indices come back as parallel arrays of
                // length nElements.
                m_sem.ce.BootGetIntercepts(theVector, variableIndices, uVariableIndices);
            }
            return GetVariableAndValueList(theVector, variableIndices, uVariableIndices, nElements);
        }

        private void GetInterceptsDimensions(ref int nIntercepts)
        {
            m_sem.ce.BootGetInterceptsDimensions(ref nIntercepts);
        }
        #endregion Data Methods
        /// <summary>
        /// Returns a string representing the user-defined estimand using this <b>CValueSimple</b>.
        /// </summary>
        /// <returns>The name of the user-defined estimand.</returns>
        protected string EstimandName()
        {
            // The name is read from CyveTia.FrmScript and is used only to fill error
            // messages.
            return CyveTia.FrmScript.GetUserFunctionEditorUseThisEstimandName();
        }
        /// <summary>
        /// Indicates whether the current group has means and intercepts.
        /// <para>
        /// This method indicates whether the current group models means and intercepts.
        /// </para>
        /// </summary>
        /// <returns>Returns true if the current group models means and intercepts, and False otherwise.</returns>
        [EditorBrowsable(EditorBrowsableState.Always)]
        internal bool ModelingMeansAndInterceptsInCurrentGroup()
        {
            // A nonzero value from needmo means the group models means and intercepts. This flag
            // sets the slot range and decides whether position 0 of the observed list is skipped.
            return m_sem.ce.needmo(CurrentGroupNumber) != 0;
        }

    }
}
