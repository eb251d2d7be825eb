/*
 * Keeps the viewer's decimal-place and column-count options, reading both from one fixed section
 * of a CRegSettings store at construction and writing each back when it changes; other string or
 * double keys are passed straight through to the same section.
 */
namespace PAAppViewer3
{
	internal class CPersist
	{
		private const string m_ThisSection = "OutputViewer";
		

		/// <summary>
		/// Created in the constructor; every member below relies on it being set.
		/// </summary>
		private ClassLibrary1.CRegSettings reg;

		private const string STR_DECIMALPLACES = "Decimals";
		private const string STR_COLUMNS = "Columns";

		private int m_DecimalPlaces;
		private int m_Columns;
		public string ThisSection()
		{
			return m_ThisSection;
		}
		
		private void Class_Initialize_Renamed()
		{
			reg = new ClassLibrary1.CRegSettings();
			// Values come back as double, and Convert.ToInt32 rounds half to even, so a stored 2.5
			// gives 2; the defaults are 3 decimals and 0 columns.
			m_DecimalPlaces = System.Convert.ToInt32(reg.GetSettingD(m_ThisSection, STR_DECIMALPLACES, 3));
			m_Columns = System.Convert.ToInt32(reg.GetSettingD(m_ThisSection, STR_COLUMNS, 0));
		}

		public CPersist()
		{
			Class_Initialize_Renamed();
		}
		public string GetSetting_Renamed(string key, string Default_Renamed = "")
		{
			return reg.GetSetting_Renamed(m_ThisSection, key, Default_Renamed);
		}

		public void SaveSetting_Renamed(string key, string Setting)
		{
			reg.SaveSetting_Renamed(m_ThisSection, key, Setting);
		}

		public double GetSettingD(string key, double Default_Renamed = 0.0)
		{
			return reg.GetSettingD(m_ThisSection, key, Default_Renamed);
		}

		public void SaveSettingD(string key, double DSetting)
		{
			reg.SaveSettingD(m_ThisSection, key, DSetting);
		}
		public int DecimalPlaces
		{
			get
			{
				return m_DecimalPlaces;
			}
			set
			{
				// An equal value skips the store write, so setting 3 while 3 is held does nothing.
				if (m_DecimalPlaces == value)
				{
					return;
				}
				m_DecimalPlaces = value;
				reg.SaveSettingD(m_ThisSection, STR_DECIMALPLACES, m_DecimalPlaces);
			}
		}

        public int Columns
		{
			get
			{
				return m_Columns;
			}
			set
			{
				// Same guard as DecimalPlaces: only a real change is saved.
				if (m_Columns == value)
				{
					return;
				}
				m_Columns = value;
				reg.SaveSettingD(m_ThisSection, STR_COLUMNS, m_Columns);
			}
		}
	}
}
