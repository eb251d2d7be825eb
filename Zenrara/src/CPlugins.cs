using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using ClassLibrary1;
using CyveTia;
using System.ComponentModel;
/*
 * ********Should plugins and VB/CS scripting have a common menu showing available code?*********** 
 * 
 * Current behavior: running VB or CS scripts from plugins subfolder allows editing. 
 * 
 * Running DLLs does not enable editing, although you can look at the source code comments if there are any. 
 * Running a plugin can be done by double-clicking on the location in the Plugins submenu.
 * A plugin can be edited by selecting Edit when right-clicking
 * 
 * The location of the source code default language is remembered for each plugin. This info is available under
 * Edit under right-click.
 */
namespace Zenrara
{
  /// <summary>
  /// Holds every add-in assembly in one aggregate catalog, so any assembly added later becomes one
  /// more IPlugin in ComposerPlugins without rebuilding the container.
  /// </summary>
  public class MEFComposer
  {
    private readonly AggregateCatalog theAggregateCatalog;
    private readonly CompositionContainer theCompositionContainer;

    /// <summary>
    /// AllowRecomposition lets the container refill this list each time a catalog is added; without
    /// it, adding a catalog after composition would be rejected.
    /// </summary>
    [ImportMany(AllowRecomposition = true)]
    public IEnumerable<IPlugin> ComposerPlugins { get; set; }

    public MEFComposer()
    {
      theAggregateCatalog = new AggregateCatalog();
      theCompositionContainer = new CompositionContainer(theAggregateCatalog);
      // Composing here registers this object with the container, so later catalog additions
      // recompose ComposerPlugins.
      theCompositionContainer.ComposeParts(this);
    }

    /// <summary>
    /// Add one new Dll file (assembly) that contains a plugin that subscribes to theIPlugin interface.
    /// </summary>
    /// <param name="filePath">the dll file</param>
    /// <returns></returns>
    public int AddOneDllToCatalog(string filePath)
    {
      try
      {
        AssemblyCatalog theCat = new AssemblyCatalog(filePath);
        // Only an assembly with exactly one part is added, so each file maps to at most one plugin
        // and the returned position points at that plugin.
        if (theCat.Parts.Count() == 1)
        {
          theAggregateCatalog.Catalogs.Add(theCat);
          // With parts counted across all catalogs, the part just added is the last one; after
          // three accepted files this returns 2. Callers use it as an index into ComposerPlugins,
          // so that list's order must follow the catalog order.
          return theAggregateCatalog.Parts.Count() - 1;
        }
        else if(theCat.Parts.Count()==0)
        {
          return -2; // no plugins found.
        }
        else if (theCat.Parts.Count() >1)
        {
          return -3; // too many plugins found.
        }
        else
        {
          return -1;
        }
      }
      catch (Exception)
      {
        return -1; // Not a dll, I suppose.
      }
    }

    /// <summary>
    /// Add one new ZENRARA Function VB or C# source file (with extension .CS or .VB) that contains a plugin that subscribes to theIPlugin interface
    /// and compile it and add it to the collection of available plugins. (theAggregateCatalog)
    /// </summary>
    /// <param name="filePath">the source file that contains the class file.</param>
    /// <returns>0 or higher for successful compiling, a nonnegative integer, negative for a compile error, -2, or -3, no function, or too many.</returns>
    public int AddOneSourceFileToCatalog(string filePath)
    {
      string strScript;
      try
      {
        strScript = CustomCode.StringFromFile(filePath);
      }
      catch (Exception) // problem standard on Google Drive, ignore and read again.
      {
        // The read is tried once more after a short pause; if the second read also fails, the
        // exception reaches the caller.
        LogWriter.WriteLog(Su.Macro("An error occurred while attempting to read the plugin, %1.", filePath));
        System.Threading.Thread.Sleep(10);
        System.Threading.Thread.Sleep(10);
        strScript = CustomCode.StringFromFile(filePath);
      }
      ;
      // The language comes only from the file extension, so a .vb or .cs name decides which
      // compiler is used.
      CustomCode.Languages theLang = CustomCode.LanguageFromSourceFileName(filePath);
      var results = CustomCode.CompileScriptWithReferences(strScript,theLang);
      // Any error in Errors, but not a warning, counts as a failure here, so nothing from that
      // file is added to the catalog.
      if (results.Errors.HasErrors)
      {
        // Compile Error, return -1
        return -1;
      }
      else
      {
         
        // Allow addition of the function by MEF
        AssemblyCatalog theCat = new AssemblyCatalog(results.CompiledAssembly);
        // The same one-part rule as for DLLs, so a compiled source and a DLL are indexed the same
        // way.
        if (theCat.Parts.Count() == 1)
        {
          theAggregateCatalog.Catalogs.Add(theCat);
          return theAggregateCatalog.Parts.Count() - 1;
        }
        else if (theCat.Parts.Count() == 0)
        {
          return -2; // no plugins found.
        }
        else 
        {
          return -3; // too many plugins found.
        }
        
      }

    }

