using System;
using System.Collections.Generic;
using System.ComponentModel;
using ClassLibrary1;
using SyleLia;

using SyleLia.t;

namespace SyleLia
{
    public class CValue : CValueSimple
    {




        public CValue(ZenraraEngine sem, int groupNumber) : base(sem, groupNumber) { }

        #region Value SAT In Effects
        #region GetEffectsMatrix and GetEffectsElement

        /// <summary>
        /// This method returns a matrix of Total Effects values.  The order of both the rows and columns is specified by the returned VariableList.
        /// </summary>
        /// <param name="theTotalEffects"></param>
        /// <param name="rowVariables"></param>
        /// <param name="columnVariables"></param>
        public void GetTotalEffectsMatrix(ref double[,] theTotalEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            base.GetTotalEffectsMatrix(ref theTotalEffects, ref rowVariables, ref columnVariables);
        }

        public double GetTotalEffectsElement(string rowVariableName, string columnVariableName)
        {
            return GetTotalEffectsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetTotalEffectsElement(Variable rowVariable, Variable columnVariable)
        {
            return TotalEffect(rowVariable, columnVariable);
        }


        /// <summary>
        /// This method returns a matrix of Direct Effects values. The order of both the rows and columns is specified by the returned VariableList.
        /// </summary>
        /// <param name="theDirectEffects"></param>
        /// <param name="rowVariables"></param>
        /// <param name="columnVariables"></param>
        public void GetDirectEffectsMatrix(ref double[,] theDirectEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            base.GetDirectEffectsMatrix(ref theDirectEffects, ref rowVariables, ref columnVariables);
        }

        public double GetDirectEffectsElement(string rowVariableName, string columnVariableName)
        {
            return GetDirectEffectsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetDirectEffectsElement(Variable rowVariable, Variable columnVariable)
        {
            return DirectEffect(rowVariable, columnVariable);
        }

        /// <summary>
        /// This method returns a matrix of Indirect Effects values. The order of both the rows and columns is specified by the returned VariableList.
        /// </summary>
        /// <param name="theIndirectEffects"></param>
        /// <param name="rowVariables"></param>
        /// <param name="columnVariables"></param>
        public void GetIndirectEffectsMatrix(ref double[,] theIndirectEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            base.GetIndirectEffectsMatrix(ref theIndirectEffects, ref rowVariables, ref columnVariables);
        }

        public double GetIndirectEffectsElement(string rowVariableName, string columnVariableName)
        {
            return GetIndirectEffectsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetIndirectEffectsElement(Variable rowVariable, Variable columnVariable)
        {
            return IndirectEffect(rowVariable, columnVariable);
        }

        /// <summary>
        /// This method returns a matrix of Standardized Total Effects values. The order of both the rows and columns is specified by the returned VariableList.
        /// </summary>
        /// <param name="theStandardizedTotalEffects"></param>
        /// <param name="rowVariables"></param>
        /// <param name="columnVariables"></param>
        public void GetStandardizedTotalEffectsMatrix(ref double[,] theStandardizedTotalEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            base.GetStandardizedTotalEffectsMatrix(ref theStandardizedTotalEffects, ref rowVariables, ref columnVariables);
        }

        public double GetStandardizedTotalEffectsElement(string rowVariableName, string columnVariableName)
        {
            return GetStandardizedTotalEffectsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetStandardizedTotalEffectsElement(Variable rowVariable, Variable columnVariable)
        {
            return StandardizedTotalEffect(rowVariable, columnVariable);
        }

        /// <summary>
        /// This method returns a matrix of Standardized Direct Effects values. The order of both the rows and columns is specified by the returned VariableList.
        /// </summary>
        /// <param name="theStandardizedDirectEffects"></param>
        /// <param name="rowVariables"></param>
        /// <param name="columnVariables"></param>
        public void GetStandardizedDirectEffectsMatrix(ref double[,] theStandardizedDirectEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            base.GetStandardizedDirectEffectsMatrix(ref theStandardizedDirectEffects, ref rowVariables, ref columnVariables);
        }

        public double GetStandardizedDirectEffectsElement(string rowVariableName, string columnVariableName)
        {
            return GetStandardizedDirectEffectsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetStandardizedDirectEffectsElement(Variable rowVariable, Variable columnVariable)
        {
            return StandardizedDirectEffect(rowVariable, columnVariable);
        }

        /// <summary>
        /// This method returns a matrix of Standardized Indirect Effects values. The order of both the rows and columns is specified by the returned VariableList.
        /// </summary>
        /// <param name="theStandardizedIndirectEffects"></param>
        /// <param name="rowVariables"></param>
        /// <param name="columnVariables"></param>
        public void GetStandardizedIndirectEffectsMatrix(ref double[,] theStandardizedIndirectEffects, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            base.GetStandardizedIndirectEffectsMatrix(ref theStandardizedIndirectEffects, ref rowVariables, ref columnVariables);
        }

        public double GetStandardizedIndirectEffectsElement(string rowVariableName, string columnVariableName)
        {
            return GetStandardizedIndirectEffectsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetStandardizedIndirectEffectsElement(Variable rowVariable, Variable columnVariable)
        {
            return StandardizedIndirectEffect(rowVariable, columnVariable);
        }

        /// <summary>
        /// This method returns a matrix of Factor Score Weights values. The order of both the rows and columns is specified by the returned VariableList.
        /// </summary>
        /// <param name="theFactorScoreWeights"></param>
        /// <param name="rowVariables"></param>
        /// <param name="columnVariables"></param>
        public void GetFactorScoreWeightsMatrix(ref double[,] theFactorScoreWeights, ref VariableList rowVariables, ref VariableList columnVariables)
        {
            base.GetFactorScoreWeightsMatrix(ref theFactorScoreWeights, ref rowVariables, ref columnVariables);
        }

        public double GetFactorScoreWeightsElement(string rowVariableName, string columnVariableName)
        {
            return GetFactorScoreWeightsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetFactorScoreWeightsElement(Variable rowVariable, Variable columnVariable)
        {
            return FactorScoreWeight(rowVariable, columnVariable);
        }

        #endregion
        #endregion

        #region InternalEngine CValue definitions



        public List<OrderedPairAndValue> GetRegressionWeightList()
        {
            return base.GetRegressionWeightList();
        }



        private void GetMeansDimensions(ref int nMeans)
        {
            m_sem.ce.BootGetMeansDimensions(ref nMeans);
        }

        /// <summary>
        /// Returns a list of VariableAndValue pairs containing the elements of the Means vector.
        /// </summary>
        /// <returns></returns>
        public List<VariableAndValue> GetMeanList()
        {
            int nMeans = 0;
            GetMeansDimensions(ref nMeans);
            double[] valueVector = new double[nMeans];
            int[] variableIndexVector = new int[nMeans];
            int[] groupNumberVector = new int[nMeans];
            if (nMeans > 0)
            {
                m_sem.ce.BootGetMeans(valueVector, variableIndexVector, groupNumberVector);
            }
            return GetVariableAndValueList(valueVector, variableIndexVector, groupNumberVector, nMeans);
        }


        /// <summary>
        /// Returns a list of VariableAndValue pairs containing the intercepts of the model.
        /// </summary>
        /// <returns></returns>
        public List<VariableAndValue> GetInterceptList()
        {
            return base.GetInterceptList();
        }



        private void GetCovariancesDimensions(ref int nCovariances)
        {
            m_sem.ce.BootGetCovariancesDimensions(ref nCovariances);
        }

        /// <summary>
        /// Returns a list of UnorderedPairAndValue pairs containing the elements of the Covariances vector.
        /// </summary>
        /// <returns></returns>
        public List<UnorderedPairAndValue> GetCovarianceList()
        {
            int nCovariances = 0;
            GetCovariancesDimensions(ref nCovariances);
            double[] valueVector = new double[nCovariances];
            int[] leftVariableIndexVector = new int[nCovariances];
            int[] rightVariableIndexVector = new int[nCovariances];
            int[] groupNumberVector = new int[nCovariances];
            int[] entryIndexVector = new int[nCovariances];
            if (nCovariances > 0)
            {
                m_sem.ce.BootGetCovariances(valueVector, leftVariableIndexVector, rightVariableIndexVector, groupNumberVector, entryIndexVector);
            }
            return GetUnOrderedVariablePairAndValueList(valueVector, leftVariableIndexVector, groupNumberVector, rightVariableIndexVector, entryIndexVector, nCovariances);
        }



        private void GetVariancesDimensions(ref int nVariances)
        {
            m_sem.ce.BootGetVariancesDimensions(ref nVariances);
        }

        /// <summary>
        /// Returns a list of VariableAndValue pairs containing the elements of the Variances vector.
        /// </summary>
        /// <returns></returns>
        public List<VariableAndValue> GetVarianceList()
        {
            int nVariances = 0;
            GetVariancesDimensions(ref nVariances);
            double[] valueVector = new double[nVariances];
            int[] variableIndexVector = new int[nVariances];
            int[] groupNumberVector = new int[nVariances];
            if (nVariances > 0)
            {
                m_sem.ce.BootGetVariances(valueVector, variableIndexVector, groupNumberVector);
            }
            return GetVariableAndValueList(valueVector, variableIndexVector, groupNumberVector, nVariances);
        }



        private void GetStandardizedRegressionWeightsDimensions(ref int nWeights)
        {
            m_sem.ce.BootGetStandardizedRegressionWeightsDimensions(ref nWeights);
        }

        /// <summary>
        /// Returns a list of OrderedPairAndValue pairs containing the standardized regression weights of the model.
        /// </summary>
        /// <returns></returns>
        public List<OrderedPairAndValue> GetStandardizedRegressionWeightList()
        {
            int nWeights = 0;
            GetStandardizedRegressionWeightsDimensions(ref nWeights);
            double[] valueVector = new double[nWeights];
            int[] leftVariableIndexVector = new int[nWeights];
            int[] rightVariableIndexVector = new int[nWeights];
            if (nWeights > 0)
            {
                m_sem.ce.BootGetStandardizedRegressionWeights(valueVector, leftVariableIndexVector, rightVariableIndexVector);
            }
            return GetOrderedVariablePairAndValueList(valueVector, leftVariableIndexVector, rightVariableIndexVector, nWeights);
        }



        private void GetCorrelationsDimensions(ref int nCorrelations)
        {
            m_sem.ce.BootGetCorrelationsDimensions(ref nCorrelations);
        }

        /// <summary>
        /// Returns a list of UnorderedPairAndValue pairs containing the elements of the Correlations vector.
        /// </summary>
        /// <returns></returns>
        public List<UnorderedPairAndValue> GetCorrelationList()
        {
            int nCorrelations = 0;
            GetCorrelationsDimensions(ref nCorrelations);
            double[] valueVector = new double[nCorrelations];
            int[] leftVariableIndexVector = new int[nCorrelations];
            int[] rightVariableIndexVector = new int[nCorrelations];
            int[] groupNumberVector = new int[nCorrelations];
            int[] entryIndexVector = new int[nCorrelations];
            if (nCorrelations > 0)
            {
                m_sem.ce.BootGetCorrelations(valueVector, leftVariableIndexVector, rightVariableIndexVector, groupNumberVector, entryIndexVector);
            }
            return GetUnOrderedVariablePairAndValueList(valueVector, leftVariableIndexVector, groupNumberVector, rightVariableIndexVector, entryIndexVector, nCorrelations);
        }



        /// <summary>
        /// Returns a list of VariableAndValue pairs containing the squared multiple correlations of all of the endogenous variables in the model.
        /// </summary>
        /// <returns></returns>
        public List<VariableAndValue> GetSmcList()
        {
            return base.GetSmcList();
        }

        public double GetSmc(string variableName)
        {
            var theList = GetSmcList();
            foreach (VariableAndValue item in theList)
            {
                if (item.Variable.Name.ToLower() == variableName.ToLower())
                {
                    return item.Value;
                }
            }
            throw new UserDefinedEstimandException(Rr.XrMacro2(UntranslatedString_NoSuchEndogenousVariableName, this.EstimandName(), variableName));
        }

        public double GetSmc(Variable theVariable)
        {
            return base.Smc(theVariable);
        }



        private void GetImpliedCovariancesMatrixDimensions(ref int nRows)
        {
            m_sem.ce.BootGetImpliedCovariancesMatrixDimensions(ref nRows);
        }





        /// <summary>
        /// Returns a symmetric matrix, column-wise packed, containing the Implied Covariances for endogenous variables in the model.
        /// </summary>
        /// <param name="theSymmetricMatrix"></param>
        /// <param name="variables"></param>
        public void GetImpliedCovariancesMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            int nRows = 0;
            GetImpliedCovariancesMatrixDimensions(ref nRows);
            theSymmetricMatrix = new double[(nRows) * (nRows + 1) / 2];
            int[] rowVariableIndexArray = new int[nRows];
            if (nRows > 0)
            {
                m_sem.ce.BootGetImpliedCovariancesMatrix(theSymmetricMatrix, rowVariableIndexArray);
            }
            variables = VariableListFromVariableIndices(rowVariableIndexArray, nRows);
        }

        public double GetImpliedCovariancesElement(string rowVariableName, string columnVariableName)
        {
            return GetImpliedCovariancesElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetImpliedCovariancesElement(Variable rowVariable, Variable columnVariable)
        {
            return GetSymmetricMatrixElement("Implied Covariances", this.GetImpliedCovariancesMatrix,
                rowVariable, columnVariable);
        }


        private void GetImpliedCorrelationsMatrixDimensions(ref int nRows)
        {
            m_sem.ce.BootGetImpliedCorrelationsMatrixDimensions(ref nRows);
        }

        /// <summary>
        /// Returns a symmetric matrix, column-wise packed, containing the Implied Correlations for endogenous variables in the model.
        /// </summary>
        /// <param name="theSymmetricMatrix"></param>
        /// <param name="variables"></param>
        public void GetImpliedCorrelationsMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            int nRows = 0;
            GetImpliedCorrelationsMatrixDimensions(ref nRows);
            theSymmetricMatrix = new double[(nRows) * (nRows + 1) / 2];
            int[] rowVariableIndexArray = new int[nRows];
            if (nRows > 0)
            {
                m_sem.ce.BootGetImpliedCorrelationsMatrix(theSymmetricMatrix, rowVariableIndexArray);
            }
            variables = VariableListFromVariableIndices(rowVariableIndexArray, nRows);
        }

        public double GetImpliedCorrelationsElement(string rowVariableName, string columnVariableName)
        {
            return GetImpliedCorrelationsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetImpliedCorrelationsElement(Variable rowVariable, Variable columnVariable)
        {
            return GetSymmetricMatrixElement("Implied Correlations", this.GetImpliedCorrelationsMatrix,
                rowVariable, columnVariable);
        }


        private void GetImpliedMeansVectorDimensions(ref int nVariables)
        {
            m_sem.ce.BootGetImpliedMeansVectorDimensions(ref nVariables);
        }

        /// <summary>
        /// Returns a vector containing the Implied Means for endogenous variables in the model.
        /// </summary>
        /// <param name="theVector"></param>
        /// <param name="variables"></param>
        public void GetImpliedMeansVector(ref double[] theVector, ref VariableList variables)
        {
            CheckIfImpliedMeansAreAvailable();
            int nVariables = 0;
            GetImpliedMeansVectorDimensions(ref nVariables);
            theVector = new double[nVariables];
            int[] variableIndexArray = new int[nVariables];
            if (nVariables > 0)
            {
                m_sem.ce.BootGetImpliedMeansVector(theVector, variableIndexArray);
            }
            variables = VariableListFromVariableIndices(variableIndexArray, nVariables);
        }

        public double GetImpliedMeansElement(string variableName)
        {
            return GetImpliedMeansElement(VariableFromName(variableName));
        }

        public double GetImpliedMeansElement(Variable theVariable)
        {
            return GetVectorElement("Implied Means", this.GetImpliedMeansVector, theVariable);
        }







        /// <summary>
        /// Returns a symmetric matrix, column-wise packed, containing the Implied Covariances for all variables in the model, exogenous and endogenous.
        /// </summary>
        /// <param name="theSymmetricMatrix"></param>
        /// <param name="variables"></param>
        public void GetAllImpliedCovariancesMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            base.GetAllImpliedCovariancesMatrix(ref theSymmetricMatrix, ref variables);
        }

        public double GetAllImpliedCovariancesElement(string rowVariableName, string columnVariableName)
        {
            return GetAllImpliedCovariancesElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetAllImpliedCovariancesElement(Variable rowVariable, Variable columnVariable)
        {
            return ImpliedCovariance(rowVariable, columnVariable);
        }

        /// <summary>
        /// Returns a symmetric matrix, column-wise packed, containing the Implied Correlations for all variables in the model, exogenous and endogenous.
        /// </summary>
        /// <param name="theSymmetricMatrix"></param>
        /// <param name="variables"></param>
        public void GetAllImpliedCorrelationsMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            base.GetAllImpliedCorrelationsMatrix(ref theSymmetricMatrix, ref variables);
        }

        public double GetAllImpliedCorrelationsElement(string rowVariableName, string columnVariableName)
        {
            return GetAllImpliedCorrelationsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetAllImpliedCorrelationsElement(Variable rowVariable, Variable columnVariable)
        {
            return ImpliedCorrelation(rowVariable, columnVariable);
        }


        /// <summary>
        /// Returns a vector containing the Implied Means for all variables in the model, exogenous and endogenous.
        /// </summary>
        /// <param name="theVector"></param>
        /// <param name="variables"></param>
        public void GetAllImpliedMeansVector(ref double[] theVector, ref VariableList variables)
        {
            base.GetAllImpliedMeansVector(ref theVector, ref variables);
        }

        public double GetAllImpliedMeansElement(string variableName)
        {
            return GetAllImpliedMeansElement(VariableFromName(variableName));
        }

        public double GetAllImpliedMeansElement(Variable theVariable)
        {
            return ImpliedMean(theVariable);
        }








        public void GetSampleCovariancesMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            base.GetSampleCovariancesMatrix(ref theSymmetricMatrix, ref variables);
        }

        public double GetSampleCovariancesElement(string rowVariableName, string columnVariableName)
        {
            return GetSampleCovariancesElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetSampleCovariancesElement(Variable rowVariable, Variable columnVariable)
        {
            return SampleCovariance(rowVariable, columnVariable);
        }

        public void GetSampleCorrelationsMatrix(ref double[] theSymmetricMatrix, ref VariableList variables)
        {
            base.GetSampleCorrelationsMatrix(ref theSymmetricMatrix, ref variables);
        }

        public double GetSampleCorrelationsElement(string rowVariableName, string columnVariableName)
        {
            return GetSampleCorrelationsElement(VariableFromName(rowVariableName), VariableFromName(columnVariableName));
        }

        public double GetSampleCorrelationsElement(Variable rowVariable, Variable columnVariable)
        {
            return SampleCorrelation(rowVariable, columnVariable);
        }

        public void GetSampleMeansVector(ref double[] theVector, ref VariableList variables)
        {
            base.GetSampleMeansVector(ref theVector, ref variables);
        }

        public double GetSampleMeansElement(string variableName)
        {
            return GetSampleMeansElement(VariableFromName(variableName));
        }

        public double GetSampleMeansElement(Variable theVariable)
        {
            return SampleMean(theVariable);
        }

        public string GetGroupName()
        {
            return Sem.GetGroupName(this.CurrentGroupNumber);
        }

        public string GetGroupName(int groupNumber)
        {
            return Sem.GetGroupName(groupNumber);
        }

        public bool IsModelingMeansAndIntercepts()
        {
            return Sem.IsModelingMeansAndIntercepts();
        }

        /// <summary>
        /// Returns the number of groups in the model.
        /// </summary>
        /// <returns></returns>
        public int NumberOfGroups()
        {
            return Sem.NumberOfGroups();
        }

        /// <summary>
        /// Returns the number of parameters in the model, the number of entries in the parameter vector. 
        /// </summary>
        /// <returns></returns>
        public int NumberOfParameters()
        {
            return Sem.NumberOfParameters();
        }

        /// <summary>
        /// Used primarily in the user interface parameter vector display.
        /// </summary>
        /// <param name="parameterNumber"></param>
        /// <param name="groupNumber"></param>
        /// <param name="parameterType"></param>
        /// <param name="leftVariable"></param>
        /// <param name="rightVariable"></param>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ParameterInfo(int parameterNumber, ref int groupNumber, ref int parameterType, ref int leftVariable, ref int rightVariable)
        {
            Sem.ParameterInfo(parameterNumber, ref groupNumber, ref parameterType, ref leftVariable, ref rightVariable);
        }

        /// <summary>
        /// Returns the parameter name at the specified index of the Parameters.  The index is zero-based.
        /// </summary>
        /// <param name="parameterIndex"></param>
        /// <returns></returns>
        public string ParameterName(int parameterIndex)
        {
            return Sem.ParameterName(parameterIndex);
        }

        /// <summary>
        /// Returns the index of the parameter that has the specified name.  The number is zero-based.
        /// </summary>
        /// <param name="parameterName"></param>
        /// <returns></returns>
        public int ParameterNumber(string parameterName)
        {
            return Sem.ParameterNumber(parameterName);
        }

        /// <summary>
        /// Returns the value of the parameter that has the specified name.
        /// </summary>
        /// <param name="parameterName"></param>
        /// <returns></returns>
        public double ParameterValue(string parameterName)
        {
            return Sem.ParameterValue(parameterName);
        }

        /// <summary>
        /// Returns the value of the parameter at the specified index of the Parameters.  The index is zero-based.
        /// </summary>
        /// <param name="parameterIndex"></param>
        /// <returns></returns>
        public double ParameterValue(int parameterIndex)
        {
            return Sem.ParameterValue(parameterIndex);
        }

        /// <summary>
        /// Returns the Parameters vector, in the same order as the output by the ParameterNumber method.
        /// </summary>
        /// <param name="theVector"></param>
        public void ParameterVector(ref double[] theVector)
        {
            Sem.ParameterVector(ref theVector);
        }



        public VariableList ListOfObservedVariables()
        {
            VariableList returnList = new VariableList();
            foreach (Variable item in this.UnhiddenVariables)
            {
                if (item.IsObserved)
                {
                    returnList.Add(item);
                }
            }
            return returnList;
        }

        public VariableList ListOfUnobservedVariables()
        {
            VariableList returnList = new VariableList();
            foreach (Variable item in this.UnhiddenVariables)
            {
                if (!item.IsObserved)
                {
                    returnList.Add(item);
                }
            }
            return returnList;
        }

        public VariableList ListOfEndogenousVariables()
        {
            return base.ListOfEndogenousVariables();
        }

        public Variable VariableFromName(string variableName)
        {
            foreach (Variable item in  this.UnhiddenVariables) 
            {
                if (item.Name.ToLower() == variableName.ToLower())
                {
                    return item;
                }
            }
            throw new UserDefinedEstimandException(this.GetStringVariableDoesNotExist(variableName));
        }

        private string GetStringVariableDoesNotExist(string variableName)
        {
            return Rr.XrMacro2("11332_The user-defined estimand, %1, refers to a variable named %2, but the model does not have a variable named %2.",
                this.EstimandName(), variableName);
        }


        #endregion

    } //class
}
