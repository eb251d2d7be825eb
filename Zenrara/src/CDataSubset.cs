/*
 * Keeps a data subset's missing-value flag and its saturated and independence fit results in a
 * small text file named after a checksum of the subset's signature. InitFromDatabase fills an
 * instance from an LD.CAg object: file and table names, grouping variable and value, and the names
 * of observed variables whose model role is 1. It then builds a 10-character signature checksum
 * from those fields. ReadMatchingFile, called on a second instance with the first as its argument,
 * loads the file with that name and keeps it only if the signature and both timestamps agree;
 * otherwise it copies the argument and marks itself dirty. Property setters set pu_Dirty when a
 * value changes, and WriteMeIfDirty writes the file back.
 */
using System;
using System.IO;
using Microsoft.VisualBasic;

namespace Zenrara
{
	internal class CDataSubset
	{
	
		/// <summary>
		/// Set only by ReadMe from the file's first line and by OpEquals; WriteMe always writes the
		/// constant 5, not this field.
		/// </summary>
		public int Version;
		public string pu_FileName;
		public string pu_TableName;
		public int pu_GroupingVariableIndex;
		public string pu_GroupingVariableName;
		public int pu_GroupingVariableType;
		/// <summary>
		/// Only one grouping value is meaningful: the numeric one when pu_GroupingVariableType is
		/// 0, the character one otherwise. SignatureMatches, WriteMe, ReadMe and MakeSignatureCrc
		/// all branch the same way.
		/// </summary>
		public string pu_GroupingValueChar;
		public double pu_GroupingValueNumeric;
		public int pu_NObservedVariablesInModel;
		/// <summary>
		/// Observed variable names in 1-based slots: slot 0 is unused and the upper bound equals
		/// pu_NObservedVariablesInModel, so two variables give a 3-element array.
		/// </summary>
		private string[] pr_ObservedVariablesInModel;
		/// <summary>
		/// Ten-character checksum of the signature, also used as the base name of the .ZenraraP
		/// file in m_Directory.
		/// </summary>
		public string m_LSignatureCRC;
		public string m_Directory;
		public string pu_LastUpdated;
		public string pu_FileTimeStamp;
        /// <summary>
        /// Written to and read from the file as an integer, so the numeric values must stay fixed;
        /// the same holds for EnumHasFit.
        /// </summary>
        public enum EnumHasMissing
        {
            HM_NeverTried = 0,
            HM_CantTell = 1,
            HM_Yes = 2,
            HM_No = 3,
        }
		private EnumHasMissing m_HasMissingValues;
		public enum EnumHasFit 
		{
			    HF_NeverTried = 0,
                HF_TriedAndFailed = 1,
                HF_TriedAndSucceeded = 2,
        }
		private EnumHasFit m_HaveSaturatedFit;
		private double m_SaturatedFit;
		private EnumHasFit m_HaveIndependenceFit;
		public double m_IndependenceFit;
		public bool pu_Dirty;
		// states whether object is dirty--i.e., memory image differs from file image

		// OPEQUALS COPIES ALL VALUES INCLUDING THOSE NOT IN THE SIGNATURE.
		private void OpEquals(CDataSubset ds)
		{
			Version = ds.Version;
			pu_FileName = ds.pu_FileName;
			pu_TableName = ds.pu_TableName;
			pu_GroupingVariableIndex = ds.pu_GroupingVariableIndex;
			pu_GroupingVariableName = ds.pu_GroupingVariableName;
			pu_GroupingVariableType = ds.pu_GroupingVariableType;
			pu_GroupingValueNumeric = ds.pu_GroupingValueNumeric;
			pu_GroupingValueChar = ds.pu_GroupingValueChar;
			pu_NObservedVariablesInModel = ds.pu_NObservedVariablesInModel;
			// A new array is built so this instance never shares ds's array; slot 0 stays null,
			// matching the 1-based layout.
			int IHi = ds.StrOvim().GetUpperBound(0);
			pr_ObservedVariablesInModel = new string[IHi + 1];
			int I = 0;
            int loopTo = IHi;
			for (I = 1; I <= loopTo; I++)
				pr_ObservedVariablesInModel[I] = ds.StrOvim()[I];
			m_LSignatureCRC = ds.m_LSignatureCRC;
			m_Directory = ds.m_Directory;
			pu_LastUpdated = ds.pu_LastUpdated;
			pu_FileTimeStamp = ds.pu_FileTimeStamp;
			// Reads ds through its properties but assigns the backing fields here, so these lines
			// do not set pu_Dirty; the dirty flag itself is copied from ds last.
			m_HasMissingValues = ds.HasMissingValues;
			m_HaveSaturatedFit = ds.HaveSaturatedFit;
			m_SaturatedFit = ds.SaturatedFit;
			m_HaveIndependenceFit = ds.HaveIndependenceFit;
			m_IndependenceFit = ds.m_IndependenceFit;
			pu_Dirty = ds.pu_Dirty;
		}
	
