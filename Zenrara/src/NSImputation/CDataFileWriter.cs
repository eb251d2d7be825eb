/*
 * Writes completed (imputed) data sets either to SPSS .sav files through the SPSS I/O interface or
 * to separated text files, choosing the format from the output file's extension. A caller first
 * calls WriteHeader (or WriteHeaderEx) to open the output, then WriteDataRecord or
 * WriteModelRecord for each row, and finally CloseFileIfOpen or Dispose. OutFileFormat records
 * which kind of output is open and routes every write. The column lists uNames0B/uTypes0B and the
 * count NVariablesPlus built by a header are reused when a file is reopened for append. Every file
 * name opened in this instance's lifetime is remembered, so a later header for the same name
 * appends instead of recreating the file.
 */
using System.Diagnostics;
using Microsoft.VisualBasic;
using ClassLibrary1;

namespace Zenrara.NSImputation

{
	internal class CDataFileWriter
        : System.IDisposable
    {
		
		/// <summary>
		/// Passed to LocaleInfo, which ignores its argument.
		/// </summary>
		const short LOCALE_SLIST = 0xC;
		
		private string ListSeparator;
		/// <summary>
		/// Number of data columns, without bookkeeping columns.
		/// </summary>
		private int NVariables;
		/// <summary>
		/// Data columns plus the enabled bookkeeping columns; sizes the name, type and handle
		/// arrays.
		/// </summary>
		private int NVariablesPlus;
		private double CaseWeight;
		/// <summary>
		/// Every file name opened by this instance, compared case-insensitively by
		/// AlreadyWrittenTo.
		/// </summary>
		private VBCollection colFilesWrittenTo;
		private string CurrentCompletedFileName;
		
		internal static string STR_CASENO;
		internal static string STR_IMPUTENO;
		internal static string STR_CASEWT;
		
		/// <summary>
		/// Output kinds held in OutFileFormat; FMT_NONE means nothing is open and record writes are
		/// ignored.
		/// </summary>
		private const int FMT_NONE = 0;
		private const int FMT_TEXT = 1;
		private const int FMT_SPSSNEW = 2;
		private const int FMT_SPSSCOPY = 3;
		
		private int OutFileFormat;
		
		
		/// <summary>
		/// Handle returned by the SPSS open calls; set back to 0 after closing.
		/// </summary>
		private int spssOutHandle;
		
		/// <summary>
		/// 1-based: slot i holds the handle for uNames0B[i - 1], and slot 0 is unused.
		/// </summary>
		private double[] spssOutVariableHandles;
		
		/// <summary>
		/// Flags for the bookkeeping columns, which follow the data columns in the order case
		/// number, imputation number, case weight.
		/// </summary>
		private bool bCaseNo;
		private bool bImputeNo;
		private bool bCaseWt;
		
		private string[] uNames0B;
		private int[] uTypes0B;



        private void Class_Initialize_Renamed()
		{
			
			ListSeparator = LocaleListSeparator();
			// The tab replaces the locale separator, so text output is always tab-separated
			// whatever the culture.
			ListSeparator = "\t";
			//  For LISREL format data files
			theStreamWriter=null;
			CaseWeight = 1;
			colFilesWrittenTo = new VBCollection();
			CurrentCompletedFileName = "";
			OutFileFormat = FMT_NONE;
		}

        ~CDataFileWriter()
        {
            // Reaching the finalizer means Dispose was never called; the assertion reports it
            // through Trace listeners, and the file is still closed afterward.
            Trace.Assert(false, "Finalizer has been called for " + GetType().Name + ".");
 
                this.Dispose();
        }
        private bool Dispose_FDisposed = false;
        public void Dispose()
        {
            // The flag makes repeated Dispose calls do nothing.
            if (!Dispose_FDisposed)
            {
                Dispose_FDisposed = true;
 
                    Dispose0();
                System.GC.SuppressFinalize(this);
            }
        }

        private System.IO.StreamWriter theStreamWriter = null;

        public CDataFileWriter()
		{
			
			
			Class_Initialize_Renamed();
		}
		
		
		/// <summary>
		/// Returns true if the name was recorded before; otherwise records it and returns false. So
		/// the first call for a name returns false and every later call returns true. VBCollection
		/// is indexed from 1.
		/// </summary>
		private bool AlreadyWrittenTo(string fileName)
		{
			for (int i = 1; i <= colFilesWrittenTo.Count; i++)
			{
				if (System.Convert.ToString(colFilesWrittenTo[i]).Equals(fileName,System.StringComparison.OrdinalIgnoreCase))
				{
					return true;
				}
			}
			
			colFilesWrittenTo.Add(fileName, null, null, null);
			return false;
		}
		
		/// <summary>
		/// Closes whichever output is open and resets OutFileFormat, so the next WriteHeader starts
		/// fresh. If spssCloseWrite reports an error, Chk shows it and throws before the reset.
		/// </summary>
		public void CloseFileIfOpen()
		{
			if (OutFileFormat == FMT_NONE)
			{
				
				//   No file open -- nothing to do
			}
			else
			{
				switch(OutFileFormat)
				{
					
					case FMT_TEXT: 
						
						if (!(theStreamWriter == null))
						{
							
							theStreamWriter.Close();
                            theStreamWriter = null;
						}
						break;
					
					case FMT_SPSSNEW: 
					case FMT_SPSSCOPY: 
						
						Chk(DataImputationSpssDioInterface.spssCloseWrite(spssOutHandle));
						spssOutHandle = 0;
						break;
					
					default: 
						
						break;
				}
				
				OutFileFormat = FMT_NONE;
			}
		}
		
		/// <summary>
		/// This weight goes into the case-weight column of every data record written afterward.
		/// </summary>
		public void SetCaseWeight(double w)
		{
			
			CaseWeight = w;
		}
		
		
		private string LocaleListSeparator()
		{
			
			string @string = LocaleInfo(LOCALE_SLIST);
			return @string;
		}
		
		/// <summary>The user's list separator (12), from the current culture.</summary>
		private string LocaleInfo(int lctype)
		{
			return System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator;
		}
		
		/// <summary>
		/// Accepts 1-based arrays with element 0 ignored, and shifts them to 0-based before writing
		/// a header with all three bookkeeping columns. Example: VariableNames with upper bound 3
		/// gives NamesWithBlanks[0..2] = VariableNames[1..3].
		/// </summary>
		public void WriteHeaderEx(int OldSpssHandle, string OldFileName, string CompletedFileName, string[] VariableNames, int[] VTypes)
		{
			
			
			int M = VariableNames.GetUpperBound(0);
			
			int outVariableCount = M;
			int[] TypesWithBLanks = new int[outVariableCount];
			string[] NamesWithBlanks = new string[outVariableCount];

            //  VariableNames has an element zero which we do not copy.
            for (int j = 1; j <= M; j++)
			{
				NamesWithBlanks[j - 1] = VariableNames[j];
				TypesWithBLanks[j - 1] = VTypes[j];
			}
			
			WriteHeader(OldSpssHandle, OldFileName, CompletedFileName, NamesWithBlanks, TypesWithBLanks, true, true, true);
		}
		
		
		private bool IsSpssFile(string fileName)
		{
			// Compares the last four characters with .sav, ignoring case.
			return fileName.Substring(fileName.Length - 4).Equals(".sav", System.StringComparison.OrdinalIgnoreCase);
		}
		
		
		/// <summary>
		/// Returns 0 when the output is open, whether new, already open or reopened for append.
		/// Returns 1 when it could not be opened, and OutFileFormat is then FMT_NONE.
		/// </summary>
		public int WriteHeader(int OldSpssHandle, string OldFileName, string CompletedFileName, string[] xNames0B, int[] xVTypes0B, bool xbCaseNo, bool xbImputeNo, bool xbCaseWt)
        {
		
			int i;
			int FileFormat;
			
			// The same file is already open, so it is left untouched and no header is written
			// again.
			if (string.Equals(CompletedFileName, CurrentCompletedFileName, System.StringComparison.OrdinalIgnoreCase) && OutFileFormat != FMT_NONE)
			{
				//   Output file already open
				return 0;
			}
			CurrentCompletedFileName = CompletedFileName;
			// The format is captured before CloseFileIfOpen resets it to FMT_NONE; an append
			// reopen sets the format of the file being reopened below.
			FileFormat = OutFileFormat;
			CloseFileIfOpen();
			
			// AlreadyWrittenTo both tests and records the name. A second header for a file after
			// switching to another file therefore appends instead of overwriting it.
			if (AlreadyWrittenTo(CompletedFileName))
			{
				
				//   Open for append if file already written
				if (IsSpssFile(CompletedFileName))
				{
					Chk(DataImputationSpssDioInterface.spssOpenAppend(CompletedFileName, ref spssOutHandle));
					// The append path reuses NVariablesPlus, uNames0B and the bookkeeping flags
					// from the header that first created this file; the name, type and flag
					// arguments are not read here.
					spssOutVariableHandles = new double[NVariablesPlus + 1];
					for (i = 1; i <= NVariablesPlus; i++)
					{
						Chk(DataImputationSpssDioInterface.spssGetVarHandle(spssOutHandle, uNames0B[i - 1], ref spssOutVariableHandles[i]));
					}
					// A reopened .sav file is tagged FMT_SPSSNEW; its records go through
					// WriteDataRecordSpssNew, the same routine that FMT_SPSSCOPY ends in.
					FileFormat = FMT_SPSSNEW;
				}
				else
				{
					
					// The second argument, true, appends; UTF-16 matches the encoding used when
					// the header was written.
					theStreamWriter = new System.IO.StreamWriter(CompletedFileName, true, System.Text.Encoding.Unicode);
					FileFormat = FMT_TEXT;
				}
				
				OutFileFormat = FileFormat;
				return 0;
			}
			//   Open file by writing the header
			
			NVariables = xNames0B.GetUpperBound(0) - xNames0B.GetLowerBound(0) + 1;
			
			bCaseNo = xbCaseNo;
			bImputeNo = xbImputeNo;
			bCaseWt = xbCaseWt;
			
			// This first pass only counts columns to size the arrays. Example: 5 variables with
			// all three flags give 8 columns.
			NVariablesPlus = NVariables;
			if (bCaseNo)
			{
				NVariablesPlus++;
			}
			if (bImputeNo)
			{
				NVariablesPlus++;
			}
			if (bCaseWt)
			{
				NVariablesPlus++;
			}
			uNames0B = new string[NVariablesPlus];
			uTypes0B = new int[NVariablesPlus];

			for (i = 0; i < NVariables; i++)
			{
				uNames0B[i] = xNames0B[i];
				uTypes0B[i] = xVTypes0B[i];
			}
			// The count restarts, so each bookkeeping name lands in the next free slot. With 5
			// variables and all flags, STR_CASENO goes to index 5, STR_IMPUTENO to 6 and
			// STR_CASEWT to 7. Type 0 marks them numeric, because the record writers treat a type
			// above 0 as character.
			NVariablesPlus = NVariables;
			if (bCaseNo)
			{
				NVariablesPlus++;
				uNames0B[NVariablesPlus - 1] = STR_CASENO;
				uTypes0B[NVariablesPlus - 1] = 0;
			}
			if (bImputeNo)
			{
				NVariablesPlus++;
				uNames0B[NVariablesPlus - 1] = STR_IMPUTENO;
				uTypes0B[NVariablesPlus - 1] = 0;
			}
			if (bCaseWt)
			{
				NVariablesPlus++;
				uNames0B[NVariablesPlus - 1] = STR_CASEWT;
				uTypes0B[NVariablesPlus - 1] = 0;
			}
			
			
			if (IsSpssFile(CompletedFileName))
			{
				//   Write SPSS format file.
				//   Use CopyHeaderSPSS to open an output file and copy everything
				//   from OldSpssHandle except variable names to the new file.
				//   Then write variable names.
				if (IsSpssFile(OldFileName))
				{
					if (CopyHeaderSPSS(OldSpssHandle, OldFileName, CompletedFileName, uNames0B, uTypes0B) == 0)
					{
						OutFileFormat = FMT_SPSSCOPY;
					}
					else
					{
						//  Could not open output file.
						OutFileFormat = FMT_NONE;
						return 1;
					}
				}
				else
				{
					//   Otherwise use WriteHeaderSPSS to open an output file and
					//   write variable names.
					if (WriteHeaderSPSS(CompletedFileName, uNames0B, uTypes0B) == 0)
					{
						OutFileFormat = FMT_SPSSNEW;
					}
					else
					{
						
						//   Could not open output file.
						OutFileFormat = FMT_NONE;
						return 1;
					}
				}
			}
			else
			{
				//   Write LISREL format file
				if (WriteHeaderText(CompletedFileName, uNames0B) == 0)
				{
					
					OutFileFormat = FMT_TEXT;
				}
				else
				{
					
					OutFileFormat = FMT_NONE;
					return 1;
				}
			}
			
			return 0;
		}
		
		

		
		


        /// <summary>
        /// Turns a nonzero SPSS I/O status into a message box and an exception. The header methods
        /// catch that exception and convert it into return code 1.
        /// </summary>
        private void Chk(int k)
		{
			
			if (k != 0)
			{
				
				string message;
				message = ClassLibrary1.Rr.XrMacro("11830_An error occurred while trying to write the completed data file. (IBM SPSS Statistics error number %1.)", k.ToString());
				Su.StdMsgBox(message);
				throw new System.Exception(message);
			}
		}
		
		
		/// <summary>
		/// Creates or overwrites the file as UTF-16 and writes one line of NVariablesPlus names
		/// joined by ListSeparator. NVariablesPlus must already be set, as WriteHeader does first.
		/// On a write failure the writer is closed and cleared, and 1 is returned.
		/// </summary>
		public int WriteHeaderText(string CompletedFileName, string[] Names0B)
		{
			
			try
			{
				theStreamWriter = new System.IO.StreamWriter(CompletedFileName, false, System.Text.Encoding.Unicode);
			}
			catch (System.Exception excep)
			{
				return 1;
			}
			
			try
			{
				
				for (int i = 1; i <= NVariablesPlus; i++)
				{
					
					if (i != 1)
					{
						theStreamWriter.Write(ListSeparator);
					}
					theStreamWriter.Write(Names0B[i - 1]);
				}
				theStreamWriter.WriteLine();
				
				return 0;
			}
			catch  (System.Exception excep)
			{
				
				
				if (!(theStreamWriter == null))
				{
					
					theStreamWriter.Close();
                    theStreamWriter = null;
				}
				return 1;
			}
		}
		
		
		/// <summary>
		/// Commits the SPSS dictionary, which has to happen before variable handles are requested.
		/// It then looks up one handle per name into slots 1..NVariablesPlus. If a lookup fails,
		/// the output is closed and 1 is returned.
		/// </summary>
		private int GetSpssOutVariableHandles(string[] VNames0B)
		{
			spssOutVariableHandles = new double[NVariablesPlus + 1];
            try
            {
                Chk(DataImputationSpssDioInterface.spssCommitHeader(spssOutHandle));
            }
            catch  (System.Exception excep)
            {
                return 1;
            }
			try
			{
				for (int i = 1; i <= NVariablesPlus; i++)
				{
					Chk(DataImputationSpssDioInterface.spssGetVarHandle(spssOutHandle, VNames0B[i - 1], ref spssOutVariableHandles[i]));
				}
			}
			catch  (System.Exception excep)
			{
				int returnCode = DataImputationSpssDioInterface.spssCloseWrite(spssOutHandle);
				return 1;
			}
			return 0;
		}
		
		
		/// <summary>
		/// Declares every column in Names0B order with its type, so the header order fixes the
		/// handle order that the record writers rely on.
		/// </summary>
		public int WriteHeaderSPSS(string CompletedFileName, string[] Names0B, int[] VTypes0B)
		{
			try
			{
				Chk(DataImputationSpssDioInterface.spssOpenWrite(CompletedFileName, ref spssOutHandle));
			}
			catch  (System.Exception excep)
			{
				return 1;
			}
			try
			{
				int i = 0;
                //Write headers
                for (i = 1; i <= NVariablesPlus; i++)
                { 
				//   Write variable names
					string name = Names0B[i - 1];
					Chk(DataImputationSpssDioInterface.spssSetVarName(spssOutHandle, name, VTypes0B[i - 1]));
				}
				
				if (GetSpssOutVariableHandles(Names0B) != 0)
				{
					return 1;
				}
			}
			catch  (System.Exception excep)
			{
				return 1;
			}
			
			return 0;
		}
		
		
		/// <summary>
		/// Opens the output with a copy of the source file's dictionary, then declares only the
		/// columns past those the source already has. Example: a source with 5 variables and
		/// NVariablesPlus 8 declares Names0B[5..7]. Handles are then fetched by name, so the first
		/// names must match the copied variables.
		/// </summary>
		public int CopyHeaderSPSS(int OldSpssHandle, string OldFileName, string CompletedFileName, string[] Names0B, int[] VTypes0B)
		{
			try
			{
				Chk(DataImputationSpssDioInterface.spssOpenWriteCopy(CompletedFileName, OldFileName, ref spssOutHandle));
			}
			catch  (System.Exception excep)
			{
				return 1;
			}
			try
			{
				int i = 0;
                //Write headers
                int numVarsInFile = 0;
                // The count comes from OldSpssHandle, the source file already opened by the
                // caller, not from the new output.
                Chk(DataImputationSpssDioInterface.spssGetNumberofVariables(OldSpssHandle, ref numVarsInFile));
                for (i = numVarsInFile+1; i <= NVariablesPlus; i++)
                {
                    string name = Names0B[i - 1];
                    Chk(DataImputationSpssDioInterface.spssSetVarName(spssOutHandle, name, VTypes0B[i - 1]));
				}
				
				if (GetSpssOutVariableHandles(Names0B) != 0)
				{
					return 1;
				}
			}
			catch  (System.Exception excep)
			{
				return 1;
			}
			
			return 0;
		}
		
		
		
		
		/// <summary>
		/// Routes one row of model values by the open format; with no file open the row is silently
		/// dropped.
		/// </summary>
		public void WriteModelRecord(double[] X)
        {
            switch(OutFileFormat)
			{
			
				case FMT_TEXT: 
					WriteModelRecordText(X);
					break;
				case FMT_SPSSNEW: 
				case FMT_SPSSCOPY:
					//   Write data to output file
					WriteModelRecordSpssNew(X);
					break;
			
			}
		}
		
		/// <summary>
		/// Writes every element of X, starting at its own lower bound, separated by ListSeparator,
		/// as one line.
		/// </summary>
		public void WriteModelRecordText(double[] X)
		{
			
			int UB0 = X.GetUpperBound(0);
			int LB0 = X.GetLowerBound(0);
			//  For LISREL format data files
			for (int j = LB0; j <= UB0; j++)
			{
				
				//   Separate variable values by list separator
				if (j != LB0)
				{
					theStreamWriter.Write(ListSeparator);
				}
				
				theStreamWriter.Write(Microsoft.VisualBasic.Strings.Format(X[j], ""));
			}
			theStreamWriter.WriteLine();
		}
		
		public void WriteModelRecordSpssNew(double[] X0B)
		{
			
			int j;
            for (j = X0B.GetLowerBound(0); j <= X0B.GetUpperBound(0); j++)
            {
                // X0B is 0-based while handles are 1-based, hence j + 1; X0B can hold at most
                // NVariablesPlus values.
                Chk(DataImputationSpssDioInterface.spssSetValueNumeric(spssOutHandle, spssOutVariableHandles[j + 1], X0B[j]));
            }
			Chk(DataImputationSpssDioInterface.spssCommitCaseRecord(spssOutHandle));
		}
		
		/// <summary>
		/// Dispatches one completed case by the open format; nothing is written when no file is
		/// open.
		/// </summary>
		public void WriteDataRecord(int ImputeNo, int[] VTypes0B, double[] X0B, string[] S0B, int CaseNo, double[] ValuesInModelB0, int[] MapDatasetToModel, double ZenraraMissingValue)
		{
			
			switch(OutFileFormat)
			{
				
				
				case FMT_SPSSCOPY: 
					WriteDataRecordSpssCopy(ImputeNo, VTypes0B, X0B, S0B, CaseNo, ValuesInModelB0, MapDatasetToModel, ZenraraMissingValue);
					break;
				
				
				case FMT_SPSSNEW: 
					WriteDataRecordSpssNew(ImputeNo, VTypes0B, X0B, S0B, CaseNo, ValuesInModelB0, MapDatasetToModel, ZenraraMissingValue);
					break;
				
				
				case FMT_TEXT: 
					WriteDataRecordText(ImputeNo, VTypes0B, X0B, S0B, CaseNo, ValuesInModelB0, MapDatasetToModel, ZenraraMissingValue);
					break;
			}
		}
		
		/// <summary>
		/// Fills the data columns, then the bookkeeping columns, then commits the case.
		/// MapDatasetToModel is indexed from 1 by dataset column: -1 keeps the original value, and
		/// any other m takes ValuesInModelB0[m - 1]. Example: MapDatasetToModel[3] = 2 writes
		/// ValuesInModelB0[1] to column 3.
		/// </summary>
		public void WriteDataRecordSpssNew(int ImputeNo, int[] VTypes0B, double[] X0B, string[] S0B, int CaseNo, double[] ValuesInModelB0, int[] MapDatasetToModel, double ZenraraMissingValue)
		{
			
			//   Write variable values from original data file
			for (int j = 1; j <= NVariables; j++)
			{
				
				// A type above 0 means character; the string comes from S0B and the model map is
				// not consulted.
				if (VTypes0B[j - 1] > 0)
				{
					//   Character data type.
					Chk(DataImputationSpssDioInterface.spssSetValueChar(spssOutHandle, spssOutVariableHandles[j], S0B[j - 1]));
				}
				else
				{
				int m;
				m = MapDatasetToModel[j];
				// A value equal to ZenraraMissingValue is never written, so the SPSS file shows it as
				// system missing.
				if (m == -1)
				{
					//   Variable not in lav file
					if (X0B[j - 1] == ZenraraMissingValue)
					{
						
						//   Leave missing values as system missing
					}
					else
					{
						Chk(DataImputationSpssDioInterface.spssSetValueNumeric(spssOutHandle, spssOutVariableHandles[j], X0B[j - 1]));
					}
				}
				else
				{
					
					//   .imp file contains this variable with model data
					Chk(DataImputationSpssDioInterface.spssSetValueNumeric(spssOutHandle, spssOutVariableHandles[j], ValuesInModelB0[m - 1]));
				}
				}
			}
			
			//   Write bookkeeping variables
			int Ix;
			// Bookkeeping handles follow the data columns in the order WriteHeader appended the
			// names, so Ix advances only for the enabled flags.
			Ix = NVariables;
			if (bCaseNo)
			{
				Ix++;
				Chk(DataImputationSpssDioInterface.spssSetValueNumeric(spssOutHandle, spssOutVariableHandles[Ix], CaseNo));
			}
			if (bImputeNo)
			{
				Ix++;
				Chk(DataImputationSpssDioInterface.spssSetValueNumeric(spssOutHandle, spssOutVariableHandles[Ix], ImputeNo));
			}
			if (bCaseWt)
			{
				Ix++;
				Chk(DataImputationSpssDioInterface.spssSetValueNumeric(spssOutHandle, spssOutVariableHandles[Ix], CaseWeight));
			}
			
			Chk(DataImputationSpssDioInterface.spssCommitCaseRecord(spssOutHandle));
		}
		
		/// <summary>
		/// SPSS copy output uses the same per-case logic; only its header step differs.
		/// </summary>
		public void WriteDataRecordSpssCopy(int ImputeNo, int[] VTypes0B, double[] X0B, string[] S0B, int CaseNo, double[] ValuesInModelB0, int[] MapDatasetToModel, double ZenraraMissingValue)
		{
			WriteDataRecordSpssNew(ImputeNo, VTypes0B, X0B, S0B, CaseNo, ValuesInModelB0, MapDatasetToModel, ZenraraMissingValue);
		}
		
		/// <summary>
		/// Text version of WriteDataRecordSpssNew. Here j is 0-based, so the map is read at j + 1.
		/// Columns follow X0B's length rather than NVariables, and a missing value leaves an empty
		/// field between separators.
		/// </summary>
		public void WriteDataRecordText(int ImputeNo, int[] VTypes0B, double[] X0B, string[] S0B, int CaseNo, double[] ValuesInModelB0, int[] MapDatasetToModel, double ZenraraMissingValue)
		{
			
			int UB0 = X0B.GetUpperBound(0);
			int LB0 = 0;
			
			for (int j = LB0; j <= UB0; j++)
			{
				
				if (j != LB0)
				{
					theStreamWriter.Write(ListSeparator);
				}
				
				if (VTypes0B[j] > 0)
				{
					//   Character data type.
					theStreamWriter.Write(S0B[j]);
				}
				else
				{
					//   Numeric data
					int m;
					m = MapDatasetToModel[j + 1];
					if (m == -1)
					{
						//   Variable not in amod or a data column with no assocaited amod variable
						if (X0B[j] == ZenraraMissingValue)
						{
							
							//   Do nothing
						}
						else
						{
							theStreamWriter.Write(Microsoft.VisualBasic.Strings.Format(X0B[j], ""));
						}
					}
					else
					{
						
						//   Write value from model
						theStreamWriter.Write(Microsoft.VisualBasic.Strings.Format(ValuesInModelB0[m - 1], ""));
					}
				}
			}
			
			//   Variable book keeping variables
			if (bCaseNo)
			{
				// Each bookkeeping value carries its own leading separator, because the data loop
				// writes none after the last column.
				theStreamWriter.Write(ListSeparator + Microsoft.VisualBasic.Strings.Format(CaseNo, ""));
			}
			if (bImputeNo)
			{
				theStreamWriter.Write(ListSeparator + Microsoft.VisualBasic.Strings.Format(ImputeNo, ""));
			}
			if (bCaseWt)
			{
				theStreamWriter.Write(ListSeparator + Microsoft.VisualBasic.Strings.Format(CaseWeight, ""));
			}
			
			theStreamWriter.WriteLine();
		}
		
		/// <summary>
		/// Close errors are shown in a message box instead of propagating; this also runs when the
		/// finalizer calls Dispose.
		/// </summary>
		private void Dispose0()
		{
			try
			{
				CloseFileIfOpen();
			}
			catch (System.Exception e)
			{
				System.Windows.Forms.MessageBox.Show(e.Message);
			}
		}
		
    }
}
