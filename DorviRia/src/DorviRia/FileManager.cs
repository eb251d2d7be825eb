/*
 * Constructing a FileManager opens its form modally, so the constructor returns only after the
 * dialog closes.
 */
using System;

namespace DorviRia
{
    public class FileManager : MarshalByRefObject
    {
        private readonly Formclass_frmFileManager frmFileManager;

        public FileManager()
        {
            frmFileManager = new Formclass_frmFileManager();

            frmFileManager.ShowDialog();
        }
    }

}
