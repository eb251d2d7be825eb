using System;
using System.Collections.Generic;

namespace Zenrara {
    [Serializable()]
    public class PDElementCollection : System.Collections.CollectionBase  // no access to internal .NET Collection
    {
        public void Add(PDElement pde)
        {
            List.Add(pde);
        }

        public void Remove(int Index)
        {
            if (Index > Count || Index < 1)
            {
                throw new System.IndexOutOfRangeException();
            }
            List.RemoveAt(Index - 1);
        }

        public PDElement this[int Index]
        {
            get
            {
                return (PDElement)(List[Index - 1]);
            }
        }

        /// <summary>Typed, so that foreach with var yields PDElement.</summary>
        public new IEnumerator<PDElement> GetEnumerator()
        {
            foreach (PDElement pde in List)
            {
                yield return pde;
            }
        }

        // Serializable on the Clipboard between programs: may need more work to serialize attached objects
        // too, esp. if this is a group, e.g. Latent Variable with an attached path diagram.
        // i.e. may need to add [NonSerialized()] to certain Properties, at least
        private static String ClipboardFileName()
        {
            // Use the Windows suggestion for how to store application temporary files:
            // the user's local Temp storage.
            return ClassLibrary1.GetPaths.ZenraraGlobalTemp() + "clipboard.dat";
        }

        private static void DeleteClipboardFile()
        {
            try
            {
                System.IO.File.Delete(ClipboardFileName());
            }
            catch (System.Exception)
            {
            }
        }

        // Ancillary function for enabling the paste buttons only when there is
        // a path diagram on the clipboard.
        public static bool PathDiagramIsOnClipboard()
        {
            return System.IO.File.Exists(ClipboardFileName());
        }

        public void DoSerialize()
        {
            DeleteClipboardFile();

            if (Count == 0)
            {
                return;
            }

            try
            {
                var fStream = new System.IO.FileStream(ClipboardFileName(), System.IO.FileMode.Create);
                try
                {
                    var bFormatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                    bFormatter.Serialize(fStream, this);
                }
                catch (System.Exception ex)
                {
                    ClassLibrary1.GEHandlerModule.ShowError(ex);
                    DeleteClipboardFile();
                }
                finally
                {
                    fStream.Close();
                }
            }
            catch (System.Exception ex)
            {
                ClassLibrary1.GEHandlerModule.ShowError(ex);
                DeleteClipboardFile();
            }
        }

        public static PDElementCollection DoDeserialize()
        {
            System.IO.FileStream fStream;
            try
            {
                fStream = new System.IO.FileStream(ClipboardFileName(), System.IO.FileMode.Open);
            }
            catch (System.IO.FileNotFoundException)
            {
                return null;
            }
            catch (System.UnauthorizedAccessException ex)
            {
                var s = ClassLibrary1.Rr.XrMacro("12012_The file %1 could not be accessed. (Zenrara must have write access to this file.)", ClipboardFileName());
                throw new System.Exception(s, ex);
            }
            catch (System.Exception)
            {
                return null;
            }

            PDElementCollection pdes = null;
            try
            {
                var bFormatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                pdes = (PDElementCollection)bFormatter.Deserialize(fStream);
            }

            catch (System.Exception)
            {
                return null;
            }
            finally
            {
                fStream.Close();
            }
            return pdes;
        }
    }
}