    private string ReadSource(string fileName)
    {
      StreamReader reader = new StreamReader(fileName);
      string source = reader.ReadToEnd();
      reader.Close();
      return source;
    }
  }
  internal class CPlugins
  {
    /// <summary>
    /// One entry per file in the plugins folder, whether or not it loaded. The status tells the
    /// menu and RunPlugin what to show, and the write time lets the folder sync spot edited files.
    /// </summary>
    internal class AvailablePlugin : IComparable
    {
      // This class holds the location of a Plugin Assembly, a Plugin interface, and possibly a compiler error message and location in a Plugin Folder.
      public enum StatusEnum
      {
        OK = 0,
        CompileError = 1,
        NoPlugins = 2,
        MultiplePlugins=3,
      }
      internal string       AssemblyPath;
      internal DateTime     AssemblyPathDateTime;
      internal string       Displayname;
      internal string       Description;
      internal bool         IsCSorVBSource;
      internal IPlugin      theDllPlugin;
      internal StatusEnum  status;
      public AvailablePlugin(StatusEnum dllPluginStatus, IPlugin dllPlugin, string dllFilePath)
      {
        status = dllPluginStatus;

        string ext = Path.GetExtension(dllFilePath).ToLower();
        // Only an OK entry has a plugin to ask for a name and description. Failed entries stay
        // empty, which makes ToString fall back to the file name.
        if (dllPluginStatus == StatusEnum.OK)
        {
          Displayname = dllPlugin.Name().ToString();
          Description = dllPlugin.Description();
        }
        else
        {
          Displayname = "";
          Description = "";
        }
        IsCSorVBSource = ((ext == ".vb") || (ext == ".cs"));
        AssemblyPath = dllFilePath;
        FileInfo fi = new FileInfo(dllFilePath);
        // Stored so SynchronizeAvailablePluginsToFolder can tell an edited file by comparing write
        // times.
        AssemblyPathDateTime = fi.LastWriteTime;

        theDllPlugin = dllPlugin;
      }
      /// <summary>
      /// This text is both the menu header and the sort key. Failed files show as "? name.ext", and
      /// a display name shared by several entries gets the file name appended, for example "Fit
      /// (a.dll)" and "Fit (b.cs)".
      /// </summary>
      public override string ToString()
      {
        string strFileName = Path.GetFileName(AssemblyPath);
        // Return a clear string that can be used in a dropdown listbox of plugin methods.
        if (!string.IsNullOrEmpty(Displayname))
        {
          // plugin found, but maybe an error occurred.
          if (IsPluginNameUnique(Displayname))
            return Displayname;
          else
          {
            // not unique, append the file name to make the display name unique for wpf 
            return Displayname + " (" + strFileName + ")";
          }
        }
        else switch(status)
        {
          case StatusEnum.OK:
            return strFileName;
          case StatusEnum.CompileError:
          case StatusEnum.NoPlugins:
          case StatusEnum.MultiplePlugins:
            return "? " + strFileName;            
          default:
            return Path.GetFileName(AssemblyPath);
        }
      }
      /// <summary>
      /// Counts matches across the whole static list, this entry included, so one match still
      /// counts as unique.
      /// </summary>
      private bool IsPluginNameUnique(string pluginName)
      {
        //Check to see if the plugin name is unique in the catalog of plugins (later in the WPF window for running a plugin.
        int n=0;
        foreach(var x in CPlugins.availablePlugins)
        {
          if (x.Displayname == pluginName)
          {
            ++n;
          }
        }
        return n <= 1;
      }
      #region IComparable Members