		public EnumHasMissing HasMissingValues
		{
			get
			{
				EnumHasMissing HasMissingValuesRet = default;
				HasMissingValuesRet = m_HasMissingValues;
				return HasMissingValuesRet;
			}
			// Marks the object dirty only on a real change, so assigning the same value again does
			// not cause a write; the other fit setters follow the same rule.
			set
			{
				if (!(m_HasMissingValues == value))
				{
					m_HasMissingValues = value;
					pu_Dirty = true;
				}
			}
		}

	
		public EnumHasFit HaveSaturatedFit
		{
			get
			{
				EnumHasFit HaveSaturatedFitRet = default;
				HaveSaturatedFitRet = m_HaveSaturatedFit;
				return HaveSaturatedFitRet;
			}
			set
			{
				if (!(m_HaveSaturatedFit == value))
				{
					m_HaveSaturatedFit = value;
					pu_Dirty = true;
				}
			}
		}

	
		public EnumHasFit HaveIndependenceFit
		{
			get
			{
				EnumHasFit HaveIndependenceFitRet = default;
				HaveIndependenceFitRet = m_HaveIndependenceFit;
				return HaveIndependenceFitRet;
			}
			set
			{
				if (!(m_HaveIndependenceFit == value))
				{
					m_HaveIndependenceFit = value;
					pu_Dirty = true;
				}
			}
		}

	
		public double SaturatedFit
		{
			get
			{
				double SaturatedFitRet = default;
				SaturatedFitRet = m_SaturatedFit;
				return SaturatedFitRet;
			}
			set
			{
				if (m_SaturatedFit != value)
				{
					m_SaturatedFit = value;
					pu_Dirty = true;
				}
			}
		}

	
		public double IndependenceFit
		{
			get
			{
				double IndependenceFitRet = default;
				IndependenceFitRet = m_IndependenceFit;
				return IndependenceFitRet;
			}
			set
			{
				if (m_IndependenceFit != value)
				{
					m_IndependenceFit = value;
					pu_Dirty = true;
				}
			}
		}
		/// <summary>
		/// Returns the array itself, not a copy, so a caller that writes into it changes this
		/// instance without setting pu_Dirty.
		/// </summary>
		public string[] StrOvim()
		{
			string[] StrOvimRet = default;
			StrOvimRet = pr_ObservedVariablesInModel;
			return StrOvimRet;
		}

		/// <summary>
		/// Compares the same fields MakeSignatureCrc hashes, but text case-insensitively, so a file
		/// found by its checksum name is accepted only if its contents describe the same subset.
		/// </summary>
		private bool SignatureMatches(CDataSubset ds)
		{
			bool SignatureMatchesRet = true;
			// determines whether ds would match me in signature
			int i = 0;
			if (!string.Equals(this.pu_FileName, ds.pu_FileName, StringComparison.OrdinalIgnoreCase))
				return false;
			if (!string.Equals(this.pu_TableName, ds.pu_TableName, StringComparison.OrdinalIgnoreCase))
				return false;
			if (!(this.pu_GroupingVariableIndex == ds.pu_GroupingVariableIndex))
				return false;
			// With grouping index 0 the type and value are not compared, so whatever those fields
			// hold is ignored.
			if (!(this.pu_GroupingVariableIndex == 0))
			{
				if (!(this.pu_GroupingVariableType == ds.pu_GroupingVariableType))
					return false;
				if (this.pu_GroupingVariableType == 0)
				{
					if (!(this.pu_GroupingValueNumeric == ds.pu_GroupingValueNumeric))
						return false;
				}
				else if (!string.Equals(this.pu_GroupingValueChar, ds.pu_GroupingValueChar, StringComparison.OrdinalIgnoreCase))
				{
					return false;
				}
			}
			// Equal upper bounds mean equal counts; names are then compared pairwise from slot 1,
			// so order matters and {x, y} does not match {y, x}.
			if (!(pr_ObservedVariablesInModel.GetUpperBound(0) == ds.StrOvim().GetUpperBound(0)))
				return false;
			int IHi = pr_ObservedVariablesInModel.GetUpperBound(0);
            int loopTo = IHi;
			for (i = 1; i <= loopTo; i++)
			{
				if (!string.Equals(this.pr_ObservedVariablesInModel[i], ds.StrOvim()[i], StringComparison.OrdinalIgnoreCase))
					return false;
			}
			return SignatureMatchesRet;
		}

