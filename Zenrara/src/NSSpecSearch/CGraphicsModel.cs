/*
 * Stores a graphics model's name and normalized constraints and merges them with extra
 * constraints.
 */
using System;
using ClassLibrary1;

namespace Zenrara.NSSpecSearch
{
	internal class CGraphicsModel
	{
		private string m_Name;
		private string m_Constraints;
		public bool Refers;
		public int NonOptionalParameters;

		public string PooledConstraints(string MoreConstraints)
		{
			string Result;
			// Refers or empty extras keep only own constraints; otherwise extras lead, e.g. "c=d"
			// and "a=b" give "c=d;a=b".
			if (Refers || string.IsNullOrEmpty(MoreConstraints))
			{
				Result = m_Constraints;
			}
			else
			{
				if (string.IsNullOrEmpty(m_Constraints))
				{
					Result = MoreConstraints;
				}
				else
				{
					Result = MoreConstraints + ";" + m_Constraints;
				}
			}
			return Result;
		}

		public string Name
		{
			get
			{
				return m_Name;
			}
			set
			{
				m_Name = value;
			}
		}

		public string Constraints
		{
			get
			{
				return m_Constraints;
			}
			set
			{
				// Drops spaces beside semicolons and all tabs, then trims outer spaces.
				string S = Su.Replace_every_string(value, "; ", ";");
				S = Su.Replace_every_string(S, " ;", ";");
				S = Su.Replace_every_string(S, "\t", "");
				m_Constraints = S.Trim(' ');
			}
		}
	}
}