      int IComparable.CompareTo(object x)
      {
        return this.Compareto(x) ;
      }
      /// <summary>
      /// Orders by the lower-cased display text, so sorting the menu ignores case. The argument
      /// must be an AvailablePlugin or the cast throws.
      /// </summary>
      public int Compareto(object x)
      {
        AvailablePlugin p = (AvailablePlugin)x;
        if (String.CompareOrdinal(this.ToString().ToLower(), p.ToString().ToLower()) < 0)
          return -1;
        else if (String.CompareOrdinal(this.ToString().ToLower(), p.ToString().ToLower()) > 0)
          return 1;
        else
          return 0;
      } 
      #endregion
    }   // End of Nested class AvailablePlugin
    /// <summary>
    /// Method GetAvailablePlugin gets a point into the collection of available plugins.
    /// </summary>
    /// <param name="index">The location of the plugin in the collection,()</param>
    /// <returns></returns>
    public static AvailablePlugin GetAvailablePlugin(int index)
    {
      return availablePlugins[index];
    }
    public static int NumberOfPlugins()
    {
      if (availablePlugins == null)
        return 0;
      else
        return availablePlugins.Count;
    }
    /// <summary>
    /// Null until FindExistingPlugins first runs. Callers other than NumberOfPlugins index it
    /// directly and need setup to have happened.
    /// </summary>
    internal static BindingList<AvailablePlugin> availablePlugins;     //List of available plugins
    private static MEFComposer theComposer;
    /// <summary>
    /// The first call records how many fixed items the Plugins menu has. Later calls remove only
    /// what was added after those items.
    /// </summary>
    private static int UpdatePluginsMenu_OriginalMenuPluginsItemsCount = 0;
    private static void UpdatePluginsMenu()
    {
      // Zero means not yet recorded; this relies on the menu already holding its fixed items on
      // the first call.
      if(UpdatePluginsMenu_OriginalMenuPluginsItemsCount==0)
      {
        // Record the number of Plugins Menu Items before the list was updated.
        UpdatePluginsMenu_OriginalMenuPluginsItemsCount = ADRAW.mf_wpf.MenuPlugins.Items.Count;
      }
      // Remove the old Plugins menu items, but not the top 4, which are: Refresh the list, Edit, Run by Script Name, separator.
      while (ADRAW.mf_wpf.MenuPlugins.Items.Count > UpdatePluginsMenu_OriginalMenuPluginsItemsCount)
      {
        // Removes items from the end so the fixed items at the top stay in place.
        System.Windows.Controls.MenuItem m = (System.Windows.Controls.MenuItem)ADRAW.mf_wpf.MenuPlugins.Items[ADRAW.mf_wpf.MenuPlugins.Items.Count - 1];
        ADRAW.mf_wpf.MenuPlugins.Items.Remove(m);
        
      }
      // Sorts a copy so the order of the bound list, which indexes refer to, is left unchanged.
      List<CPlugins.AvailablePlugin> x = new List<CPlugins.AvailablePlugin>();
      foreach(CPlugins.AvailablePlugin plug in availablePlugins)
      {
        x.Add(plug);
      }
      // add them
      x.Sort();
            foreach (var plug in x)
            {
                System.Windows.Controls.MenuItem mmm = new System.Windows.Controls.MenuItem();
                mmm.Header = plug.ToString();
                // The tag carries the entry itself so a menu click can run or edit it without
                // searching by name.
                mmm.Tag = plug;
                ADRAW.mf_wpf.MenuPlugins.Items.Add(mmm);
            }


    }
    #region NewOrChangedFile Can be called after vb/cs/dll file has been added or modified. 
    /// <summary>
    /// A new (plugin) file (Name, vb, cs, or DLL) has been added or modified.
    /// This should only add or replace one plugin in the MEF central location and collection of plugins.
    /// Directory scanning is done prior to the first run macro.
    /// </summary>
    /// <param name="filePath"></param>
    public static void NewOrChangedFile(string filePath)
    {
      // Files with any other extension are ignored.
      string strExt = Path.GetExtension(filePath).ToLower();
      switch(strExt)
      {
        case ".dll":
          AddOneDllToCatalog(filePath);
          break;
        case ".vb":
        case ".cs":
          AddOneSourceFileToCatalog(filePath);
          break;
      }
    }
    #endregion


