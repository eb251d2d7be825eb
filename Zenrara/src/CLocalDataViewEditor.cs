/*
 * Keeps one shared data view editor form in a static field and points it at the data source of a
 * graphics group. OpenDataViewEditorWithoutShow creates the form when it is missing or disposed,
 * and passes it a group number. If the form returns a nonzero flag, the form is closed and
 * dropped. Otherwise the raw data file is reopened only when the form's view differs from the
 * group's connection, file or table. SetGroupNumber and ShowDataViewEditor first go through
 * CreateDataViewEditorFormIfNeeded, so callers never build the form themselves.
 * DbFileRelated.DbfileBeforeShow closes the form and sets the field to null, which forces the next
 * caller to re-create it.
 */
using ClassLibrary1;

using DataViewEditor;
using System;
using System.Windows.Forms;


namespace Zenrara
{
    class CLocalDataViewEditor
    {
        /// <summary>
        /// Null means there is no form. It can also be set to null from outside this class, so
        /// every entry point re-checks it through TheDataViewEditorFormNeedsCreating.
        /// </summary>
        public static Form1 theDataViewEditorForm;
        static LD.CDbci dbci;
        static int localGroupNumber;

        /// <summary>
        /// Requires the form to exist, because nothing is created here.
        /// </summary>
        public static CDataView GetDataView()
        {
            return theDataViewEditorForm.GetDataView();
        }

        public static void SetGroupNumber(int groupNumber)
        {
            CreateDataViewEditorFormIfNeeded(groupNumber);
            // The field can still be null after the creation attempt, because
            // OpenDataViewEditorWithoutShow drops the form when the form's SetGroupNumber returns
            // a nonzero flag.
            if (theDataViewEditorForm != null)
                theDataViewEditorForm.SetGroupNumber(groupNumber);

        }

        public static int OpenDataViewEditorWithoutShow(int groupNumber)
        {

            localGroupNumber = groupNumber;

            LD.CAg G = CPublicVariables.dbGraphics.ag[groupNumber];

            if (TheDataViewEditorFormNeedsCreating())
            {
                theDataViewEditorForm = new DataViewEditor.Form1();

                theDataViewEditorForm.InitializeDataViewForm();
                theDataViewEditorForm.InitializeDataView(CPublicVariables.dbGraphics);


            }

            // A nonzero flag closes and discards the form, and the caller receives that same flag.
            // Zero continues on to the data source check below.
            int flag = theDataViewEditorForm.SetGroupNumber(ADRAW.gCurrentGroup);
            if (flag != 0)
            {
                {
                    // An exception from Close is swallowed. In that case the null assignment is
                    // skipped and the field keeps the old form.
                    try
                    {
                        theDataViewEditorForm.Close();
                        theDataViewEditorForm = null;
                    }
                    catch 
                    { }
                }
                return flag;
            }
            dbci = G.Dbci;
            // The file is reloaded only when there is no view, or when the connection, file name
            // or table differs, ignoring case. Reopening the same source keeps the current view
            // and its edits.
            if (theDataViewEditorForm.GetDataView() == null || !string.Equals(theDataViewEditorForm.GetDataViewConnectionString(), dbci.Connect, StringComparison.OrdinalIgnoreCase) || !string.Equals(theDataViewEditorForm.GetDataViewFileName(), dbci.FileName, StringComparison.OrdinalIgnoreCase) || !string.Equals(theDataViewEditorForm.GetDataViewTableName(), dbci.TableName, StringComparison.OrdinalIgnoreCase))
            {

                theDataViewEditorForm.PublicOpenSpecifiedRawDataFile(dbci.Connect, dbci.FileName, dbci.TableName);
            }
            return flag;
        }
        public static void ShowDataViewEditor(int groupNumber, string variableName)
        {
            CreateDataViewEditorFormIfNeeded(groupNumber);
            if (theDataViewEditorForm == null) return;
            theDataViewEditorForm.CopyObjectToWindow();
            theDataViewEditorForm.SelectDatasetVariable(variableName);
            MODULE1.Show_wf_over_mainform(theDataViewEditorForm);
        }

        /// <summary>
        /// This is useful in case the specified data view editor form was closed and disposed previously, so it needs to be re-created.
        /// </summary>
        public static bool TheDataViewEditorFormNeedsCreating()
        {

            // A DisposedCreatedOrVisible value of 0 counts the same as a null field.
            return theDataViewEditorForm == null || theDataViewEditorForm.DisposedCreatedOrVisible == 0;
        }

        public static void CreateDataViewEditorFormIfNeeded(int groupNumber)
        {
            LD.CAg G = CPublicVariables.dbGraphics.ag[groupNumber];

            string filename = Su.GetDataViewFileName(G.Dbci.FileName, G.Dbci.TableName, G.Dbci.Connect);


            CDataView dataView = CDataView.DoDeserialize(filename);
            if (TheDataViewEditorFormNeedsCreating())
            {
                // Creating the form here also sets its group and loads that group's data file.
                OpenDataViewEditorWithoutShow(groupNumber);
            }

        }




    }
}
