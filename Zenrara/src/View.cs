/*
 * Exposes the program's View menu as a tree of static classes that mirror its windows and tabs.
 * Each Show method opens a window or tab by passing a command member to pd.ExecuteCommand, and
 * each property reads or writes one setting through pd.Package under a key taken from the same
 * pd.View tree. Most Show methods first ask pd.IsViewActive and send the open command just when
 * that view is inactive, so repeated calls leave an open window as it is. Nothing is stored here:
 * all methods and properties are static, and the constructors have empty bodies.
 */
namespace Zenrara
{
  /// <summary>
  /// Holds the View tree and nothing else, so every path into this code reads
  /// under_development_do_not_use.View followed by a window, and for the object properties a tab.
  /// </summary>
  public class under_development_do_not_use
  {
    public class View
    {
      /// <summary>
      /// Covers the analysis properties window, which is reached only through its Title tab in this
      /// code.
      /// </summary>
      public class AnalysisProperties
      {
        public class Title
        {
          public Title()
          {}
          /// <summary>
          /// The check looks at the whole pd.View.AnalysisProperties view, not at the title tab. If
          /// that window is already open on another tab, Show sends no command and the tab does not
          /// change.
          /// </summary>
          public static void Show()
          {
            bool isVisible = pd.IsViewActive(
              pd.View.AnalysisProperties);
            if (isVisible == true)
            { /* Do nothing, we are disguising the toggle nature
                of these opening and closing commands.  */}
            else
            { pd.ExecuteCommand(
                pd.View.AnalysisProperties.AnalysisTitle);}//AnalysisProperties
          }//Show
          /// <summary>
          /// The getter returns pd.Package.Get for the titleAndNote key. The setter writes under
          /// that key and also passes titleAndNoteWindows as a third argument, which the plain
          /// two-argument Put calls elsewhere leave out.
          /// </summary>
          public static string TitleAndDescriptionOfAnalysis
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.AnalysisProperties.PackageID.titleAndNote);
              return val;
            }
            set { pd.Package.Put(
                pd.View.AnalysisProperties.PackageID.titleAndNote,
                value,
                pd.View.AnalysisProperties.PackageID.titleAndNoteWindows
                ); }
          }
        }
      }


      /// <summary>
      /// Opens, targets and closes the object properties window. Its nested classes each stand for
      /// one tab of that window and share its visibility check.
      /// </summary>
      public class ObjectProperties
      {
        public ObjectProperties()
        {}
        /// <summary>
        /// Resolves the element by its number through pd.GetDiagramElement, then hands off to the
        /// PDElement overload so all three targeted overloads end in the same open-then-click
        /// sequence.
        /// </summary>
        public static void Show(int elementNumber)
        {
          PDElement el = pd.GetDiagramElement(elementNumber);
          Show(el);
        }
        /// <summary>
        /// Same path as the numeric overload, but the element is looked up by its variable name.
        /// </summary>
        public static void Show(string variableName)
        {
          PDElement el = pd.GetDiagramElement(variableName);
          Show(el);
        }
        /// <summary>
        /// The window is opened, and the diagram made active, before the element is clicked. The
        /// click therefore happens on the active diagram while the properties window is already up.
        /// </summary>
        public static void Show(PDElement theElement)
        {
          Show();
          pd.ClickMouse(theElement);
        }
        /// <summary>
        /// MakeDiagramActive runs before the visibility test, so the diagram gains focus even when
        /// the window is already open and no command is sent.
        /// </summary>
        public static void Show()
        {
          pd.MakeDiagramActive();
          if (!pd.IsViewActive(pd.View.ViewWindow.PropertiesObject))
          { pd.ExecuteCommand(pd.View.Cmd.PropObject); }
        }
        /// <summary>
        /// Close is called only when pd.IsViewActive reports the window open, so calling Hide on a
        /// closed window does nothing.
        /// </summary>
        public static void Hide()
        {
          bool isVisible = pd.IsViewActive(
              pd.View.ViewWindow.PropertiesObject);
          if (isVisible == true)
          { pd.View.ViewWindow.PropertiesObject.Close();}
          else
          { /* Do nothing */};
        }

        /// <summary>
        /// Covers the text tab. Its properties are keyed under PropertiesObject.ObjectText.
        /// </summary>
        public class Text
        {
          public Text()
          {}
          /// <summary>
          /// The check is on the whole PropertiesObject window rather than the text tab. When the
          /// window is open on a different tab, this Show leaves it there.
          /// </summary>
          public static void Show()
          {
            bool isVisible = pd.IsViewActive(
              pd.View.ViewWindow.PropertiesObject);
            if (isVisible == true)
            { /* Do nothing, we are disguising the toggle nature
                of these opening and closing commands.  */}
            else
            { pd.ExecuteCommand(
                pd.View.ViewWindow.PropertiesObject.ObjectText);}
          }//Show
          /// <summary>
          /// Font size is read and written as a string, with no parsing or range check, so any text
          /// given to the setter goes straight to pd.Package.Put.
          /// </summary>
          public static string FontSize
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.ObjectText.    
                FontSizeOfText);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.ObjectText.   
                FontSizeOfText,
                value); }
          }
          /// <summary>
          /// Same string pass-through as FontSize, but under the FontStyleOfText key.
          /// </summary>
          public static string FontStyle
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.ObjectText.    
                FontStyleOfText);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.ObjectText.   
                FontStyleOfText,
                value); }
          }

          /// <summary>
          /// The setter passes VariableNameWindows as a third argument, as the title property does.
          /// The getter still reads under VariableName alone.
          /// </summary>
          public static string VariableName
          {
            get
            {
            string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.ObjectText.    
                VariableName);
              return val;
            }
            set { pd.Package.Put(
              pd.View.ViewWindow.PropertiesObject.ObjectText.    
                  VariableName,
                  value,
                  pd.View.ViewWindow.PropertiesObject.ObjectText.
                  VariableNameWindows
                  ); }
          }

          /// <summary>
          /// Follows the same pattern as VariableName: a plain Get, and a Put that adds
          /// VariableLabelWindows.
          /// </summary>
          public static string VariableLabel
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.ObjectText.    
                  VariableLabel);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.ObjectText.    
                    VariableLabel,
                    value,
                    pd.View.ViewWindow.PropertiesObject.ObjectText.
                    VariableLabelWindows
                    ); }
          }
        }

        /// <summary>
        /// Covers the parameters tab of the object properties window. It is distinct from the
        /// top-level View.Parameters class further down, which opens a separate list window.
        /// </summary>
        public class Parameters
        {
          public Parameters()
          {}
          /// <summary>
          /// As with the other tabs, this sends ObjectParameters only when the PropertiesObject
          /// window is not active at all.
          /// </summary>
          public static void Show()
          {
          bool isVisible = pd.IsViewActive(
            pd.View.ViewWindow.PropertiesObject);
          if (isVisible == true)
          { /* Do nothing, we are disguising the toggle nature
              of these opening and closing commands.  */}
          else
          { pd.ExecuteCommand(
              pd.View.ViewWindow.PropertiesObject.ObjectParameters);}
          }//Show
          /// <summary>
          /// String pass-through under ParametersFont, with the two-argument Put.
          /// </summary>
          public static string FontSize
          {
            get
            {
              string v = pd.Package.Get(
                  pd.View.ViewWindow.PropertiesObject.    
                  ObjectParameters.ParametersFont);
              return v;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.   
                 ObjectParameters.ParametersFont,
                 value); }
          }
          public static string FontStyle
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParametersFontStyle);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.    
                  ObjectParameters.ParametersFontStyle,
                  value); }
          }
          /// <summary>
          /// Orientation is stored as a string under ParametersOrientation. No allowed values are
          /// checked here.
          /// </summary>
          public static string Orientation
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParametersOrientation);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParametersOrientation,
                value); }
          }
          /// <summary>
          /// The getter reads ParameterVariance. The setter adds ParameterVarianceWindows as the
          /// third Put argument.
          /// </summary>
          public static string Variance
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.    
                  ObjectParameters.ParameterVariance);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.    
                  ObjectParameters.ParameterVariance,
                  value,
                  pd.View.ViewWindow.PropertiesObject.
                  ObjectParameters.ParameterVarianceWindows
                  ); }
          }
          public static string Covariance
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParameterVariance);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParameterVariance,
                value,
                pd.View.ViewWindow.PropertiesObject.
                ObjectParameters.ParameterVarianceWindows
                ); }
          }
          public static string RegressionWeight
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParameterVariance);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParameterVariance,
                value,
                pd.View.ViewWindow.PropertiesObject.
                ObjectParameters.ParameterVarianceWindows
                ); }
          }
          /// <summary>
          /// Reads and writes ParameterMean, passing ParameterMeanWindows on write in the same way
          /// Variance does.
          /// </summary>
          public static string Mean
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParameterMean);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParameterMean,
                value,
                pd.View.ViewWindow.PropertiesObject.
                ObjectParameters.ParameterMeanWindows
                ); }
          }
          public static string Intercept
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParameterMean);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.    
                ObjectParameters.ParameterMean,
                value,
                pd.View.ViewWindow.PropertiesObject.
                ObjectParameters.ParameterMeanWindows
                ); }
          }
        }

        /// <summary>
        /// Covers the colors tab. Its Show follows the same guarded pattern and sends ObjectColors.
        /// </summary>
        public class Colors
        {
          public Colors()
          {}
          public static void Show()
          {
            bool isVisible = pd.IsViewActive(
            pd.View.ViewWindow.PropertiesObject);
            if (isVisible == true)
            { /* Do nothing, we are disguising the toggle nature
              of these opening and closing commands.  */}
            else
            { pd.ExecuteCommand(
                pd.View.ViewWindow.PropertiesObject.ObjectColors);}
          }//Show
          /// <summary>
          /// Read and written as a string under the key shown, with the two-argument Put.
          /// </summary>
          public static string LineWidth
          {
            get
            {
              string val = pd.Package.Get(
                pd.View.ViewWindow.PropertiesObject.    
                  ObjectParameters.ParameterLinewidth);
              return val;
            }
            set { pd.Package.Put(
                pd.View.ViewWindow.PropertiesObject.    
                  ObjectParameters.ParameterLinewidth,
                  value); }
          }
        }
        /// <summary>
        /// Offers only Show for the format tab. No settings of that tab are read or written here.
        /// </summary>
        public class Format
        {
          public Format()
          {}
          public static void Show()
          {
            bool isVisible = pd.IsViewActive(
              pd.View.ViewWindow.PropertiesObject);
            if (isVisible == true)
            { /* Do nothing, we are disguising the toggle nature
              of these opening and closing commands.  */}
            else
            { pd.ExecuteCommand(
                pd.View.ViewWindow.PropertiesObject.ObjectFormat);}
          }//Show
        }

        /// <summary>
        /// Covers the visibility tab. Unlike the other tabs, its settings are booleans, read with
        /// pd.Package.GetBool.
        /// </summary>
        public class Visibility
        {
          public Visibility()
          {}
          public static void Show()
          {
            bool isVisible = pd.IsViewActive(
              pd.View.ViewWindow.PropertiesObject);
            if (isVisible == true)
            { /* Do nothing, we are disguising the toggle nature
              of these opening and closing commands.  */}
            else
            { pd.ExecuteCommand(
                pd.View.ViewWindow.PropertiesObject.ObjectVisibility);}
          }//Show
          /// <summary>
          /// The getter uses GetBool, and the setter passes the bool value straight to
          /// pd.Package.Put under the Visibility key.
          /// </summary>
          public static bool UseVisibilitySettings
          {
            get
            {
              bool val = pd.Package.GetBool(
                pd.View.ViewWindow.PropertiesObject.ObjectVisibility.       
                Visibility);
              return val;
            }
            set { pd.Package.Put(
                    pd.View.ViewWindow.PropertiesObject.ObjectVisibility.   
                    Visibility,
                    value); }
          }
          /// <summary>
          /// Boolean setting under VisibilityPicture, with the same GetBool and Put pairing as
          /// UseVisibilitySettings.
          /// </summary>
          public static bool ShowPicture
          {
            get
            {
              bool val = pd.Package.GetBool(
                pd.View.ViewWindow.PropertiesObject.ObjectVisibility.       
                VisibilityPicture);
              return val;
            }
            set { pd.Package.Put(
                    pd.View.ViewWindow.PropertiesObject.ObjectVisibility.   
                    VisibilityPicture,
                    value); }
          }
          /// <summary>
          /// Boolean setting under VisibilityParameters, read and written like the other visibility
          /// flags.
          /// </summary>
          public static bool ShowParameters
          {
            get
            {
              bool val = pd.Package.GetBool(
                pd.View.ViewWindow.PropertiesObject.ObjectVisibility.       
                VisibilityParameters);
              return val;
            }
            set { pd.Package.Put(
                    pd.View.ViewWindow.PropertiesObject.ObjectVisibility.   
                    VisibilityParameters,
                    value); }
          }
          /// <summary>
          /// Boolean setting under VisibilityName, read and written like the other visibility
          /// flags.
          /// </summary>
          public static bool ShowName
          {
            get
            {
              bool val = pd.Package.GetBool(
                pd.View.ViewWindow.PropertiesObject.ObjectVisibility.       
                VisibilityName);
              return val;
            }
            set { pd.Package.Put(
                    pd.View.ViewWindow.PropertiesObject.ObjectVisibility.   
                    VisibilityName,
                    value); }
          }
        }//Visibility
      }// Object Properties

      /// <summary>
      /// Opens and closes the list of model variables. Both methods make the diagram active first.
      /// </summary>
      public class VariablesInModel
      {
        public VariablesInModel() { }
        /// <summary>
        /// This Show does not consult pd.IsViewActive, so ListModelVariables is sent on every call,
        /// whether or not the list is already open.
        /// </summary>
        public static void Show()
        {
          pd.MakeDiagramActive();
          pd.ExecuteCommand(pd.View.Cmd.ListModelVariables);
        }
        /// <summary>
        /// Closes the window by passing pd.CloseWindow the same command member that Show executes.
        /// </summary>
        public static void Hide()
        {
          pd.MakeDiagramActive();
          pd.CloseWindow(pd.View.Cmd.ListModelVariables);
        }
      }
      /// <summary>
      /// Same Show and Hide pattern as VariablesInModel, built on ListDataVariables.
      /// </summary>
      public class VariablesInDataset
      {
        public VariablesInDataset() { }
        /// <summary>
        /// Sends ListDataVariables on every call, with no visibility check.
        /// </summary>
        public static void Show()
        {
          pd.MakeDiagramActive();
          pd.ExecuteCommand(pd.View.Cmd.ListDataVariables);
        }
        public static void Hide()
        {
          pd.MakeDiagramActive();
          pd.CloseWindow(pd.View.Cmd.ListDataVariables);
        }
      }
      /// <summary>
      /// Same Show and Hide pattern, built on ListParameters. This is separate from
      /// ObjectProperties.Parameters.
      /// </summary>
      public class Parameters
      {
        public Parameters() { }
        /// <summary>
        /// Sends ListParameters on every call after making the diagram active.
        /// </summary>
        public static void Show()
        {
          pd.MakeDiagramActive();
          pd.ExecuteCommand(pd.View.Cmd.ListParameters);
        }
        /// <summary>
        /// Closes the list through pd.CloseWindow with ListParameters, after making the diagram
        /// active.
        /// </summary>
        public static void Hide()
        {
          pd.MakeDiagramActive();
          pd.CloseWindow(pd.View.Cmd.ListParameters);
        }
      }
    }
  }
}