		/// <summary>
		/// Returns true on failure and false on success, as ReadMe and WriteMe do. The three
		/// assignments before the try can still throw to the caller.
		/// </summary>
		public bool InitFromDatabase(LD.CAg GG)
		{
			bool InitFromDatabaseRet = default;
			LD.CAg G;
			bool Init_Fail = false;
			G = GG;
			pu_FileName = G.Dbci.FileName;
			pu_TableName = G.Dbci.TableName;
			m_Directory = ClassLibrary1.Su.GetBasePath(G.Dbci.DbaseName);
			try
			{
				pu_GroupingVariableIndex = Module1b.GetGroupingVariableIndex(G);
				pu_GroupingVariableName = Module1b.GVName(G);
				pu_GroupingVariableType = G.GroupingVariableType;
				if (G.GroupingVariableType == 0)
				{
					pu_GroupingValueNumeric = G.GroupingValueNumeric;
				}
				else // text or blank
				{
					pu_GroupingValueChar = G.GroupingValueChar;
				}
                GetObservedVariablesInModel(G);
				// Make signature after you've read vars within model
				MakeSignatureCrc(G);
				pu_LastUpdated = G.LastUpdated;
				pu_FileTimeStamp = G.FileTimeStamp;
				// Cached flags and fits start as never tried; ReadMatchingFile can replace them
				// with the values saved in the file.
				m_HasMissingValues = EnumHasMissing.HM_NeverTried;
				m_HaveSaturatedFit = EnumHasFit.HF_NeverTried;
				m_SaturatedFit = 0;
				m_HaveIndependenceFit = EnumHasFit.HF_NeverTried;
				m_IndependenceFit = 0;
				pu_Dirty = false;
			}
			catch (Exception)
			{
				Init_Fail = true;
			}
			// Init_Fail will be true if any problems, eg, no Dbase file yet, no variables in model, etc.
			InitFromDatabaseRet = Init_Fail;
			return InitFromDatabaseRet;
		}

		public void WriteMeIfDirty()
		{
			if (pu_Dirty)
				WriteMe();
		}

