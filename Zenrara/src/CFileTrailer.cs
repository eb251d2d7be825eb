/*
 * Appends blocks to the end of an existing file, each followed by an 18-byte trailer: the
 * application ID (4 bytes), the block's 1-based start position (8 bytes) and a six-character
 * marker. OpenBlockForWrite positions at the end; once the caller has written the block,
 * WriteTrailerAndClose on the same instance adds the trailer. OpenBlockForRead walks the trailers
 * backwards until one has the wanted ID. It returns a file number positioned at that block, or 0.
 */
using System;
using Microsoft.VisualBasic;

namespace Zenrara
{
	internal class CFileTrailer
	{
		private const string MAGIC_COMMENT = "!@!";
		private int ID;
		public long BlockStart;
		private const string MagicString = MAGIC_COMMENT + MAGIC_COMMENT;

		public int OpenBlockForWrite(string FileName, int ApplicationID)
		{
			int RetVal = default;
			try
			{
				ID = ApplicationID;
				RetVal = FileSystem.FreeFile();
				FileSystem.FileOpen(RetVal, FileName, OpenMode.Binary);
			}
			catch
			{
				return 0;
			}

			try
			{
				long FileLength = FileSystem.LOF(RetVal);
				BlockStart = FileLength + 1L;
				FileSystem.Seek(RetVal, BlockStart); // One more than file length to get to first byte not part of this file
				return RetVal;
			}
			catch
			{
				FileSystem.FileClose(new int[] { RetVal });
				return 0;
			}
		}

		public void WriteTrailerAndClose(int FileNumber)
		{
			FileSystem.FilePut(FileNumber, ID);
			FileSystem.FilePut(FileNumber, BlockStart);
			FileSystem.FilePut(FileNumber, MagicString, -1L, false);
			FileSystem.FileClose(new int[] { FileNumber });
		}

		public int OpenBlockForRead(string FileName, int ApplicationID)
		{
			int ReturnThis;
			string Mstr = null;
			try
			{
				ReturnThis = FileSystem.FreeFile();
				FileSystem.FileOpen(ReturnThis, FileName, OpenMode.Binary);
			}
			catch // This can't happen, we're here because we just found it
			{
				return 0;
			}

			try
			{
				long FileLength = 0L;
				int TestID = 0;
				long TestStart = 0L;

				FileLength = FileSystem.LOF(ReturnThis);
				// Example: original 100 bytes, block at 101–150, trailer at 151–168, length 168,
				// so the first test is at 151. A non-matching ID moves to 101 − 18 = 83, the
				// trailer ending at byte 100.
				TestStart = FileLength + 1L - TrailerLength();

				while (true)
				{
					if (TestStart < 1L)
						break;
					FileSystem.FileGet(ReturnThis, ref TestID, TestStart);
					FileSystem.FileGet(ReturnThis, ref BlockStart, -1L);
					// FileGet fills a string to its current length, so this presets it to read
					// exactly six characters.
					Mstr = new string('A', MagicString.Length);
					FileSystem.FileGet(ReturnThis, ref Mstr, -1L, false);
					if (!string.Equals(Mstr, MagicString, StringComparison.OrdinalIgnoreCase))
						break;
					if (TestID == ApplicationID)
					{
						FileSystem.Seek(ReturnThis, BlockStart); // Block
						return ReturnThis;
					}
					else
					{
						TestStart = BlockStart - TrailerLength();
					}
				}
			}
			catch
			{
				// Unrecognised trailer means file empty, we're here because it exists
			}

			FileSystem.FileClose(new int[] { ReturnThis });
			return 0;
		}

		private int TrailerLength()
		{
			return 12 + MagicString.Length;
		}
	}
}
