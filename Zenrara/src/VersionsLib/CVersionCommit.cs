/*
 * Records the working model as a new version inside its zip archive. For an existing archive, the
 * new ID is the highest ID from global.txt plus one, and the current ID becomes its parent;
 * otherwise the archive is created with ID 1 and parent 0. WriteCurrentModel stores the model as
 * "new_parent.txt" and the trimmed message as "new.txt", then writes the new ID to global.txt.
 */
using Zenrara;
using System;
using System.IO;
using System.IO.Compression;

namespace VersionsLib
{
    internal class CVersionCommit
    {
        internal void CommitTheWorkingModel(string commitMessage)
        {
            CommitTheWorkingModel_zip(commitMessage);
        }

        private void WriteCurrentModel(ZipArchive zip, string sNewID, string sParentID, string theAmwFilePath, string commitMessageLong)
        {
            zip.CreateEntryFromFile(theAmwFilePath, sNewID + "_" + sParentID + ".txt");
            WriteCommitMessageLong(zip, sNewID + ".txt", commitMessageLong);
            ZipArchiveEntry globalEntry;
            // ID 1 is what a freshly created archive gets; it has no global.txt yet and entries
            // can't be looked up in Create mode, so the entry is created here, while other IDs
            // reuse the existing entry.
            if (sNewID == "1")
            {
                globalEntry = zip.CreateEntry(CSuperCommit.GLOBALTXT);
            }
            else
            {
                globalEntry = zip.GetEntry(CSuperCommit.GLOBALTXT);
            }
            using (Stream stream = globalEntry.Open())
            using (StreamWriter writer = new StreamWriter(stream))
            {
                // The new version becomes both the current version on the first line and the
                // highest ID on the second.
                writer.WriteLine(sNewID);
                writer.WriteLine(sNewID);
            }
        }

        internal void CommitTheWorkingModel_zip(string commitMessageLong)
        {
            string theAmwFilePath = CVersionsPlugin.WorkingFilePath;
            string theAmws = CVersionsPlugin.ConvertToZipPath(theAmwFilePath);
            if (File.Exists(theAmws))
            {
                using (ZipArchive zip = ZipFile.Open(theAmws, ZipArchiveMode.Update))
                {
                    (string sCurrentID, string sHighestID) tupleIDs;

                    ZipArchiveEntry globalEntry = zip.GetEntry(CSuperCommit.GLOBALTXT);
                    using (Stream stream = globalEntry.Open())
                    using (StreamReader reader = new StreamReader(stream))
                    {
                        tupleIDs.sCurrentID = reader.ReadLine(); 
                        tupleIDs.sHighestID = reader.ReadLine(); 
                    }
                    // Example: global.txt holding 3 then 5 gives new ID 6, stored as "6_3.txt",
                    // because the parent is the current version, not the highest.
                    int highestId = Convert.ToInt32(tupleIDs.sHighestID);
                    int newHighest = highestId+1;
                    string newID = newHighest.ToString();
                    WriteCurrentModel(zip, newID, tupleIDs.sCurrentID, theAmwFilePath, commitMessageLong);
                }
            }
            else
            {
                using (ZipArchive zip = ZipFile.Open(theAmws, ZipArchiveMode.Create))
                {
                    // Parent 0 makes the first version a root, which CSuperCommit treats as having
                    // no parent.
                    WriteCurrentModel(zip, "1", "0", theAmwFilePath, commitMessageLong);
                }
            }
        }

        private void WriteCommitMessageLong(ZipArchive zip, string entryName, string commitMessageLong)
        {
            ZipArchiveEntry shortMessageEntry = zip.CreateEntry(entryName, CompressionLevel.Optimal);
            using (Stream stream = shortMessageEntry.Open())
            using (StreamWriter writer = new StreamWriter(stream))
            {
                writer.Write(commitMessageLong.Trim());
            }
        }

    }
}
