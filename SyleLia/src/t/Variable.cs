/*
 * Describes one variable by number and name, with four flags that start false and can be set only
 * from within the assembly (IsHidden is wholly internal); a static Sem engine reference is shared
 * by every instance.
 */
namespace SyleLia.t
{
	public class Variable
	{
		/// <summary>
		/// Static: one engine reference shared by all Variable objects, replaced for all of them by
		/// each assignment.
		/// </summary>
		private static ZenraraEngine m_Sem;

		private readonly int m_VariableNumber;

		private readonly string m_Name;

		private bool m_IsHidden;

		private bool m_IsUnique;

		private bool m_IsEndogenous;

		private bool m_IsObserved;

		public Variable(int variableNumber, string variableName)
		{
			m_VariableNumber = variableNumber;
			m_Name = variableName;
			m_IsHidden = false;
			m_IsUnique = false;
			m_IsEndogenous = false;
			m_IsObserved = false;
		}

		internal static ZenraraEngine Sem
		{
			get
			{
				return m_Sem;
			}
			set
			{
				m_Sem = value;
			}
		}

		public string Name
		{
			get
			{
				return m_Name;
			}
		}

		internal int Number
		{
			get
			{
				return m_VariableNumber;
			}
		}

		internal bool IsHidden
		{
			get
			{
				return m_IsHidden;
			}
			set
			{
				m_IsHidden = value;
			}
		}

		public bool IsUnique
		{
			get
			{
				return m_IsUnique;
			}
			internal set
			{
				m_IsUnique = value;
			}
		}

		public bool IsEndogenous
		{
			get
			{
				return m_IsEndogenous;
			}
			internal set
			{
				m_IsEndogenous = value;
			}
		}

		public bool IsObserved
		{
			get
			{
				return m_IsObserved;
			}
			internal set
			{
				m_IsObserved = value;
			}
		}

		/// <summary>
		/// Returns the name, so lists and string formatting show variables by name.
		/// </summary>
		public override string ToString()
		{
			return Name;
		}
	}
}
