/*
 * Grades how far the output files derived from the current amw file lag behind it, by reading
 * three timestamp strings saved in each output and comparing them with ADRAW.SNewDateTime1 to 3.
 * CheckFileDatesAndUpdateDirtyFlags derives each output's name, OutOfDatenessOfFile turns the
 * comparison into a code from 0 to 6, and GetFileStamps sends "amp" files to a header-line reader
 * and all others to a reader of quoted attributes. The codes are kept in static flags, and the
 * View Output button is enabled from the output file's flag.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    static class Dirty
    {
        /// <summary>
        /// Staleness codes: 0 when all three stamps match; 1, 2 or 3 when stamp 1, 2 or 3 is the
        /// highest mismatch, 3 also when the stamps cannot be read; 6 when the file is missing or
        /// unopenable or there is no amw file.
        /// </summary>
        public static int dirty_flag_amw;
        public static int dirty_flag_amo;
        public static int dirty_flag_amp;

        public static void InitializeDirtyFlags()
        {
            dirty_flag_amw = 0;
            // Copying the old stamps over the new ones first makes the check below compare the
            // outputs with the stamps held in the Old fields.
            ADRAW.SNewDateTime1 = ADRAW.SOldDateTime1;
            ADRAW.SNewDateTime2 = ADRAW.SOldDateTime2;
            ADRAW.SNewDateTime3 = ADRAW.SOldDateTime3;
            CheckFileDatesAndUpdateDirtyFlags();
        }

        public static void CheckFileDatesAndUpdateDirtyFlags()
        {
            // Both flags start at 6 and keep that value when there is no file name or it is not an
            // amw file; those early returns also leave the button state untouched.
            dirty_flag_amo = 6;
            dirty_flag_amp = 6;
            if (string.IsNullOrWhiteSpace(LD.CDbfile.TheAmwFileName))
                return;
            CPathDivide pd_work = new CPathDivide(LD.CDbfile.TheAmwFileName);
            if (!string.Equals(pd_work.Extension, "amw", StringComparison.OrdinalIgnoreCase))
                return;

            dirty_flag_amo = OutOfDatenessOfFile(Globe.TheFileNameWithNewExtension("ZenraraOutput"));
            dirty_flag_amp = OutOfDatenessOfFile(Globe.TheFileNameWithNewExtension("amp"));
            EnableOrDisableOutputButtons();
        }

        public static void EnableOrDisableOutputButtons()
        {
            // The output can be viewed only when its flag is 0 or 1, that is when stamps 2 and 3
            // both match.
            MODULE2.Enable_button(ADRAW.Cmd.ViewOutput, dirty_flag_amo <= 1);
        }


        private static int GetAmpFileStamps(string FileName, ref string FileStamp1, ref string FileStamp2, ref string FileStamp3)
        {
            // Returns 1 when the file is missing or cannot be opened, 2 when the three stamps are
            // not all found, and 0 when they are.
            if (!File.Exists(FileName))
                return 1;
            StreamReader sr;
            try
            {
                sr = new StreamReader(FileName, System.Text.Encoding.Default, true);
            }
            catch
            {
                return 1;
            }
            int ret_val = 2;
            try
            {
                if (!sr.EndOfStream)
                {
                    string record_string = sr.ReadLine();
                    record_string = sr.ReadLine();
                    if (string.Equals(record_string.Substring(0, 11), "$DateTime1=", StringComparison.OrdinalIgnoreCase))
                    {
                        FileStamp1 = record_string.Substring(11);
                        record_string = sr.ReadLine();
                        if (string.Equals(record_string.Substring(0, 11), "$DateTime2=", StringComparison.OrdinalIgnoreCase))
                        {
                            FileStamp2 = record_string.Substring(11);
                            record_string = sr.ReadLine();
                            if (string.Equals(record_string.Substring(0, 11), "$DateTime3=", StringComparison.OrdinalIgnoreCase))
                            {
                                FileStamp3 = record_string.Substring(11);
                                ret_val = 0;
                            }
                        }
                    }
                }
            }
            catch
            {
                ret_val = 2;
            }

            if (sr != null)
            {
                sr.Close();
                sr = null;
            }

            return ret_val;
        }


        private static string GetAttributeFromString(string S, string AttrName)
        {
            // IndexOf plus one gives a 1-based position, with 0 meaning not found. Example: S =
            // a="xy" and AttrName a: Astart is 1, then 4, the position of x; the closing quote is
            // at 1-based 6, and Substring(3, 2) returns xy. A missing attribute or closing quote
            // yields an empty string. Matching is case-sensitive, so the caller lowercases the
            // line first.
            int Astart = S.IndexOf(AttrName + "=\"")+ 1;
            switch(Astart)
            {
                case 0:
                {
                    return "";
                }
            }
            Astart = Astart + AttrName.Length + 2;
            int Afinish = S.IndexOf("\"", Astart) + 1;
            switch (Afinish)
            {
                case 0:
                    {
                        return "";
                    }
            }
            return S.Substring(Astart - 1, Afinish - Astart);
        }

        private static int GetZenraraOutputFileStamps(string FileName, ref string FileStamp1, ref string FileStamp2, ref string FileStamp3)
        {
            if (!File.Exists(FileName))
                return 1;
            StreamReader sr = null;
            try
            {
                sr = new StreamReader(FileName, System.Text.Encoding.Default, true);
            }
            catch (Exception)
            {
                return 1;
            }

            string record_string = null;
            
            while (true)
            {
                try
                {
                    // At end of file ReadLine returns null and ToLower throws, so the catch sets
                    // null and the loop ends; otherwise the loop stops at the first line carrying
                    // all three attributes.
                    record_string =  sr.ReadLine().ToLower();
                }
                catch (Exception)
                {
                    record_string = null;
                }

                if (string.Equals(record_string, null, StringComparison.OrdinalIgnoreCase))
                    break;
                FileStamp1 = GetAttributeFromString(record_string, "datetime1");
                if (!string.IsNullOrEmpty(FileStamp1))
                {
                    FileStamp2 = GetAttributeFromString(record_string, "datetime2");
                    if (!string.IsNullOrEmpty(FileStamp2))
                    {
                        FileStamp3 = GetAttributeFromString(record_string, "datetime3");
                        if (!string.IsNullOrEmpty(FileStamp3))
                        {
                            break;
                        }
                    }
                }
            }
            try
            {
                if (sr != null)
                {
                    sr.Close();
                    sr = null;
                }
            }
            catch (Exception)
            {
                System.Diagnostics.Trace.WriteLine("Error closing file in GetZenraraOutputFileStamps");
                return 2;
            }
            // A null line here means the end was reached without any line holding all three
            // stamps.
            if (string.Equals(record_string, null, StringComparison.OrdinalIgnoreCase))
            {
                System.Diagnostics.Trace.WriteLine("Time stamps not found in GetZenraraOutputFileStamps");
                return 2;
            }
            return 0;
        }


        private static int GetFileStamps(string FileName, ref string FileStamp1, ref string FileStamp2, ref string FileStamp3)
        {
            // The stamps are cleared first so a failed read leaves no earlier values in the
            // caller's variables.
            FileStamp1 = "";
            FileStamp2 = "";
            FileStamp3 = "";
            CPathDivide pd_work = new CPathDivide(FileName);
            int ret_val = string.Equals(pd_work.Extension, "amp", StringComparison.OrdinalIgnoreCase) 
                ? GetAmpFileStamps(FileName, ref FileStamp1, ref FileStamp2, ref FileStamp3) 
                : GetZenraraOutputFileStamps(FileName, ref FileStamp1, ref FileStamp2, ref FileStamp3); 
            return ret_val;

        }

        private static int OutOfDatenessOfFile(string FileName)
        {
            string FileStamp1 = "";
            string FileStamp2 = "";
            string FileStamp3 = "";
            int result = GetFileStamps(FileName, ref FileStamp1, ref FileStamp2, ref FileStamp3);
            // Reader code 1 becomes 6 and code 2 becomes 3; after that stamp 3 is checked first,
            // so it outranks stamps 2 and 1.
            switch (result)
            {
                case 1:
                    {
                        return 6;
                    }

                case 2:
                    {
                        return 3;
                    }
            }
            if (!string.Equals(FileStamp3, ADRAW.SNewDateTime3, StringComparison.OrdinalIgnoreCase))
            {
                return 3;
            }
            if (!string.Equals(FileStamp2 , ADRAW.SNewDateTime2, StringComparison.OrdinalIgnoreCase))
            {
                return 2;
            }
            if (!string.Equals(FileStamp1, ADRAW.SNewDateTime1, StringComparison.OrdinalIgnoreCase))
            {
                return 1;
            }
            return 0;
        }
    }
}