		/// <summary>
		/// Writes one value per line in exactly the order ReadMe reads them, with 5 first as the
		/// format number; adding or moving a line needs the same change in ReadMe. Returns true on
		/// failure.
		/// </summary>
		private bool WriteMe()
		{
			bool WriteMeRet = default;
			int i = 0;
			bool Init_Fail = false;
			StreamWriter SW = null;
			try
			{
				string FileName = ClassLibrary1.Su.Append_separator(m_Directory) + m_LSignatureCRC + ".ZenraraP";
                // UTF-16 with a byte order mark; ReadMe opens with byte-order-mark detection,
                // which is how it reads this back even though it names the default encoding.
                SW = new StreamWriter(FileName, false, System.Text.Encoding.Unicode); // errors hit catch
                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(5));
                SW.WriteLine(pu_FileName);
                SW.WriteLine(pu_TableName);
                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(pu_GroupingVariableIndex));
                SW.WriteLine(pu_GroupingVariableName);
                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(pu_GroupingVariableType));
                if (pu_GroupingVariableType == 0)
                {
                    SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(pu_GroupingValueNumeric));
                }
                else
                {
                    SW.WriteLine(pu_GroupingValueChar);
                }

                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(pu_NObservedVariablesInModel)); // Writes 0 if none in model
                int loopTo = pu_NObservedVariablesInModel;
                // Needs the array to have at least pu_NObservedVariablesInModel + 1 slots, which
                // GetObservedVariablesInModel, ReadMe and OpEquals all keep.
                for (i = 1; i <= loopTo; i++)
                    SW.WriteLine(pr_ObservedVariablesInModel[i]);
                SW.WriteLine(pu_LastUpdated);
                SW.WriteLine(pu_FileTimeStamp);
                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(System.Convert.ToInt32(m_HasMissingValues)));
                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(System.Convert.ToInt32(m_HaveSaturatedFit)));
                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(m_SaturatedFit));
                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(System.Convert.ToInt32(m_HaveIndependenceFit)));
                SW.WriteLine(ClassLibrary1.Su.StreamWriterStr(m_IndependenceFit));
                if (SW != null)
				{
					SW.Close();
					SW = null;
				}
			}
			catch (Exception)
			{
				Init_Fail = true;
			}
			WriteMeRet = Init_Fail;
			return WriteMeRet;
		}

		/// <summary>
		/// Returns true when no usable file was read: missing file, open error, a version other
		/// than 5, or any read error. On success it returns false after touching the file. Fields
		/// read before an error keep their new values.
		/// </summary>
		private bool ReadMe()
		{
			bool ReadMeRet = default;
			string FileName;
			int f = 0;
			bool Init_Fail = false;
            System.IO.StreamReader SR = null;
			try
			{
				FileName = ClassLibrary1.Su.Append_separator(m_Directory) + m_LSignatureCRC + ".ZenraraP";
				if (!File.Exists(FileName))
				{
					ReadMeRet = true;
					return ReadMeRet;
				}
				SR = new System.IO.StreamReader(FileName, System.Text.Encoding.Default, true);
			}
			catch
			{
				// error can happen if network is unavailable
				ReadMeRet = true;
				return ReadMeRet;
			}
			try
			{
				Version = ClassLibrary1.Su.StreamReaderInputInteger(SR);
				// Any other version falls through to the failure return with only Version changed.
				if (Version == 5)
				{
					pu_FileName = ClassLibrary1.Su.StreamReaderInputString(SR);
					pu_TableName = ClassLibrary1.Su.StreamReaderInputString(SR);
					pu_GroupingVariableIndex = ClassLibrary1.Su.StreamReaderInputInteger(SR);
					pu_GroupingVariableName = ClassLibrary1.Su.StreamReaderInputString(SR);
					pu_GroupingVariableType = ClassLibrary1.Su.StreamReaderInputInteger(SR);
					if (pu_GroupingVariableType == 0)
					{
						pu_GroupingValueNumeric = ClassLibrary1.Su.StreamReaderInputDouble(SR);
					}
					else
					{
						pu_GroupingValueChar = ClassLibrary1.Su.StreamReaderInputString(SR);
					}
					pu_NObservedVariablesInModel = ClassLibrary1.Su.StreamReaderInputInteger(SR);
					pr_ObservedVariablesInModel = new string[pu_NObservedVariablesInModel + 1];
					int i = 0;
					int loopTo = pu_NObservedVariablesInModel;
					for (i = 1; i <= loopTo; i++)
						pr_ObservedVariablesInModel[i] = ClassLibrary1.Su.StreamReaderInputString(SR);
					pu_LastUpdated = ClassLibrary1.Su.StreamReaderInputString(SR);
					pu_FileTimeStamp = ClassLibrary1.Su.StreamReaderInputString(SR);
					f = ClassLibrary1.Su.StreamReaderInputInteger(SR);
					m_HasMissingValues = (EnumHasMissing)f;
					f = ClassLibrary1.Su.StreamReaderInputInteger(SR);
					m_HaveSaturatedFit = (EnumHasFit)f;
					m_SaturatedFit = ClassLibrary1.Su.StreamReaderInputDouble(SR);
					f = ClassLibrary1.Su.StreamReaderInputInteger(SR);
					m_HaveIndependenceFit = (EnumHasFit)f;
					m_IndependenceFit = ClassLibrary1.Su.StreamReaderInputDouble(SR);
					if (SR != null)
					{
						SR.Close();
						SR = null;
					}
					// If TouchFile throws, the catch below makes ReadMe report failure even though
					// every field was already read.
					TouchFile(FileName);
					ReadMeRet = Init_Fail;
					return ReadMeRet;
				}
			}
			catch
			{
				// error can happen if file improperly formatted for reading
			}
			if (SR != null)
			{
				SR.Close();
				SR = null;
			}
			ReadMeRet = true;
			return ReadMeRet;
		}

		// maintain updated date on file
		private void TouchFile(string FileName)
		{
			int hFile = 0;
			hFile = FileSystem.FreeFile();
			FileSystem.FileOpen(hFile, FileName, OpenMode.Random);
			var b = new byte();
			FileSystem.FileGet(hFile, ref b,1L);
			try
			{
				FileSystem.FilePut(hFile, b,1L);
			}
			catch
			{
			}
			FileSystem.FileClose(new int[] { hFile });
		}

		/// <summary>
		/// ds is expected to come from InitFromDatabase; its directory and checksum choose the
		/// file. The file's state is kept only if ReadMe returns false, the signatures match, and
		/// LastUpdated and FileTimeStamp equal ds's, so a cache from a changed data file is
		/// dropped.
		/// </summary>
		public void ReadMatchingFile(CDataSubset ds)
		{
			try
			{
				m_Directory = ds.m_Directory;
				m_LSignatureCRC = ds.m_LSignatureCRC;
				if (!ReadMe() && SignatureMatches(ds)
					&& string.Equals(pu_LastUpdated, ds.pu_LastUpdated, StringComparison.OrdinalIgnoreCase)
					&& string.Equals(pu_FileTimeStamp, ds.pu_FileTimeStamp, StringComparison.OrdinalIgnoreCase))
					return; // your file corresponds with the data set at hand. fine.
			}
			catch
			{
			}
			// ds is new. just take its info as your own.
			OpEquals(ds);
			// OpEquals has already overwritten any fields a failed ReadMe left half-read; forcing
			// dirty here makes WriteMeIfDirty save the new state.
			pu_Dirty = true;
		}

		/// <summary>
		/// Collects names with ModelRole 1 into consecutive slots from 1, then shrinks the array.
		/// Example: 5 variables with roles 1,0,1,0,0 give a 3-element array holding the first and
		/// third names in slots 1 and 2, and a count of 2.
		/// </summary>
		private void GetObservedVariablesInModel(LD.CAg G)
		{
			int i = 0;
			int ObservedCount = 0;
			int NDV = 0;
			NDV = G.DataFileNVariables;
			pr_ObservedVariablesInModel = new string[NDV + 1];
			var loopTo = NDV;
			for (i = 1; i <= loopTo; i++)
			{
				if (G.ObservedVariablesB1[i].ModelRole == 1)
				{
					ObservedCount = ObservedCount + 1;
					pr_ObservedVariablesInModel[ObservedCount] = G.ObservedVariablesB1[i].Name;
				}
			}
			Array.Resize(ref pr_ObservedVariablesInModel, ObservedCount + 1);
			pu_NObservedVariablesInModel = ObservedCount;
		}

		/// <summary>
		/// Must run after the grouping fields and the observed-variable array are set, because it
		/// reads them. Each piece is followed by a double quote so boundaries count: file "ab" with
		/// table "c" hashes differently from "a" with "bc".
		/// </summary>
		private void MakeSignatureCrc(LD.CAg G)
		{
			var myCrc = new CCrc();
			myCrc.Update(G.Dbci.FileName + "\"");
			myCrc.Update(G.Dbci.TableName + "\"");
			var G2 = Convert.ToString(Module1b.GetGroupingVariableIndex(G));
            myCrc.Update(G2 + "\"");
			if (Module1b.GetGroupingVariableIndex(G) != 0)
			{
				G2 = pu_GroupingVariableType.ToString();
				myCrc.Update(G2 + "\"");
				if (pu_GroupingVariableType == 0)
				{
					G2 = pu_GroupingValueNumeric.ToString();
				}
				else // text or blank
				{
					G2 = pu_GroupingValueChar;
				}
				myCrc.Update(G2 + "\"");
			}
			int i = 0;
			for (i = 1; i <= pr_ObservedVariablesInModel.GetUpperBound(0); i++)
				myCrc.Update(pr_ObservedVariablesInModel[i] + "\"");
			// Padded with '0' and cut to exactly 10 characters, so "1A2B" becomes "1A2B000000".
			// The hash covers the exact text, so names that differ only in case get different file
			// names even though SignatureMatches would accept them.
			m_LSignatureCRC = myCrc.HashValue().PadRight(10, '0').Substring(0, 10);
		}
	}
}