    private static bool   PluginsSetup_BeenHere=false;
    /// <summary>
    /// PluginsSetup get things set up for use and adds a Plugins menu that includes all of the plugins currently
    /// in the C:/Users/YourName/AppData/Roaming/Zenrara/Plugins/ folder.
    /// </summary>
    public const string AlternativeAppDisplayName = "Experimental";
    /// <summary>
    /// Runs once at startup: it registers the IPlugin assembly for scripts, loads everything in the
    /// plugins folder and builds the menu.
    /// </summary>
    public static void PluginsSetup()
    {
      PluginsSetup_BeenHere = true;
      // The argument has to match the interface's namespace path exactly.
      CyveTia.FrmScript.SetZenraraAssemblies("IPlugin"); // IPlugin must be exactly as its namespace path.
      // Search the Plugins folder in the AppData for DLLs that are plugins.
      FindExistingPlugins(GetPaths.Plugins(),"Zenrara.IPlugin");
      // If none were found, stop.
      if (availablePlugins == null)
      {
        return;
      }
      UpdatePluginsMenu();
    }

    public static string GetPluginDisplayName(int i)
    {
      return availablePlugins[i].Displayname;
    }
    /// <summary>
    /// Tell if a plugin has already been loaded
    /// </summary>
    /// <param name="displayName"></param>
    /// <returns></returns>
    public static bool IsPluginExists (string displayName)
    {
      CPathDivide thePath = new CPathDivide("");
      for(int i=0; i<availablePlugins.Count; ++i)
      {
        if (availablePlugins[i].Displayname == displayName)
        {
          return true;
        }
      }
      return false;
    }

