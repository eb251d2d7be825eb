/*
 * Holds a serializable recoding description: an array of variable groups, each naming measured
 * variables and carrying one translation rule such as custom pairs, ordered categories, censoring
 * bounds, or rounding and truncation multiples, together with the data source names. Variables are
 * added as single-name generic groups, found and removed by case-insensitive name, and groups left
 * empty are dropped. The count setters keep each count equal to its array length. The view is
 * saved with the SOAP formatter and loaded through a binder that admits only this class, its
 * nested types and plain values. Cloning and equality both use a binary round trip. The raw-data
 * directory is not serialized: loading sets it to the loaded file's folder, and file and database
 * names are stored without a directory and recombined with it when read.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Runtime.Serialization.Formatters.Soap;
using System.Runtime.Serialization.Formatters.Binary;
namespace ClassLibrary1
{
    // This class stores a description of how the measured variables
    // will be recoded. It contains a group for each set of measured
    // variables. The group includes the names of the measured variables,
    // the recoding scheme, and the bounds on censored variables.

	[Serializable()] public class CDataView {

		#region Public Enumerations

		/// <summary>
		/// The k-prefixed names are aliases sharing values with the plain names; for example,
		/// kGenericGroup equals Ordinal (1), not Generic.
		/// </summary>
		public enum EnumVariableGroupType {
			Generic = 0,
			Ordinal = 1,
			OrderedCategorical = 2,
			kGenericVariable = Generic,
			kGenericGroup = Ordinal,
			kOrderedCategorical = OrderedCategorical,
		}

		/// <summary>
		/// Kept out of the saved file: DoDeserializeSub sets it to the folder of the file that was
		/// read, and Clone copies it by hand.
		/// </summary>
		[NonSerialized]
		private String rawDataDirectory;
		/// <summary>
		/// Unlike rawDataDirectory this is saved; when it is non-empty, FileName resolves against
		/// it instead of the current raw-data folder.
		/// </summary>
		private string originalRawDataDirectory;
		

		public enum EnumFormulaFamily {
			Logarithmic = 0,
			Power,
			kLog = Logarithmic,
			eLogarithmic = Logarithmic,
			kSquareRoot = Power,
			ePositivePower = Power,
		}

		/// <summary>
		/// Members 0 through 8 are the real families; every k- or e-prefixed name is an alias for
		/// one of them.
		/// </summary>
		public enum EnumTranslationFamily : int {
			AsIs = 0,
			Custom,
			OrderedCategorical,
			Censored,
			NumericContinuous,
			NumericRounded,
			NumericTruncated,
			Frequency,
			Experimental,
			kAsIs = AsIs,
			kCustom = Custom,
			kOrderedCategorical = OrderedCategorical,
			kCensored = Censored,
			eCensored = Censored,
			kNumericContinuous = NumericContinuous,
			kRounded = NumericRounded,
			kTruncated = NumericTruncated,
			kFrequency = Frequency,
			kExperimental = Experimental,
		}

		/// <summary>
		/// One custom recoding pair, mapping a raw value to its replacement.
		/// </summary>
		[Serializable()] public struct StructTranslation {
			public String untranslated;
			public String translated;
		}


		#endregion

		#region Instance Variables

		[Serializable()] public class CVariableGroup {


			public EnumVariableGroupType variableGroupType;
            /// <summary>
            /// Mirrors variableNames.Length; change it only through NumberOfVariables so the array
            /// is resized with it.
            /// </summary>
            private int m_numberOfVariables;
			
			public String[] variableNames;
			
			public EnumTranslationFamily translationFamily;
			public decimal roundingMultiple;
			public decimal truncationMultiple;
			public String spare1;
			public String spare2;
			public String spare3;
			
			public EnumFormulaFamily formulaFamily;
			//  Unused, but retain existing structure for backward compatibility.
			public
			 double formulaParameter1;
			public double formulaParameter2;
			public double formulaParameter3;
			
			//  If Ordered Categorical Then
			public int numberOfOrderedCategoricalResponses;
			public int numberOfOrderedCategories;
			public String[] orderedCategoricalResponses;
			public int[] orderedCategoricalCategories;
			public String[] orderedCategoricalBoundaries;
			public String boundaryGroupName;
			
			public double censoredLowerBoundary;
			public double censoredUpperBoundary;
			
			//  If Custom
            private int m_numberOfTranslations;
			/// <summary>
			/// Its length is tracked by NumberOfTranslations, whose setter resizes this array.
			/// </summary>
			public StructTranslation[] translations;
			
			public int experimentalNumberOfBoundaries;
			public double[] experimentalOriginalBoundaries;
			public double[] experimentalNewBoundaries;
			public bool mustDisplayGroupNode;

			public String Name {
			get {
				return m_Name;
			}
			set {
				m_Name = value;
			}
		}

			/// <summary>
			/// Array.Resize keeps existing pairs, pads new slots with default structs, and creates
			/// the array when it is still null.
			/// </summary>
			public int NumberOfTranslations {

				get {
					return m_numberOfTranslations;
				}
				set {
					m_numberOfTranslations = value;
					System.Array.Resize(ref translations, m_numberOfTranslations);
				}
			}

			/// <summary>
			/// Growing keeps the existing names and leaves the new slots null until the caller
			/// fills them.
			/// </summary>
			public int NumberOfVariables {

				get {
					return m_numberOfVariables;
				}
				set {
					m_numberOfVariables = value;
					System.Array.Resize(ref variableNames, m_numberOfVariables);
				}
			}
			
			private string m_Name;

			/// <summary>
			/// variableNames and translations stay null until the count setters run; the censoring
			/// bounds start at the full double range and both multiples start at 1.
			/// </summary>
			public CVariableGroup() {
				translationFamily = EnumTranslationFamily.AsIs;
				roundingMultiple = 1.0m;
				truncationMultiple = 1.0m;
				numberOfOrderedCategories = 0;
				numberOfOrderedCategoricalResponses = 0;
				censoredLowerBoundary = double.MinValue;
				censoredUpperBoundary = double.MaxValue;
			}
		}

		#endregion

		#region Public Enumerations

		/// <summary>
		/// Always equal to m_VariableGroups.Length; it is changed only together with an
		/// Array.Resize of that array.
		/// </summary>
		private int m_numberOfVariableGroups;
		private CVariableGroup[] m_VariableGroups;

		private readonly String m_SelectionVariable;
		private readonly String m_SelectionValue;

		private String m_dbaseName;
		private int m_dbaseType;
		private String m_connectionString;
		private String m_fileName;
		private String m_tableName;

		private const string EXTENSION_AMZ = "amz";
		public const int IMG_SINGLEVARIABLE = 0;
		public const int IMG_GENERIC = 1;
		public const string STR_GENERIC = "Generic";
		public const int IMG_ORDEREDCATEGORICAL = 2;
		public const string STR_ORDEREDCATEGORICAL = "Ordered Categorical";
		public const int IMG_ORDINAL = 3;
		public const string STR_ORDINAL = "Ordinal";
		public const int IMG_FREQUENCYVARIABLE = 4;
		#endregion

		/// <summary>
		/// Copies the current raw-data folder into the saved field, so that after a later load from
		/// another folder FileName still points to the first folder.
		/// </summary>
		public void SetOriginalRawDataDirectory() {
			originalRawDataDirectory = rawDataDirectory;
		}

		
		/// <summary>
		/// Returns the first group holding the name under a case-insensitive comparison, or null
		/// when no group holds it.
		/// </summary>
		public  CVariableGroup VariableGroupFromVariableName(String variableName) {
			for (int XVariableGroup = 0; XVariableGroup <NumberOfVariableGroups; XVariableGroup++) {
				CVariableGroup CurrVariableGroup = VariableGroups[XVariableGroup];
				for (int X = 0; X<CurrVariableGroup.NumberOfVariables; X++) {
					if ((CurrVariableGroup.variableNames[X].ToLower() == variableName.ToLower())) {
						return CurrVariableGroup;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Repeated calls with the same name, in any letter case, create only one group.
		/// </summary>
		public  void AddGenericVariableIfNotPresent(String variableName) {
			if ((!MeasuredVariableExists(variableName))) {
				AddGenericVariable(variableName);
			}
		}

		/// <summary>
		/// Grows the group array by one and appends a group holding just this name; the type stays
		/// Generic (0) and the translations array is empty. For example, with 2 groups the new one
		/// lands at index 2.
		/// </summary>
		public  CVariableGroup AddGenericVariable(String variableName) {
			CVariableGroup RetCVariableGroup = default(CVariableGroup);
			m_numberOfVariableGroups = (m_numberOfVariableGroups+1);
			System.Array.Resize(ref m_VariableGroups, m_numberOfVariableGroups);
			RetCVariableGroup = new CVariableGroup();
			RetCVariableGroup.NumberOfVariables = 1;
			RetCVariableGroup.NumberOfTranslations = 0;
			RetCVariableGroup.variableNames[0] = variableName;
			m_VariableGroups[m_numberOfVariableGroups-1] = RetCVariableGroup;
			return RetCVariableGroup;
		}

		/// <summary>
		/// Removes the first matching name from each group, then drops any group left with no
		/// names.
		/// </summary>
		public  void RemoveVariableIfPresent(String variableName) {
			for (int X = 0; X<m_numberOfVariableGroups; X++) {
				int NumberOfVariables = m_VariableGroups[X].NumberOfVariables;
				// The count travels by ref so the shrunken length is written back through
				// NumberOfVariables, which keeps the count and array in step.
				RemoveElementFromStringArray(variableName, 
					ref  m_VariableGroups[X].variableNames, 
					ref  NumberOfVariables);
				m_VariableGroups[X].NumberOfVariables = NumberOfVariables;
			}
			RemoveAllEmptyGroupsFromGroupArray();
		}

		/// <summary>
		/// Only the first case-insensitive match is removed. For example, removing "b" from
		/// ["a","B","c"] shifts "c" down to give ["a","c"], sets n from 3 to 2, and returns true.
		/// </summary>
		private  bool RemoveElementFromStringArray(String s, 
			ref String[] sa, 
			ref int n) {
			var RetBoolean = default(bool);
			int n1 = n;
			for (int X = 0; X<n1; X++) {
				if ((sa[X].ToLower() == s.ToLower())) {
					for (int Y = X; Y<=n-2; Y++) {
						sa[Y] = sa[Y+1];
					}
					n = (n-1);
					System.Array.Resize(ref sa, n);
					RetBoolean = true;
					return RetBoolean;
				}
			}
			return RetBoolean;
		}

		/// <summary>
		/// Each pass removes one group and rescans from the start, so the index shifts caused by a
		/// removal never skip a neighbouring empty group.
		/// </summary>
		private  void RemoveAllEmptyGroupsFromGroupArray() {
			while (RemoveOneEmptyGroupFromGroupArray()) {
			}
		}

		/// <summary>
		/// Shifts later groups down over the first empty group, shrinks the array by one, and
		/// returns true; it returns false when no group is empty.
		/// </summary>
		private  bool RemoveOneEmptyGroupFromGroupArray() {
			var RetBoolean = default(bool);
			int n = m_numberOfVariableGroups;
			RetBoolean = false;
			for (int i = 0; i<n; i++) {
				if ((m_VariableGroups[i].NumberOfVariables == 0)) {
					for (int j = i; j<=m_numberOfVariableGroups-2; j++) {
						m_VariableGroups[j] = m_VariableGroups[j+1];
					}
					m_numberOfVariableGroups = (m_numberOfVariableGroups-1);
					System.Array.Resize(ref m_VariableGroups, m_numberOfVariableGroups);
					RetBoolean = true;
					return RetBoolean;
				}
			}
			return RetBoolean;
		}

		private  bool MeasuredVariableExists(String variableName) {
			var RetBoolean = default(bool);
			for (int X = 0; X<m_numberOfVariableGroups; X++) {
				CVariableGroup CurrVariableGroup = m_VariableGroups[X];
				for (int I = 0; I<CurrVariableGroup.NumberOfVariables; I++) {
					if ((CurrVariableGroup.variableNames[I].ToLower() == variableName.ToLower())) {
						RetBoolean = true;
						return RetBoolean;
					}
				}
			}
			return RetBoolean;
		}

		public  string MyFileName() {
			return Su.GetDataViewFileName(FileName, Su.RemoveAnyTrailingDollars(TableName), ConnectionString);
		}

		/// <summary>
		/// Returns the first name of the first group whose family is Frequency, or an empty string
		/// when there is none.
		/// </summary>
		public  string GetFrequencyVariableName() {
			for (int I = 0; I<NumberOfVariableGroups; I++) {
				if ((VariableGroups[I].translationFamily ==EnumTranslationFamily.Frequency )) {
					return VariableGroups[I].variableNames[0];
				}
			}
			return "";
		}

		public  CVariableGroup[] VariableGroups {
			get {
				return m_VariableGroups;
			}
		}

		public  int NumberOfVariableGroups {
			get {
				return m_numberOfVariableGroups;
			}
			// Setting 0 yields an empty array rather than null; the constructor relies on this.
			set {
				m_numberOfVariableGroups = value;
				System.Array.Resize(ref m_VariableGroups, m_numberOfVariableGroups);
			}
		}

		/// <summary>
		/// Falls back to the process's current directory, and stores it, when no raw-data folder
		/// has been set or loaded.
		/// </summary>
		public  String GetTheCurrentDirectory() {
			if (string.IsNullOrEmpty(rawDataDirectory)) {
				rawDataDirectory = Directory.GetCurrentDirectory();
			}
			return rawDataDirectory;
		}

		public  void SetRawDataDirectory(string fileName) {
			rawDataDirectory = Path.GetDirectoryName(Path.GetFullPath(fileName));
		}

		

	
	/// <summary>
	/// The setter keeps only the file name part, and the getter joins it with the current raw-data
	/// folder, so "C:\a\b.dbf" is read back as that folder plus "b.dbf".
	/// </summary>
	public String DbaseName {
		get {
			return Path.Combine(GetTheCurrentDirectory(), m_dbaseName);
		}
		set {
			m_dbaseName = Path.GetFileName(value);
		}
	}

	public int DbaseType {
		get {
			return m_dbaseType;
		}
		set {
			m_dbaseType = value;
		}
	}

	public String ConnectionString {
		get {
			return m_connectionString;
		}
		set {
			m_connectionString = value;
		}
	}

	public String TableName {
		get {
			return m_tableName;
		}
		set {
			m_tableName = value;
		}
	}
		/// <summary>
		/// Stores only the file name part; reading yields an empty string when none is set,
		/// otherwise the name joined to GetTheRawDataDirectory().
		/// </summary>
		public String FileName {
			get {
				if ((m_fileName == null) || string.IsNullOrEmpty(m_fileName)) {
					return "";
				} else {
					return Path.Combine(GetTheRawDataDirectory(), m_fileName);
				}
			}
			set {
				m_fileName = Path.GetFileName(value);
			}
		}

	private String GetTheRawDataDirectory() {
		if ((!string.IsNullOrEmpty(originalRawDataDirectory))) {
			return originalRawDataDirectory;
		} else {
			return rawDataDirectory;
		}
	}

		public  int GetNumberOfMeasuredVariables() {
			var RetInt = default(int);
			RetInt = 0;
			for (int X = 0; X<m_numberOfVariableGroups; X++) {
				RetInt = (RetInt+m_VariableGroups[X].NumberOfVariables);
			}
			return RetInt;
		}

		/// <summary>
		/// Flattens the names in group order; with no names at all the result is a one-element
		/// array holding null.
		/// </summary>
		public  String[] GetMeasuredVariableNames() {
			String[] RetStringArray = null;
			int NumberOfMeasuredVariables = GetNumberOfMeasuredVariables();
			if ((NumberOfMeasuredVariables>0)) {
				RetStringArray = new String[NumberOfMeasuredVariables];
			} else {
				RetStringArray = new String[1];
			}
			int I = 0;
			for (int X = 0; X<m_numberOfVariableGroups; X++) {
				var withBlock = m_VariableGroups[X];
				for (int YVariable = 0; YVariable<withBlock.NumberOfVariables; YVariable++) {
					RetStringArray[I] = withBlock.variableNames[YVariable];
					I = I+1;
				}
			}
			return RetStringArray;
		}

		public CDataView() {
			// Goes through the property so m_VariableGroups becomes an empty array.
			NumberOfVariableGroups = 0;
			originalRawDataDirectory = "";
			rawDataDirectory = "";
			m_dbaseName = "";
			m_dbaseType = 0;
			
			m_connectionString = "";
			m_tableName = "";
		}

		/// <summary>
		/// Returns 0 on success and 1 on failure; an empty fileName falls back to MyFileName(), and
		/// FileMode.Create overwrites any existing file.
		/// </summary>
		public  Int32 DoSerialize(String fileName) {
			var DoSerialize = default(Int32);
			string serializeFileName = !string.IsNullOrEmpty(fileName) ? fileName : MyFileName();
			try {
				FileStream m_fileStream = new FileStream(serializeFileName, FileMode.Create);
				try {
					try {
						var withBlock = new SoapFormatter();
						withBlock.Serialize(m_fileStream, this);
					} catch (System.Exception) {
						DoSerialize = 1;
					}
				} finally {
					m_fileStream.Close();
				}
			} catch (System.Exception e) {
				GEHandlerModule.ShowErrorNonTechnical(e);
				DoSerialize = 1;
			}
			return DoSerialize;
		}

		

		/// <summary>
		/// Views count as equal only when their binary serializations match byte for byte;
		/// rawDataDirectory is not serialized, so it never affects the result, and a null argument
		/// gives false.
		/// </summary>
		public  bool IsEqual(CDataView dv) {
			var RetBoolean = default(bool);
			MemoryStream ms1;
			MemoryStream ms2;
			byte[] bytes1;
			byte[] bytes2;
			RetBoolean = false;
			if (dv == null) {
				return RetBoolean;
			}
			ms1 = new MemoryStream();
			ms2 = new MemoryStream();
			{
				var withBlock = new BinaryFormatter();
				withBlock.Serialize(ms1, this);
				withBlock.Serialize(ms2, dv);
			}
			if ((ms1.Length != ms2.Length)) {
				return RetBoolean;
			}
			bytes1 = ms1.ToArray();
			bytes2 = ms2.ToArray();
			for (int x = 0; x<bytes1.Length; x++) {
				if ((bytes1[x] != bytes2[x])) {
					return RetBoolean;
				}
			}
			RetBoolean = true;
			return RetBoolean;
		}

		/// <summary>
		/// Makes a deep copy through a binary round trip, then copies the non-serialized
		/// rawDataDirectory, which the round trip would otherwise leave null.
		/// </summary>
		public  CDataView Clone() {
			CDataView RetCDataView = default(CDataView);
			MemoryStream ms1;
			ms1 = new MemoryStream();
			{
				var withBlock = new BinaryFormatter();
				withBlock.Serialize(ms1, this);
				ms1.Position = 0;
				RetCDataView = ((CDataView)(withBlock.Deserialize(ms1)));
				RetCDataView.rawDataDirectory = rawDataDirectory;
			}
			return RetCDataView;
		}

		

		/// <summary>
		/// Joins the temp path, "TDF", the instance ID and ".amz" with no separator added between
		/// the first two parts.
		/// </summary>
		public static string TranslatedDataFileName {
			get {
				return GetPaths.ZenraraTemp()+"TDF"+GetPaths.InstanceID+"."+EXTENSION_AMZ;
			}
		}

		public int TotalNumberOfTranslations {
			get {
				int RetInt = 0;
				for (int X = 0; X<m_numberOfVariableGroups; X++) {
					RetInt = (RetInt+m_VariableGroups[X].NumberOfTranslations);
				}
				return RetInt;
			}
		}

		public int TotalVariablesInGroups {
			get {
				int RetInt = 0;
				for (int X = 0; X<m_numberOfVariableGroups; X++) {
					RetInt = (RetInt+m_VariableGroups[X].NumberOfVariables);
				}
				return RetInt;
			}
		}

		/// <summary>
		/// A missing file gives null, and an access error is rethrown with a localized message. Any
		/// other read error is passed to GEHandler, leaving the text empty so the file is then read
		/// directly. Other failures show a message box and return null.
		/// </summary>
		public static CDataView DoDeserialize(String fileName) {
			CDataView DoDeserialize = default(CDataView);
			string newText = "";
			try {
				newText = File.ReadAllText(fileName);
			} catch (FileNotFoundException) {
				return null;
			} catch (UnauthorizedAccessException e) {
				throw new System.Exception(Rr.XrMacro("12012_The file %1 could not be accessed. (Zenrara must have write access to this file.)", fileName), e);
			} catch (System.Exception g) {
				GEHandlerModule.GEHandler(g);
			}
			try {
				// When the SOAP text names types under the "ClassLibrary1/ClassLibrary1" path, it
				// is rewritten to the prefixed namespace and saved to a GUID-named file beside the
				// input (or in the current directory when the path has no folder). That file is
				// deserialized and then deleted.
				if (((newText.Contains("ClassLibrary1/ClassLibrary1")))) {
					string newText1 = newText.Replace("ClassLibrary1/ClassLibrary1", "ClassLibrary1/Zenrara.ClassLibrary1");
					string dir = Path.GetDirectoryName(fileName);
					string tempFileName = "Serialized-"+Guid.NewGuid().ToString()+".xml";
					if (!string.IsNullOrEmpty(dir)) {
						tempFileName = Path.Combine(dir, tempFileName);
					}
					try {
						File.WriteAllText(tempFileName, newText1);
					} catch (System.Exception e) {
						Su.ErrorMsgBox(Rr.XrMacro("11366_An error occurred while attempting to write to the file, '%1'.", tempFileName)+"\r\n\r\n"+e.Message);
						return DoDeserialize;
					}
					var RetCDataView = default(CDataView);
					RetCDataView = DoDeserializeSub(tempFileName);
					File.Delete(tempFileName);
					return RetCDataView;
				} else {
					return DoDeserializeSub(fileName);
				}
			} catch (System.Exception n) {
				Su.ErrorMsgBox(Rr.XrMacro("414_An error occurred while attempting to read the file, %1.", fileName)+"\r\n\r\n"+n.Message);
				return DoDeserialize;
			}
		}

		// A recode file holds a data view and plain values only; any other type it names is refused.
		private sealed class DataViewTypesBinder : System.Runtime.Serialization.SerializationBinder {
			/// <summary>
			/// Resolves types only from this assembly or from the assembly that defines String. An
			/// array is judged by its element type. Only CDataView, its nested types, primitives,
			/// strings and decimals pass; anything else throws SerializationException carrying the
			/// type name.
			/// </summary>
			public override Type BindToType(string assemblyName, string typeName) {
				Type t = null;
				if (new System.Reflection.AssemblyName(assemblyName).Name==typeof(CDataView).Assembly.GetName().Name) {
					t = typeof(CDataView).Assembly.GetType(typeName);
				} else if (new System.Reflection.AssemblyName(assemblyName).Name==typeof(String).Assembly.GetName().Name) {
					t = typeof(String).Assembly.GetType(typeName);
				}
				Type e = (t!=null && t.IsArray) ? t.GetElementType() : t;
				if (e==null || !(e==typeof(CDataView) || e.DeclaringType==typeof(CDataView) || e.IsPrimitive || e==typeof(String) || e==typeof(decimal))) {
					throw new System.Runtime.Serialization.SerializationException(typeName);
				}
				return t;
			}
		}

		/// <summary>
		/// Any deserialization failure is rethrown with a localized message, and the original
		/// exception kept as the inner one.
		/// </summary>
		public static CDataView DoDeserializeSub(String fileName) {
			CDataView DoDeserializeSub = default(CDataView);
			FileStream m_fileStream = null;
			try {
				m_fileStream = new FileStream(fileName, FileMode.Open);
			} catch (FileNotFoundException) {
				return null;
			} catch (UnauthorizedAccessException e) {
				throw new System.Exception(Rr.XrMacro("12012_The file %1 could not be accessed. (Zenrara must have write access to this file.)", fileName), e);
			} catch (System.Exception g) {
				GEHandlerModule.GEHandler(g);
			}
			DoDeserializeSub = null;
			try {
				var withBlock = new SoapFormatter();
				withBlock.Binder = new DataViewTypesBinder();
				DoDeserializeSub = ((CDataView)(withBlock.Deserialize(m_fileStream)));
				DoDeserializeSub.rawDataDirectory = "";
			} catch (System.Exception e) {
				throw new System.Exception(Rr.XrMacro("12013_The file, %1, which contains information about how to recode the observed variables, could not be read. Perhaps it was created by an earlier version of Zenrara, or perhaps it is damaged.", fileName), e);
			} finally {
				m_fileStream.Close();
			}
			// Set only after the stream is closed, so that FileName and DbaseName resolve against
			// the loaded file's folder.
			DoDeserializeSub.rawDataDirectory = Path.GetDirectoryName(Path.GetFullPath(fileName));
			return DoDeserializeSub;
		}

		
		/// <summary>
		/// Renames only the group's first variable.
		/// </summary>
		public void RenameVariable(CVariableGroup variableGroup, string newVariableName) {
			variableGroup.variableNames[0] = newVariableName;
		}

	}


}
