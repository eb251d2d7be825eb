/*
 * Defines a list type for Variable objects and three immutable holders that pair one or two
 * variables with a double value; every field is readonly and set only by the constructor.
 */
using System.Collections.Generic;

namespace SyleLia.t
{
	public class VariableList : List<Variable>
	{
	}
	public class VariableAndValue
	{
		private readonly Variable m_Variable;

		private readonly double m_Value;

		public VariableAndValue(Variable aVariable, double aValue)
		{
			m_Variable = aVariable;
			m_Value = aValue;
		}

		public Variable Variable
		{
			get
			{
				return m_Variable;
			}
		}

		public double Value
		{
			get
			{
				return m_Value;
			}
		}
	}
	public class OrderedPairAndValue
	{
		private readonly Variable m_ToVariable;

		private readonly Variable m_FromVariable;

		private readonly double m_Value;

		/// <summary>
		/// Arguments arrive target first, then source; the properties list them in the other order,
		/// so callers must follow the constructor's order, not the property listing.
		/// </summary>
		public OrderedPairAndValue(Variable toVariable, Variable fromVariable, double value)
		{
			m_ToVariable = toVariable;
			m_FromVariable = fromVariable;
			m_Value = value;
		}

		public Variable FromVariable
		{
			get
			{
				return m_FromVariable;
			}
		}

		public Variable ToVariable
		{
			get
			{
				return m_ToVariable;
			}
		}

		public double Value
		{
			get
			{
				return m_Value;
			}
		}
	}
	public class UnorderedPairAndValue
	{
		private readonly Variable m_Variable1;

		private readonly Variable m_Variable2;

		private readonly double m_Value;

		/// <summary>
		/// Stores the two variables exactly as given; nothing here sorts or deduplicates them.
		/// </summary>
		public UnorderedPairAndValue(Variable variable1, Variable variable2, double value)
		{
			m_Variable1 = variable1;
			m_Variable2 = variable2;
			m_Value = value;
		}

		public Variable Variable1
		{
			get
			{
				return m_Variable1;
			}
		}

		public Variable Variable2
		{
			get
			{
				return m_Variable2;
			}
		}

		public double Value
		{
			get
			{
				return m_Value;
			}
		}
	}
}