    /// <summary>
    /// RunPlugindByFileName runs the plugin with the specified FileName
    /// </summary>
    /// <param name="PluginFileName"></param>
    public static bool RunPluginByFileName(string PluginFileName)
    {
      CPathDivide thePath = new CPathDivide("");
      for (int i = 0; i < availablePlugins.Count; i++)
      {
        thePath.ReInitialize(availablePlugins[i].AssemblyPath);
        if (thePath.NamePlusExtension.ToLower() == PluginFileName.ToLower())
        {
          // Found it
          RunPluginByNumber(i);
          return true;
        }
      }
      // Maybe the file name was given without its extension.
      for (int i = 0; i < availablePlugins.Count; i++)
      {
        thePath.ReInitialize(availablePlugins[i].AssemblyPath);
        // The added dot stops "fit" from matching "fitall.cs".
        if (thePath.NamePlusExtension.ToLower().StartsWith(PluginFileName.ToLower() + "."))
        {
          // Found it
          RunPluginByNumber(i);
          return true;
        }
      }


      return false;
    }
    /// <summary>
    /// Method GetPluginByDisplayName() is used with the PSP macro function to set a breakpoint in a script, but may have a general use as well.
    /// </summary>
    /// <param name="PluginDisplayname"></param>
    /// <returns></returns>
    public static AvailablePlugin GetPluginByDisplayName(string PluginDisplayname)
    {
      for (int i = 0; i < availablePlugins.Count; i++)
      {
        if (availablePlugins[i].Displayname == PluginDisplayname)
        {
          // Found it
          return availablePlugins[i];
        }
      }
      return null;
    }
    /// <summary>
    /// RunPlugindByName runs the plugin with the specified Display name
    /// </summary>
    public static void RunPluginByDisplayName(string PluginDisplayName)
    {
      for (int i = 0; i < availablePlugins.Count; i++)
      {
        if (availablePlugins[i].Displayname == PluginDisplayName)
        {
          // Found it
          RunPluginByNumber(i);
          return;
        }
      }
    }
    /// <summary>
    /// Returns an empty string is the plugin cannot be found
    /// </summary>
    public static string GetDescription(string PluginDisplayName)
    {
      AvailablePlugin pp = CPlugins.GetPluginByDisplayName(PluginDisplayName);
      if (pp == null)
      {
        return "";
      }
      else
      {
        return pp.Description;
      }
    }
    /// <summary>
    /// Opens the source file in the script editor; for a DLL the path usually isn't a source file,
    /// and only the default language is set.
    /// </summary>
    public static void EditPlugin(AvailablePlugin anAvailablePlugin)
    {
      string sourcecode = anAvailablePlugin.AssemblyPath;
      CustomCode.SetDefaultLanguage(sourcecode);
      if (Su.File_exists(sourcecode))
      {
        ScriptTest.RunIDE(sourcecode, ADRAW.mf);
      }
    }
    /// <summary>
    /// GetPluginFileName gets the filename of the dll or the cs or vb source code.
    /// </summary>
    /// <param name="PluginNumber">Multiple plugins have a number - a location in availablePlugins</param>
    /// <returns></returns>
    public static string GetPluginFileName(int PluginNumber)
    {
      return availablePlugins[PluginNumber].AssemblyPath;
    }
    /// <summary>
    /// An out-of-range number is ignored, with no message.
    /// </summary>
    public static void RunPluginByNumber(int PluginNumber)
    {
      // Check for an out of bounds Plugin Number.
      if (PluginNumber < 0|| PluginNumber >= availablePlugins.Count)
      {
        return;
      }
      // Go to the routine that dos it.
      RunPlugin(availablePlugins[PluginNumber]);
    }
    /// <summary>
    /// RunPlugin is called. 
    /// Parameter: anAvailablePlugin is the AvailablePlugin from selecting a plugin to run.
    /// anAvailablePlugin.AssemblyPath is the plugin that was selected to run. 
    /// </summary>
    /// <param name="anAvailablePlugin">AvailablePlugin is a class that holds the assembly
    /// path and possibly a plugin in a plugin class that can be called as dllPlugin.Action()
    /// </param>
    public static void  RunPlugin(AvailablePlugin anAvailablePlugin)
    {
      // The after-step runs only when the plugin finishes without throwing. On an exception the
      // method returns early, so DoAfterRunningPlugin is skipped.
      Pd.DoBeforeRunningPlugin();
      try
      {
        string strPluginFileName = Path.GetFileName(anAvailablePlugin.AssemblyPath);
        switch (anAvailablePlugin.status)
        {
          case AvailablePlugin.StatusEnum.OK:
            // Action is like Main().  Run it.
            anAvailablePlugin.theDllPlugin.MainSub();
            break;
          case AvailablePlugin.StatusEnum.CompileError:
            MessageBox.Show(Rr.XrMacro("11341_The file %1 contains syntax errors." , strPluginFileName));
            break;
          case AvailablePlugin.StatusEnum.MultiplePlugins:
            MessageBox.Show(Rr.XrMacro("11997_Can't make use of the plugins file, %1, because it contains more than one plugin.",strPluginFileName));
            break;
          case AvailablePlugin.StatusEnum.NoPlugins:
            MessageBox.Show(Rr.XrMacro("11998_No plugins can be found in the file, %1.", strPluginFileName));
            break;
        }
      }
      catch (Exception e)
      {
        MessageBox.Show("Error running plugin.\r\n\r\n" + e.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        return;
      }
      Pd.DoAfterRunningPlugin();
    }

    public static object SelfTestDLL(string DllFullPath,string typename, string s)
    {
      // Load the assembly.
      System.Reflection.Assembly a = System.Reflection.Assembly.LoadFrom(DllFullPath);

      // Instantiate the class.
      ISelfTest st = (ISelfTest)a.CreateInstance(typename);

      // Call method.
      st.SelfTest(s);
      return a;
    }
    #region [ FindExistingPlugins : Find .DLLs in a Folder that Implement an Zenrara.IPlugIn interface ]
    /// <summary>
    /// FindExistingPlugins is called by PluginsSetup.
    /// It is one of the first things done at startup, and sometimes not even set up.
    /// </summary>
    public static void FindExistingPlugins(string strPath, string strInterface)
    {
      if (theComposer == null)
      {
        // First time, initialize availablePlugins and theComposer
        availablePlugins = new BindingList<AvailablePlugin>();
        theComposer = new MEFComposer();
      }
      ScanDirectoryForDlls();
      if(!CustomCode.IsCodeEditingAllowed(false))
      {
        CustomCode.MsgBoxIfDebugging("VB and C# plugins will be ignored because code editing is disallowed.");
      }
      else
      {
        ScanDirectoryForSourceFiles();
      }
    }
    /// <summary>
    /// Scan and add all dll files to the catalog.
    /// </summary>

    private static void ScanDirectoryForDlls()
    {
      // Load DLLs if any
      string[] files = Directory.GetFiles(GetPaths.Plugins(), "*.dll");
      foreach(string file in files)
      {
        AddOneDllToCatalog(file);
      }
    }
    /// <summary>
    /// Compile all VB and C# Scripts into the catalog of plugins.
    /// </summary>
    private static void ScanDirectoryForSourceFiles()
    {
      // Load ScriptPlugins with complete paths if any, in a combined array of all *.VB and *.CS files in the folder.
      string[] files = Directory.GetFiles(GetPaths.Plugins(), "*.VB");
      string[] files2 = Directory.GetFiles(GetPaths.Plugins(), "*.CS");

      // Joins the .VB and .CS files into one list so all are compiled in one pass.
      string[] files3 = new string[files.Length + files2.Length];
      for (int i = 0; i < files.Length; i++)
      {
        files3[i] = files[i];
      }
      for (int i=0; i<files2.Length; i++)
      {
        files3[files.Length+i] = files2[i];
      }
      for (int i = 0; i < files3.Length; i++)
      {
        try
        {
          // Errors from a single file are swallowed so one bad script doesn't stop the others from
          // loading.
          AddOneSourceFileToCatalog(files3[i]);
        }
        catch (Exception)
        {
        }
      }
    }
    /// <summary>
    /// This updates the available plugins collection from the directory. (available plugins are stored as a dropdown in the macros dialog.
    /// </summary>
    private static void SynchronizeAvailablePluginsToFolder()
    {
      // Look for the missing: comparing the directory files to the available plugins collection.
      string[] filePaths = Directory.GetFiles(GetPaths.Plugins());
      bool Updatemenu = false;

      // First remove any that disappeared.
      List<AvailablePlugin> APlist = new List<AvailablePlugin>();
      foreach (AvailablePlugin available in availablePlugins)
      {
        APlist.Add(available);
      }
      foreach (AvailablePlugin theAP in APlist)
      {
        // If its gone, remove it. If it has been modified, change it.
        if (File.Exists(theAP.AssemblyPath))
        {
          FileInfo fi = new FileInfo(theAP.AssemblyPath);
          // An edited file is added again as a new catalog part; the old part stays in the
          // aggregate, so part indexes keep growing.
          if (theAP.AssemblyPathDateTime != fi.LastWriteTime)
          {
            // Replace it.
            availablePlugins.Remove(theAP);
            AddOneFileToCatalog(theAP.AssemblyPath);
            Updatemenu = true;
          }
        }
        else
        {
          availablePlugins.Remove(theAP);
          Updatemenu = true;
        }
      }

      // Next add the new ones to the list.
      foreach (string file in filePaths)
      {
          string fileLower = file;
        // Lower-casing is harmless here because the lookup below ignores case.
        fileLower=fileLower.ToLower();
        if(GetAvailablePlugFromFileName(fileLower)==null)
        {
          // Not already in the collection of available plugins.
          AddOneFileToCatalog(fileLower);
          Updatemenu = true;
        }
      }
      // Update it if necessary.
      if (Updatemenu)
      {
        UpdatePluginsMenu();
      }
    }

    private static void AddOneFileToCatalog(string fullPathLower)
    {
      string strExtension = Path.GetExtension(fullPathLower).ToLower();
      switch (strExtension)
      {
        case ".dll":
          AddOneDllToCatalog(fullPathLower);
          break;
        case ".vb":
        case ".cs":
          if (CustomCode.IsCodeEditingAllowed(false))
          {
            AddOneSourceFileToCatalog(fullPathLower);
          }
          break;
      }
    }

    private static AvailablePlugin GetAvailablePlugFromFileName(string fullPath)
    {
      string fullPathLower = fullPath.ToLower();
      foreach (AvailablePlugin ap in availablePlugins)
      {
        if (ap.AssemblyPath.ToLower() == fullPathLower)
        {
          return ap;
        }
      }
      return null;
    }

    /// <summary>
    /// Compile one VB or C# source file and add it, with its status, to the collection of available plugins.
    /// </summary>
    internal static void AddOneSourceFileToCatalog(string filePath)
    {
      // Every outcome adds exactly one entry, so a file that fails still shows in the menu with a
      // "?".
      int result = theComposer.AddOneSourceFileToCatalog(filePath);
      switch (result)
      {
        case -1:
          availablePlugins.Add(new AvailablePlugin(AvailablePlugin.StatusEnum.CompileError, null, filePath));
          break;
        case -2:
          availablePlugins.Add(new AvailablePlugin(AvailablePlugin.StatusEnum.NoPlugins, null, filePath));
          break;
        case -3:
          availablePlugins.Add(new AvailablePlugin(AvailablePlugin.StatusEnum.MultiplePlugins, null, filePath));
          break;
        default:
          // A nonnegative result is a position in ComposerPlugins; ElementAtOrDefault gives null
          // rather than throwing if that position is missing.
          availablePlugins.Add(new AvailablePlugin(AvailablePlugin.StatusEnum.OK, theComposer.ComposerPlugins.ElementAtOrDefault(result), filePath));
          break;
      }
    }

    /// <summary>
    /// Load one dll file and add it, with its status, to the collection of available plugins.
    /// </summary>
    internal static void AddOneDllToCatalog(string filePath)
    {
      int result = theComposer.AddOneDllToCatalog(filePath);
      switch (result)
      {
        case -1:
          // For a DLL, -1 means it could not be loaded, yet it is recorded under the CompileError
          // status.
          availablePlugins.Add(new AvailablePlugin(AvailablePlugin.StatusEnum.CompileError, null, filePath));
          break;
        case -2:
          availablePlugins.Add(new AvailablePlugin(AvailablePlugin.StatusEnum.NoPlugins, null, filePath));
          break;
        case -3:
          availablePlugins.Add(new AvailablePlugin(AvailablePlugin.StatusEnum.MultiplePlugins, null, filePath));
          break;
        default:
          availablePlugins.Add(new AvailablePlugin(AvailablePlugin.StatusEnum.OK, theComposer.ComposerPlugins.ElementAtOrDefault(result), filePath));
          break;
      }
    }
    #endregion
    /// <summary>
    /// The watcher can fire several times for one save. While a sync is running, later events are
    /// dropped rather than queued.
    /// </summary>
    private static bool LookForchanges_Busy = false;
    /// <summary>
    /// Look for additions, deletions, or changes to the plugins in the ZENRARA user plugins subfolder. Like any file watcher,
    /// these things can be triggered more than once, like when a file is saved and the file is large.
    /// </summary>
    /// <param name="e">Parameter e is normal for some reason.</param>
    public static void LookForchanges(FileSystemEventArgs e)
    {
      // Handles action from FileSystemWatcher.
      if (LookForchanges_Busy) return;
      LookForchanges_Busy = true;
      try
      {
        SynchronizeAvailablePluginsToFolder();
      }
      finally
      {
        LookForchanges_Busy = false;
      }
    }
    public static void SelectAvailablePluginByFileName(string fileName)
    {
      if (ADRAW.frmMacros == null)
        return;
      try
      {
        // If the requested plugin is already selected, only its description is refreshed.
        if (ADRAW.frmMacros.List1.SelectedItem != null)
          if (((CPlugins.AvailablePlugin)ADRAW.frmMacros.List1.SelectedItem).AssemblyPath.ToLower() == fileName.ToLower())
          {
            ADRAW.frmMacros.DisplayPluginDescription();
            return; // No need;
          }
        foreach (CPlugins.AvailablePlugin x in CPlugins.availablePlugins)
        {
          if (x.AssemblyPath.ToLower() == fileName.ToLower())
          {
            ADRAW.frmMacros.List1.SelectedItem = x;
            ADRAW.frmMacros.DisplayPluginDescription();
            return;
          }
        }
      }
      catch (Exception)
      {
      }
    }
  }
}
