/*
 * Shows the versions stored in the working model's zip archive as a family tree and as a timeline
 * list, and lets the user reopen or re-describe one. Populate opens the archive in Update mode and
 * keeps it open until Window_Closing disposes it, because each CSuperCommit reads its entry's
 * messages lazily through that archive. Selecting a version in either view loads its full message
 * into the text box. Double-click or Enter copies that version over the working file, opens it,
 * and records its ID as current in global.txt. Edited messages are written back when the text box
 * loses focus or the window closes.
 */
using Zenrara;
using ClassLibrary1;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace VersionsLib
{
    /// <summary>
    /// Interaction logic for ZenraraVersionsWindow.xaml
    /// </summary>
    public partial class ZenraraVersionsWindow : Window
    {
        CContextHelper theContextHelper;
        /// <summary>
        /// Null when the model has no version archive; otherwise open from Populate until
        /// Window_Closing.
        /// </summary>
        internal ZipArchive theZipArchive;
        /// <summary>
        /// First line of global.txt as read by Populate; GetCurrentSuperCommit converts it to a
        /// list position.
        /// </summary>
        private string sCurrentID;
        private int HighestID;
        private ZipArchiveEntry globalEntry;

        public ZenraraVersionsWindow()
        {
            InitializeComponent();
            theZipArchive = null;
            DataContext = this;

            // Make all SuperCommits with static reference for CSuperCommit class
            CVersionsPlugin.AllSuperCommits = new ObservableCollection<CSuperCommit>();

            // The ListViewTimeLine is populated from CVersionsPlugin.AllSuperCommits. AllSuperCommits is populated in Populate()
            ListViewTimeLine.ItemsSource = CVersionsPlugin.AllSuperCommits;

            Populate(); 

            // No archive or no version entries: the view switch is hidden and the message box
            // shows a read-only notice instead.
            if (CVersionsPlugin.AllSuperCommits.Count == 0)
            {
                TheUniformGrid.Visibility = Visibility.Hidden; // Radio Buttons
                TextCommitMessage.Text = Rr.Xr("12207_There is no history of previous versions of this model.");
                TextCommitMessage.IsReadOnly = true;
            }
            else
            {
                // A null result falls back to the first version inside SetSelectedSuperCommit.
                SetSelectedSuperCommit(GetCurrentSuperCommit());

                // Checking this radio runs RadioFamily_Checked, which uses selectedSuperCommit, so
                // it must follow the selection above.
                RadioFamilyTree.IsChecked = true;
            }
        }

        ObservableCollection<CSuperCommit> NamedVersionList { get; set; }
        ObservableCollection<CSuperCommit> ThisModelList { get; set; }

        /// <summary>
        /// Treats the 1-based ID as a position in AllSuperCommits: "3" gives element 2. An ID of 0
        /// or a null string passes the bounds test but indexes -1 and throws; that throw, and a
        /// non-numeric ID, are caught and yield null.
        /// </summary>
        internal CSuperCommit GetCurrentSuperCommit()
        {
            try
            {
                int indexOfCurr = Convert.ToInt32(sCurrentID);
                if (
                    indexOfCurr < 0 || 
                    indexOfCurr > CVersionsPlugin.AllSuperCommits.Count
                )
                {
                    return null;
                }
                return CVersionsPlugin.AllSuperCommits[indexOfCurr - 1];
            }
            catch (Exception)
            {
                return null;
            }

        }

        /// <summary>
        /// Returns the current ID then the highest ID; a missing line comes back null.
        /// </summary>
        public static (string sCurrentID, string sHighestID) ReadGlobalTxt(ZipArchive zip)
        {
            ZipArchiveEntry globalEntry = zip.GetEntry(CSuperCommit.GLOBALTXT);
            string sCurrentID1;
            string sHighestID1;
            using (Stream stream = globalEntry.Open())
            using (StreamReader reader = new StreamReader(stream))
            {
                sCurrentID1 = reader.ReadLine();
                sHighestID1 = reader.ReadLine();
            }
            return (sCurrentID1, sHighestID1);
        }

        /// <summary>
        /// Creates global.txt if absent and writes the current ID then the highest ID, the order
        /// ReadGlobalTxt expects.
        /// </summary>
        public static void WriteGlobalTxt(string sCurrentID, string sHighestID, ZipArchive zip)
        {
            ZipArchiveEntry entry = zip.GetEntry(CSuperCommit.GLOBALTXT);
            if (entry == null)
            {
                entry = zip.CreateEntry(CSuperCommit.GLOBALTXT);
            }
            using (Stream stream = entry.Open())
            using (StreamWriter writer = new StreamWriter(stream))
            {
                writer.WriteLine(sCurrentID);
                writer.WriteLine(sHighestID);
            }
        }

        /// <summary>
        /// An empty string keeps the stored value: with "2" and "5" stored, ("4", "") writes "4"
        /// and "5".
        /// </summary>
        private static void UpdateGlobalTxt(string sNewCurrentID, string snewHighestID, ZipArchive zip)
        {
            (string sCurrentID, string sHighestID) tupleOfIDs = ReadGlobalTxt(zip);
            string s1 = tupleOfIDs.sCurrentID;
            string s2 = tupleOfIDs.sHighestID;
            if (sNewCurrentID != "")
            {
                s1 = sNewCurrentID;
            }
            if (snewHighestID != "")
            {
                s2 = snewHighestID;
            }
            WriteGlobalTxt(s1, s2, zip);
            Console.WriteLine("here");
        }

        /// <summary>
        /// Static, so it reaches the window through CVersionsPlugin. The entry's bytes replace the
        /// working file, and that file stream closes before Pd.FileOpen opens it; the ID is then
        /// written to global.txt of the archive holding the entry.
        /// </summary>
        internal static void OpenSelectedAmwFile0(CSuperCommit aSuperCommit)
        {
            CVersionsPlugin.theZenraraVersionsWindow.SetCurrentSuperCommit(aSuperCommit);
            using (var stream = aSuperCommit.TheEntry.Open())
            using (var reader = new StreamReader(stream))
            {
                using (var fileStream = new FileStream(CVersionsPlugin.WorkingFilePath, FileMode.Create))
                {
                    stream.CopyTo(fileStream);
                }
            }

            Pd.FileOpen(CVersionsPlugin.WorkingFilePath);

            // Set current # to this model
            UpdateGlobalTxt(
              aSuperCommit.stringIndexOfMe,
              "",
              aSuperCommit.TheEntry.Archive);
        }

        /// <summary>
        /// Maps each version entry to its wrapper; filled in Populate.
        /// </summary>
        internal Dictionary<ZipArchiveEntry, CSuperCommit> theDictionary = null;
        /// <summary>
        /// The version whose message is shown and which each view selects when it is shown.
        /// </summary>
        internal CSuperCommit selectedSuperCommit = null;
        /// <summary>
        /// The version last loaded into the working file; drawn bold in both views.
        /// </summary>
        internal CSuperCommit currentSuperCommit = null;

        internal void Populate()
        {
            string theAmwFilePath = CVersionsPlugin.WorkingFilePath;
            string theAmws = CVersionsPlugin.ConvertToZipPath(theAmwFilePath);
            // Without an archive nothing is loaded and theZipArchive stays null.
            if (!File.Exists(theAmws))
            {
                return;
            }
            theDictionary = new Dictionary<ZipArchiveEntry, CSuperCommit>();

            // Not disposed here: the archive must stay open while the window shows entry contents,
            // and Window_Closing disposes it.
            theZipArchive = ZipFile.Open(theAmws, ZipArchiveMode.Update);
            {

                globalEntry = theZipArchive.GetEntry(CSuperCommit.GLOBALTXT);
                using (Stream stream = globalEntry.Open())
                using (StreamReader reader = new StreamReader(stream))
                {
                    // Only the current ID is needed here; the highest ID on the second line is not
                    // read.
                    sCurrentID = reader.ReadLine();
                }

                TreeFamily.Items.Clear();
                var entries = theZipArchive.Entries;
                foreach (ZipArchiveEntry entry in entries)
                {
                    // Version entries are named "id_parent.txt"; global.txt and the "id.txt"
                    // message entries have no underscore and are skipped.
                    if (entry.Name.Contains('_')) // The global.txt is not included.
                    {
                        // The constructor finds the parent at position parent-1 of
                        // AllSuperCommits, so a parent's entry must come before its children in
                        // archive order.
                        CSuperCommit aSuperCommit = new CSuperCommit(entry);
                        // Ends as the ID of the last version entry enumerated.
                        HighestID = aSuperCommit.GetIndexOfMe();
                        theDictionary.Add(entry, aSuperCommit);
                        CVersionsPlugin.AllSuperCommits.Add(aSuperCommit);
                    }
                }
                // TVI =>Tree View Item
                foreach (CSuperCommit aSuperCommit in CVersionsPlugin.AllSuperCommits)
                {
                    var aZipEntry = aSuperCommit.TheEntry;
                    TreeViewItem TVI = new TreeViewItem();
                    TVI.Header = aSuperCommit.ShortMessage;
                    TVI.Tag = aSuperCommit;
                    TVI.IsExpanded = true;
                    TreeFamily.Items.Add(TVI);
                    aSuperCommit.TheTreeViewItem = TVI;
                }
                // Each child then moves under its parent. Insert(0) puts later children first:
                // children 2 and 3 of version 1 are shown as 3 above 2.
                foreach (CSuperCommit aSuperCommit in CVersionsPlugin.AllSuperCommits)
                {
                    CSuperCommit theParent = aSuperCommit.TheParent;
                    if (theParent != null)
                    {
                        var TVI = aSuperCommit.TheTreeViewItem;
                        var Treepar = theParent.TheTreeViewItem;
                        TreeFamily.Items.Remove(TVI);
                        Treepar.Items.Insert(0, TVI);
                    }
                }
                foreach (CSuperCommit aSuperCommit in CVersionsPlugin.AllSuperCommits)
                {
                    // Compares ID strings as read, without converting to numbers.
                    if (aSuperCommit.stringIndexOfMe == sCurrentID)
                    {
                        SetCurrentSuperCommit(aSuperCommit);
                        break;
                    }
                }
                MakeBoldTheCurrentModel_InFamilyTree();
            }
        }

        /// <summary>
        /// Setting a width to NaN auto-sizes the column; a column already at NaN is first pinned to
        /// its actual width so the NaN assignment is a change and the column is measured again.
        /// </summary>
        private void FitListViewColumns(ListView aListView)
        {
            GridView theView = aListView.View as GridView;
            if (aListView.View is GridView gridView)
            {
                foreach (GridViewColumn column in gridView.Columns)
                {
                    if (double.IsNaN(column.Width))
                    {
                        column.Width = column.ActualWidth;
                    }
                    column.Width = double.NaN;
                }
            }
        }

        private void ListViewTimeLine_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            TimeLineOpenSelectedVersion();
            // Marked handled so the double-click goes no further once the version is opened.
            e.Handled = true;
        }
        private void ListViewTimeLine_PreviewKeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
            {
                TimeLineOpenSelectedVersion();
                e.Handled = true;
            }
        }

        /// <summary>
        /// Opening updates currentSuperCommit first, so the bold refresh in both views reflects the
        /// new current version.
        /// </summary>
        private void TimeLineOpenSelectedVersion()
        {
            OpenSelectedAmwFile_TimeLine();
            UpdateFontInListViews();
            MakeBoldTheCurrentModel_InFamilyTree();
        }

        private void ListViewTimeLine_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Multiple or empty selection leaves the shown message unchanged.
            if (ListViewTimeLine.SelectedItems.Count != 1)
            {
                return;
            }
            CSuperCommit selection = (CSuperCommit)ListViewTimeLine.SelectedItem;
            SetSelectedSuperCommit(selection);
        }

        /// <summary>
        /// Only the current version is ultra-bold; every other tree item is reset to normal weight.
        /// </summary>
        private void MakeBoldTheCurrentModel_InFamilyTree()
        {
            foreach (var aSuperCommit in CVersionsPlugin.AllSuperCommits)
            {
                var aZipEntry = aSuperCommit.TheEntry;
                TreeViewItem TVI = aSuperCommit.TheTreeViewItem;
                if (aSuperCommit == currentSuperCommit)
                {
                    TVI.FontWeight = FontWeights.UltraBold;
                }
                else
                {
                    TVI.FontWeight = FontWeights.Normal;
                }
            }
        }

        private void OpenAmwFileSelectedIn_FamilyTree()
        {
            TreeViewItem treeItem = (TreeViewItem)TreeFamily.SelectedItem;
            if (treeItem != null)
            {
                CSuperCommit aSuperCommit = (CSuperCommit)treeItem.Tag;
                OpenSelectedAmwFile0(aSuperCommit);
            }
        }

        private void OpenSelectedAmwFile_TimeLine()
        {
            if (ListViewTimeLine.SelectedItems.Count == 1)
            {
                CSuperCommit aSuperCommit = (CSuperCommit)ListViewTimeLine.SelectedItem;
                OpenSelectedAmwFile0(aSuperCommit);
            }
        }

        /// <summary>
        /// Needs selectedSuperCommit and its tree item to be set, which the constructor does before
        /// checking this radio.
        /// </summary>
        private void RadioFamily_Checked(object sender, RoutedEventArgs e)
        {
            TreeFamily.Visibility = Visibility.Visible;
            ListViewTimeLine.Visibility = Visibility.Hidden;
            selectedSuperCommit.TheTreeViewItem.IsSelected = true;
            selectedSuperCommit.TheTreeViewItem.Focus();
        }

        private void RadioTimeLine_Checked(object sender, RoutedEventArgs e)
        {
            // Refreshes the bold bindings before the list becomes visible.
            UpdateFontInListViews();
            ListViewTimeLine.Visibility = Visibility.Visible;
            TreeFamily.Visibility = Visibility.Hidden;
            ListViewTimeLine.SelectedItem = selectedSuperCommit;
            ListViewTimeLine.Focus();
        }

        /// <summary>
        /// Null selects the first version, so AllSuperCommits must hold at least one item or the
        /// index throws.
        /// </summary>
        private void SetSelectedSuperCommit(CSuperCommit aSuperCommit)
        {
            if (aSuperCommit == null)
            {
                selectedSuperCommit = CVersionsPlugin.AllSuperCommits[0];
            }
            else
            {
                selectedSuperCommit = aSuperCommit;
            }
            SetTextCommitMessage(selectedSuperCommit.LongMessage);
        }

        /// <summary>
        /// Switching undo off and on clears the undo history, so the loaded text can't be undone
        /// into another version's message. Setting Text raises TextChanged, which marks the text
        /// dirty, so the flag is cleared afterwards.
        /// </summary>
        public void SetTextCommitMessage(string s)
        {
            TextCommitMessage.Text = s;
            TextCommitMessage.IsUndoEnabled = false;
            TextCommitMessage.IsUndoEnabled = true;
            IsTextCommitMessageDirty = false;
        }

        private void SetCurrentSuperCommit(CSuperCommit aSuperCommit)
        {
            currentSuperCommit = aSuperCommit;
        }

        private void TreeFamilyTree_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            TreeFamilyOpenSelectedVersion();
            e.Handled = true;
        }

        private void TreeFamily_PreviewKeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
            {
                TreeFamilyOpenSelectedVersion();
                e.Handled = true;
            }
        }

        private void TreeFamilyOpenSelectedVersion()
        {
            OpenAmwFileSelectedIn_FamilyTree();
            MakeBoldTheCurrentModel_InFamilyTree();
            UpdateFontInListViews(); // Updates ListViewTimeLine
        }

        /// <summary>
        /// The tree's selection can become null, for example when its items are cleared; then a
        /// message is shown and nothing is selected.
        /// </summary>
        private void TreeCommits_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            TreeViewItem treeItem = (TreeViewItem)TreeFamily.SelectedItem;
            if (treeItem == null)
            {
                MessageBox.Show("No version is selected");
                return;
            }
            CSuperCommit aSuperCommit = (CSuperCommit)treeItem.Tag;
            SetSelectedSuperCommit(aSuperCommit);
        }

        /// <summary>
        /// The IsBold setter ignores its value and only raises PropertyChanged, so each binding
        /// re-reads the getter, which compares with currentSuperCommit.
        /// </summary>
        private void UpdateFontInListViews()
        {
            foreach (CSuperCommit aSuperCommit in CVersionsPlugin.AllSuperCommits)
            {
                aSuperCommit.IsBold = true;  // Forces IsBold() property to update
            }
        }

        private void ListViewTimeLine_GotFocus(object sender, RoutedEventArgs e)
        {   // Done after gaining focus so objects are fully built
            FitListViewColumns(ListViewTimeLine);
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Edits are saved before the archive is disposed, since disposing it writes the
            // Update-mode changes to the file.
            if (theZipArchive != null)
            {
                RewriteCommitMessageLongIfDirty();
                theZipArchive.Dispose();
                theZipArchive = null;
            }
        }
        private void TextCommitMessage_TextChanged(object sender, TextChangedEventArgs e)
        {
            IsTextCommitMessageDirty = true;
        }

        bool IsTextCommitMessageDirty = false;

        /// <summary>
        /// Expects an entry named entryName; GetEntry returns null otherwise and the Delete call
        /// throws. Deleting and recreating the entry leaves only the new, trimmed text in it.
        /// </summary>
        private void RewriteCommitMessageLong(ZipArchive zip, string entryName, string commitMessageLong)
        {
            ZipArchiveEntry CMentry = zip.GetEntry(entryName);
            CMentry.Delete();
            CMentry = zip.CreateEntry(entryName, CompressionLevel.Optimal);
            using (Stream stream = CMentry.Open())
            using (StreamWriter writer = new StreamWriter(stream))
            {
                writer.Write(commitMessageLong.Trim());
            }
        }

        private void RewriteCommitMessageLongIfDirty()
        {
            // The target is the item selected in whichever view is checked; if none is selected,
            // the flag stays set and the text is not saved yet.
            if (IsTextCommitMessageDirty)
            {
                CSuperCommit theSuperCommit=null;
                if (RadioFamilyTree.IsChecked.Value)
                {
                    TreeViewItem treeItem = (TreeViewItem)TreeFamily.SelectedItem;
                    if (treeItem != null)
                    {
                        theSuperCommit = (CSuperCommit)treeItem.Tag;
                    }
                }
                if (RadioTimeLine.IsChecked.Value)
                {
                    theSuperCommit = (CSuperCommit)ListViewTimeLine.SelectedItem;
                }
                if (theSuperCommit != null)
                {
                    // The message lives in "id.txt", so version 6's message goes to "6.txt".
                    RewriteCommitMessageLong(theZipArchive,theSuperCommit.stringIndexOfMe + ".txt", TextCommitMessage.Text);
                    // The value is ignored; assigning it raises PropertyChanged so the timeline
                    // re-reads the first line of the new text.
                    theSuperCommit.ShortMessage = "";
                    IsTextCommitMessageDirty = false;
                }
            }
        }

        /// <summary>
        /// Saves as soon as the text box loses focus, so switching versions doesn't lose edits.
        /// </summary>
        private void TextCommitMessage_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            Console.WriteLine("istexLost focus");
            RewriteCommitMessageLongIfDirty();
        }

        private void Translate()
        {
            // The title is looked up before Rr.Init runs; the other labels are looked up after it.
            Title = Rr.Xr("12195_Version History");
            Rr.Init("VersionHistory");
            RadioFamilyTree.Content = Rr.Xr("3277_Family treexxxx");
            RadioTimeLine.Content = Rr.Xr("3278_Timelinexxxx");
            ColumnDay.Header = Rr.Xr("12204_Dayxxxx");
            ColumnTime.Header = Rr.Xr("12205_Timexxxx");
            ColumnDescription.Header = Rr.Xr("");
        }

        /// <summary>
        /// Sets up F1 help: the helper is parented to the current process's main window and loads
        /// the context IDs for "ZenraraReference".
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            Translate();
            theContextHelper = new CContextHelper();

            theContextHelper.SetParentWindow(
                Process.GetCurrentProcess().MainWindowHandle.ToInt32(), 
                null);
            theContextHelper.GetContextIDs("ZenraraReference");
        }
        /// <summary>
        /// Only a control under the mouse with a non-empty Tag qualifies; the Tag text is passed to
        /// HelpHelper, and its result says whether help was shown.
        /// </summary>
        private bool ShowHelpIfPresent(Control c)
        {
            if ((c != null) && c.IsMouseOver)
            { 
                if (c.Tag != null && !string.IsNullOrEmpty(c.Tag.ToString()))
                {
                    return HelpHelper.ShowByFileNameOrContextID(c.Tag.ToString());
                }
            }
            return false;
        }

        /// <summary>
        /// On F1 the controls are tried in a fixed order and the first whose help is shown ends the
        /// search; other keys are left unhandled.
        /// </summary>
        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key != Key.F1)
                e.Handled = false;
            else
            {
                e.Handled = true;

                if (ShowHelpIfPresent(RadioFamilyTree))
                    return;
                if (ShowHelpIfPresent(RadioTimeLine))
                    return;
                if (ShowHelpIfPresent(TreeFamily))
                    return;
                if (ShowHelpIfPresent(ListViewTimeLine))
                    return;
                if (ShowHelpIfPresent(TextCommitMessage))
                    return;
            }
        }

    }

    /// <summary>
    /// Wraps one "id_parent.txt" version entry, links it to its parent and tree item, and exposes
    /// its messages, date and bold state for binding.
    /// </summary>
    public class CSuperCommit:INotifyPropertyChanged
    {
        /// <summary>
        /// global.txt holds the current version ID on its first line and the highest ID on its
        /// second.
        /// </summary>
        public const string GLOBALTXT = "global.txt";

        public event PropertyChangedEventHandler PropertyChanged;

        public ZipArchiveEntry TheEntry
        {
            get; set;
        }
        public CSuperCommit TheParent
        {
            get; set;
        }
        internal int IndexOfParent
        {
            get;
            set;
        }
        internal string stringIndexOfMe
        {
            get;
            set;
        }
        public TreeViewItem TheTreeViewItem  // This is a hack. The code would benefit from properly built data grid.
        {
            get;
            set;
        }
        private string AppendEntryExtension(String s)
        {
            return s + ".txt";
        }
        /// <summary>
        /// Reads the message entry named after the part before the underscore: "6_3.txt" reads
        /// "6.txt". Its first line is trimmed, and a blank first line becomes a localized
        /// placeholder.
        /// </summary>
        public string ShortMessage
        {
            get
            {
                string[] sNameParts = TheEntry.Name.Split('_');
                var aZipEntry = TheEntry.Archive.GetEntry(AppendEntryExtension(sNameParts[0]));

                using (Stream stream = aZipEntry.Open())
                using (StreamReader reader = new StreamReader(stream))
                {
                    string sResult = reader.ReadLine();
                    if (string.IsNullOrWhiteSpace(sResult))
                    {
                        sResult = Rr.Xr("12196_A description has not yet been entered.");
                    }
                    return sResult.Trim();
                }
            }
            // The value is ignored; the setter only notifies bindings to read the getter again.
            set
            {
                OnShortMessagePropertyChanged();
            }
        }

        private void OnShortMessagePropertyChanged()
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("ShortMessage"));
        }

        /// <summary>
        /// The whole message, untrimmed, for the edit box.
        /// </summary>
        public string LongMessage
        {
            get
            {
                string[] sNameParts = TheEntry.Name.Split('_');
                var aZipEntry = TheEntry.Archive.GetEntry(AppendEntryExtension(sNameParts[0]));

                using (Stream stream = aZipEntry.Open())
                using (StreamReader reader = new StreamReader(stream))
                {
                    string sResult = reader.ReadToEnd();
                    return sResult;
                }
            }
        }

        public bool IsBold
        {
            get
            {
                return CVersionsPlugin.theZenraraVersionsWindow.currentSuperCommit == this;
            }
            set
            {
                OnPropertyChanged();
            }
        }

        private void OnPropertyChanged()
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("IsBold"));
        }

        private DateTime TheDateTime
        {
            get
            {
                // The entry's last-write time in the archive, with the offset dropped.
                return TheEntry.LastWriteTime.DateTime;
            }
        }

        public string TheDate
        {
            get
            {
                return TheDateTime.ToShortDateString();
            }
        }

        public string TheTime
        {
            get
            {
              return TheDateTime.ToShortTimeString();
            }
        }

        /// <summary>
        /// Counts whole calendar days back from today: 0 gives "Today", 1 "Yesterday", and 2 to 6
        /// the DayOfWeek enum name, which is English and not localized. A later date gives a
        /// negative count and so also a weekday name; 7 or more days gives the short date.
        /// </summary>
        public string TheDayOfWeek
        {
            get
            {
                var entryDateTime = TheDateTime.Date;
                var nowDateTime = DateTime.Now.Date;
                TimeSpan ts = nowDateTime.Subtract(entryDateTime);
                if (ts.Days == 0)
                {
                    return Rr.Xr("12197_Today");
                }
                else if (ts.Days == 1)
                {
                    return Rr.Xr("12198_Yesterday");
                }
                else if (ts.Days < 7)
                {
                    return TheDateTime.DayOfWeek.ToString();
                }
                else
                    return TheDateTime.ToShortDateString();
            }
        }

        public override string ToString()
        {
            return "CSuperCommit ToString";
        }

        string RemoveExtension(string s)
        {
            // Cuts at the first period, so "6_3.txt" becomes "6_3".
            int index = s.IndexOf('.');             // Find the index of the first period
            if (index < 0)
            {
                return s;
            }
            return s.Substring(0, index);           // Slice the string to get everything before the period
        }
        /// <summary>
        /// "6_3.txt" gives ID "6" and parent 3, found at AllSuperCommits[2]; parent 0 leaves
        /// TheParent null. Names with more than one underscore get ID "-", which GetIndexOfMe
        /// cannot convert.
        /// </summary>
        internal CSuperCommit(ZipArchiveEntry anEntry)
        {
            TheEntry = anEntry;
            string sWithoutExtension = RemoveExtension(TheEntry.Name);
            string[] sParts = sWithoutExtension.Split('_');
            if (sParts.Length == 2)
            {
                stringIndexOfMe = sParts[0]; // stored as string, but always convertible to integer
                IndexOfParent = Convert.ToInt32(sParts[1]);
                if (IndexOfParent >= 1)
                {
                    // Set Parent
                    TheParent = CVersionsPlugin.AllSuperCommits[IndexOfParent-1];
                }
                else
                { 
                    TheParent = null;
                }
            }
            else
            {
                stringIndexOfMe = "-";
                IndexOfParent = 0;
            }
        }
        internal int GetIndexOfMe()
        {
            return Convert.ToInt32(stringIndexOfMe);
        }
        /// <summary>
        /// Cuts at whichever line-break character comes first and trims it off: "ab\r\ncd" cuts at
        /// index 2 and yields "ab".
        /// </summary>
        string GetFirstLine(string s)
        {
            if (string.IsNullOrWhiteSpace(s))
            {
                return "";
            }
            int crIndex = s.IndexOf('\n');
            int lfIndex = s.IndexOf('\r');
            if ((crIndex == -1) && (lfIndex == -1))  // If neither is found, all of s is the first line.
            {
                return s.Trim();
            }

            int index;
            if (crIndex == -1)
            {
                index = lfIndex;
            }
            else if (lfIndex == -1)
            {
                index = crIndex;
            }
            else if (crIndex < lfIndex)
            {
                index = crIndex;
            }
            else
            {
                index = lfIndex;
            }
            return s.Substring(0, index + 1).Trim(); // Get first line as substring and drop Cr/Lf.
        }

    }
}
