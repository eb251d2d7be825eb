using System;
namespace PZenraraOutputComparer
{
	internal class CPathDivide
	{
		private string mFullPath;

		private string mDirectory;

		private string mNameOnly;

		private string mExtension;

		/// <summary>
		/// The properties stay null until Init runs.
		/// </summary>
		public void Init(string xFullpath)
		{
			string tREST = null;
			int I = 0;
			mFullPath = xFullpath;
			I = checked((xFullpath.LastIndexOf("\\") + 1));
			if (I == 0)
			{
				//No path delimiters found.
				mDirectory = "";
				tREST = xFullpath;
			}
			else
			{
				mDirectory = xFullpath.Substring(0, checked((I - 1)));
				tREST = xFullpath.Substring(I);
			}

			//Split the filename into NAMEONLY and EXTENSION:
			I = checked((tREST.LastIndexOf(".") + 1));
			// The last dot wins, so "a.b.c" gives name "a.b", extension "c".
			if (I == 0)
			{
				//There is no "." delimiter -- therefore, no filename extension.
				mNameOnly = tREST;
				mExtension = "";
			}
			else if (I == tREST.Length)
			{
				//The "." is the last char of the string, and therefore no extension exists.
				mNameOnly = tREST.Substring(0, checked((I - 1)));
				mExtension = "";
			}
			else
			{
				//There is a filename extension info.
				mNameOnly = tREST.Substring(0, checked((I - 1)));
				mExtension = tREST.Substring(I);
			}
		}

		public string Directory
		{
			get
			{
				return mDirectory;
			}
		}

		public string NameOnly
		{
			get
			{
				return mNameOnly;
			}
		}

		public string Extension
		{
			get
			{
				return mExtension;
			}
		}

		public string FullPath
		{
			get
			{
				return mFullPath;
			}
		}

		public string NamePlusExtension
		{
			get
			{
				return mNameOnly + "." + mExtension;
			}
		}

		public CPathDivide()
		{
		}
	}
}
