/*
 * Reads the program's command-line arguments into static settings and applies some of them
 * straight away, such as opening a diagram file, setting the working data file or queuing plugins.
 * Init must run first: it stores the argument array and rewrites a lone bare argument. Parse then
 * walks that array with the shared tokenIndex cursor. For each keyword it calls a Process method,
 * which either moves the cursor past the keyword and any value and returns 0, or reports an error
 * and returns 1. A return of 1 makes Parse stop.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ClassLibrary1;
using Microsoft.VisualBasic;

namespace Zenrara
{
  /// <summary>
  /// Parses the Zenrara Graphics command line.
  /// </summary>
  [EditorBrowsable(EditorBrowsableState.Advanced)]
  public class CommandLineParser
  {
    /// <summary>
    /// Set by -ddat and read only when -indata or -spss is processed, so it affects only those that
    /// come after it on the command line.
    /// </summary>
    internal static bool dbDeleteDataFileFlag;
    internal static bool dbSpssFlag;
    internal static string valueIndata;
    internal static string valueOutdata;
    internal static string valueModel;
    internal static bool valueClem;
    /// <summary>
    /// Recreated at the start of every Parse and filled by -plugin in the order the plugins appear.
    /// </summary>
    internal static List<string> PluginsToRunAtStartup;
    /// <summary>
    /// Cursor into commandLineArgs shared by Parse and every Process method; tokenIndexTop holds
    /// the last valid index.
    /// </summary>
    private static int tokenIndex;
    private static int tokenIndexTop;
    private static string[] commandLineArgs;

    public static bool GetValueClem()
    {
      return valueClem;
    }

    public static string GetValueOutdata()
    {
      return valueOutdata;
    }

    public static void Init(string[] cmdLineArgs)
    {
      // An exception to the usual syntax is allowed. If there is exactly one command-line argument,
      // and it is neither preceded by a dash (-) nor a slash (/), then Zenrara Graphics assumes
      // that argument is the -model keyword and that it is the only command-line argument.
      if ((cmdLineArgs.Length == 1
           && !(cmdLineArgs[0].StartsWith("-")
                || cmdLineArgs[0].StartsWith("/"))))
      {
        // Example: the arguments ["diagram.amw"] become ["-model", "diagram.amw"], so Parse
        // handles them like any other -model keyword.
        commandLineArgs = new string[2];
        commandLineArgs[0] = "-model";
        commandLineArgs[1] = cmdLineArgs[0];
      }
      else
      {
        commandLineArgs = cmdLineArgs;
      }
    }

    /// <summary>
    /// The loop has no increment step: each branch must move tokenIndex on by one or two, or
    /// return. With no arguments GetUpperBound(0) is -1, so the body never runs. A failure stops
    /// the parse: values set by earlier keywords stay set and later tokens are never read.
    /// </summary>
    public static void Parse()
    {
      PluginsToRunAtStartup = new List<string>();
      for (tokenIndex = 0, tokenIndexTop = commandLineArgs.GetUpperBound(0); tokenIndex <= tokenIndexTop;)
      {
        if (IsKeyword("model"))
        {
          if (ProcessModel(commandLineArgs) != 0)
          {
            return;
          }
        }
        else if (IsKeyword("ddat"))
        {
          if (ProcessDdat(commandLineArgs) != 0)
          {
            return;
          }
        }
        else if (IsKeyword("clem"))
        {
          if (ProcessClem(commandLineArgs) != 0)
          {
            return;
          }
        }
        else if (IsKeyword("showme"))
        {
          if (ProcessShowMe(commandLineArgs) != 0)
          {
            return;
          }
        }
        else if (IsKeyword("indata"))
        {
          if (ProcessIndata(commandLineArgs) != 0)
          {
            return;
          }
        }
        else if (IsKeyword("outdata"))
        {
          if (ProcessOutdata(commandLineArgs) != 0)
          {
            return;
          }
        }
        else if (IsKeyword("spss"))
        {
          if (ProcessSPSS(commandLineArgs) != 0)
          {
            return;
          }
        }
        else if (IsKeyword("Embedding"))
        {
          // -Embedding takes no value, so only the keyword itself is consumed.
          tokenIndex++; // Skip.
        }
        else if (IsKeyword("plugin"))
        {
          if (ProcessPlugin(commandLineArgs) != 0)
            return;
        }
        else
        {
          // Any token that is not a known keyword, including a stray value, ends parsing after
          // this message.
          Su.WinformsStandardMessageBox($"{Rr.Xr("148_This portion of the command line is uninterpretable:")} \"{commandLineArgs[tokenIndex]}\"");
          return;
        }
      }
    }

    /// <summary>
    /// Matches the current token against "-" or "/" plus the keyword, ignoring case, so "/MODEL"
    /// and "-model" both match but "-model=x" does not.
    /// </summary>
    private static bool IsKeyword(string token)
    {
      return (string.Equals(commandLineArgs[tokenIndex].ToLower(), "-" + token, StringComparison.OrdinalIgnoreCase)
              || string.Equals(commandLineArgs[tokenIndex].ToLower(), "/" + token, StringComparison.OrdinalIgnoreCase));
    }

    private static void ReportCommandLineError(string message)
    {
      // The keyword shown is the token at tokenIndex, so this must be called before the cursor
      // moves past it.
      Su.WinformsStandardMessageBox($"{Rr.XrMacro("11718_The following error occurred while processing the '%1' keyword on the command line", commandLineArgs[tokenIndex])}\r\n\r\n{message}");
    }

    private static int ProcessModel(string[] commandLineArgs)
    {
      // The keyword must be followed by a value. Example: with the arguments ["-model"],
      // tokenIndexTop is 0 and 0 + 1 > 0, so this reports an error.
      if ((tokenIndex + 1) > tokenIndexTop)
      {
        ReportCommandLineError(Rr.XrMacro("11719_The '%1' keyword was not followed by the name of a path diagram (*.amw) file.", commandLineArgs[tokenIndex]));
        return 1;
      }
      else
      {
        try
        {
          // Any exception, from stripping the quotes or from recording the filename, is shown to
          // the user and ends parsing.
          valueModel = DbFileRelated.StripQuotes(commandLineArgs[tokenIndex + 1]);
          Module1c.SetPreviousFilename(valueModel);
        }
        catch (Exception exc)
        {
          ReportCommandLineError(exc.Message);
          return 1;
        }

        // Skips both the keyword and its value.
        tokenIndex += 2;
        return 0;
      }
    }

    private static int ProcessDdat(string[] commandLineArgs)
    {
      // Only sets the flag; it takes no value, so one token is consumed.
      dbDeleteDataFileFlag = true;
      tokenIndex += 1;
      return 0;
    }

    private static int ProcessClem(string[] commandLineArgs)
    {
      valueClem = true;
      tokenIndex += 1;
      return 0;
    }

    private static int ProcessShowMe(string[] commandLineArgs)
    {
      // The message box appears at the point where -showme is reached, while parsing is still
      // going on.
      ShowCommandLineArgs(commandLineArgs);
      tokenIndex += 1;
      return 0;
    }

    private static int ProcessIndata(string[] commandLineArgs)
    {
      if ((tokenIndex + 1) > tokenIndexTop)
      {
        ReportCommandLineError(Rr.XrMacro("11720_The '%1' keyword was not followed by the name of a data file.", commandLineArgs[tokenIndex]));
        return 1;
      }
      else
      {
        try
        {
          valueIndata = DbFileRelated.StripQuotes(commandLineArgs[tokenIndex + 1]);
          // Uses dbDeleteDataFileFlag as it stands now, so a -ddat that comes later has no effect
          // on this file.
          DbFileRelated.SetWorkingDataFile(valueIndata, dbDeleteDataFileFlag);
        }
        catch (Exception exc)
        {
          ReportCommandLineError(exc.Message);
          return 1;
        }

        tokenIndex += 2;
        return 0;
      }
    }

    private static int ProcessOutdata(string[] commandLineArgs)
    {
      if ((tokenIndex + 1) > tokenIndexTop)
      {
        ReportCommandLineError(Rr.XrMacro("11721_The '%1' keyword was not followed by the name of a data file.", commandLineArgs[tokenIndex]));
        return 1;
      }
      else
      {
        try
        {
          // Only stored here; callers read it through GetValueOutdata.
          valueOutdata = DbFileRelated.StripQuotes(commandLineArgs[tokenIndex + 1]);
        }
        catch (Exception exc)
        {
          ReportCommandLineError(exc.Message);
          return 1;
        }

        tokenIndex += 2;
        return 0;
      }
    }

    private static int ProcessSPSS(string[] commandLineArgs)
    {
      if ((tokenIndex + 1) > tokenIndexTop)
      {
        ReportCommandLineError(Rr.XrMacro("11722_The '%1' keyword was not followed by the name of a data file.", commandLineArgs[tokenIndex]));
        return 1;
      }
      else
      {
        try
        {
          // The SPSS file name is passed on right away and not kept in a field.
          DbFileRelated.SetWorkingSPSSDataFile(DbFileRelated.StripQuotes(commandLineArgs[tokenIndex + 1]),
                                               dbDeleteDataFileFlag);
        }
        catch (Exception exc)
        {
          ReportCommandLineError(exc.Message);
          return 1;
        }

        tokenIndex += 2;
        return 0;
      }
    }

    private static int ProcessPlugin(string[] commandLineArgs)
    {
      if ((tokenIndex + 1) > tokenIndexTop)
      {
        ReportCommandLineError(Rr.Xr("11365_On the ZenraraGraphicsCLI.exe command line, the 'plugin' keyword must be followed by the name of a plugin."));
        return 1;
      }
      else
      {
        try
        {
          var plugin = DbFileRelated.StripQuotes(commandLineArgs[tokenIndex + 1]);
          // Nothing checks for duplicates, so the same plugin named twice is queued twice.
          PluginsToRunAtStartup.Add(plugin);
        }
        catch (Exception exc)
        {
          ReportCommandLineError(exc.Message);
          return 1;
        }

        tokenIndex += 2;
        return 0;
      }
    }

    private static void ShowCommandLineArgs(string[] commandLineArgs)
    {
      string s = Rr.NoTranslate("Command line:");
      // The raw command text is shown next to the token list below, which comes from the array
      // after Init's rewrite. A single bare argument therefore appears there as two tokens.
      s += "\r\n[" + Interaction.Command() + "]";
      s += "\r\n\r\n";
      s += "\r\n" + Rr.NoTranslate("Number of tokens) = ") + commandLineArgs.Length;
      s += "\r\n";
      for (int I = 0; I <= commandLineArgs.GetUpperBound(0); I++)
      {
        s += "\r\n[" + commandLineArgs[I] + "]";
      }

      MessageBox.Show(s);
    }
  }
}
