/*
 * Builds and stores the editor's colour profiles, and copies per-category highlighting settings
 * into the SyntaxEditor's ambient style registry. On window load, two built-in profiles are added
 * to the shared profile list. Any profiles found in the registry are then inserted at its front,
 * and the profile at index 0 is applied when the stored "LastViewed" setting matches. ReadColors
 * and SaveColorDbToRegistry build the same per-profile key path and use the same value names. The
 * setter methods look up a PersistenceStyle by index, find the matching highlighting style through
 * its classification type, and copy one attribute across.
 */
using A;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
using System;
using System.Linq;
using System.Windows;
using ClassLibrary1;
using System.Windows.Media;
using System.Windows.Controls;
using Microsoft.Win32;
using System.Windows.Documents;
using DoubleA.WaitWindow;
using P = A.D_WriteSupport;
using PMSGblock = P.PMSGblock;
using SConfig = A.PersistenceStyle.SConfig;
using System.Windows.Forms;
using DialogResult = System.Windows.Forms.DialogResult;
using C = ClassLibrary1.Constants;
using HType = A.PersistenceStyle.HType;

namespace Zenrara
{
    /// <summary>
    /// Interaction logic for wpf_Mform.xaml
    /// </summary>
    public partial class wpf_Mform
    {
        /// <summary>
        /// Runs load-time setup in a fixed order: margins, optional collapse of two grid rows, the
        /// two built-in profiles, stored profiles, then applying the first profile. The order
        /// matters because stored profiles are inserted ahead of the built-ins, which changes what
        /// index 0 holds.
        /// </summary>
        private void Window_Loaded()
        {
            EnsureVisualStyles();
            editor.SelectionMarginBackground = Brushes.LightGray;
            // The outlining margin reuses the selection margin brush, so both margins share the
            // same light grey.
            editor.OutliningMarginBackground = editor.SelectionMarginBackground;

            var show_tree = ClassLibrary1.Technical.ParseTree();
            // When ParseTree returns false, both rows are collapsed to zero height rather than
            // removed, so the grid keeps its layout.
            if (show_tree == false)
            {
                this.cae96a3f9b57acd92a2268f40ecaa5cc1.Height = new GridLength(0);
                this.c6fa5c87ac33b7a093a8a26fa58237c81.Height = new GridLength(0);
            }

            // Dark profile; its name comes from Su.f1488 passed through rr.xr rather than from a
            // literal.
            var pristine = Su.f1488(petaby6_expression.e95778);
            var folders = ClassLibrary1.rr.xr(pristine);
            var zenrara = new ColorProfile(folders);
            // One back colour (alpha 255, RGB 0,102,102) sits behind every token category in this
            // profile, while the default background is a separate dark blue (0,0,0x42).
            var backcolor = Color.FromArgb(255, 0, 102, 102).ColorToHtml();
            zenrara.DefaultForeColor = Colors.LightGoldenrodYellow.ColorToHtml();
            zenrara.DefaultBackColor = Color.FromArgb(255, 0, 0, 0x42).ColorToHtml();
            zenrara.LatentForeColor = Colors.Red.ColorToHtml();
            zenrara.LatentBackColor = backcolor;
            zenrara.UniqueForeColor = Color.FromArgb(255, 145, 145, 0).ColorToHtml();
            zenrara.UniqueBackColor = backcolor;
            zenrara.ObservedForeColor = Colors.Orange.ColorToHtml();
            zenrara.ObservedBackColor = backcolor;
            zenrara.ParametersForeColor = Colors.LightCyan.ColorToHtml();
            zenrara.ParametersBackColor = backcolor;
            zenrara.MatchingForeColor = Colors.Gray.ColorToHtml();
            zenrara.MatchingBackColor = backcolor;
            zenrara.CommentsForeColor = Color.FromArgb(255, 0, 255, 0).ColorToHtml();
            zenrara.CommentsBackColor = backcolor;

            var pristine_4 = Su.f1488(petaby6_expression.e95799);
            var folders_5 = ClassLibrary1.rr.xr(pristine_4);
            // Light profile, same pattern: white default background and one shared grey
            // (220,220,220) behind each category.
            var pristline_white = new ColorProfile(folders_5);
            var backcolorwhite = Color.FromArgb(255, 220, 220, 220).ColorToHtml();//lightGrey
            pristline_white.DefaultForeColor = Colors.Black.ColorToHtml();
            pristline_white.DefaultBackColor = Colors.White.ColorToHtml();
            pristline_white.LatentForeColor = Colors.Red.ColorToHtml();
            pristline_white.LatentBackColor = backcolorwhite;
            pristline_white.UniqueForeColor = Color.FromArgb(255, 192, 192, 192).ColorToHtml();
            pristline_white.UniqueBackColor = backcolorwhite;
            pristline_white.ObservedForeColor = Color.FromArgb(255, 0, 0, 255).ColorToHtml();
            pristline_white.ObservedBackColor = backcolorwhite;
            pristline_white.ParametersForeColor = Color.FromArgb(255, 0, 100, 0).ColorToHtml();
            pristline_white.ParametersBackColor = backcolorwhite;
            // Matching text uses the same grey as its own background, so foreground and background
            // are identical for this category.
            pristline_white.MatchingForeColor = Color.FromArgb(255, 220, 220, 220).ColorToHtml();// LightGrey
            pristline_white.MatchingBackColor = backcolorwhite;
            pristline_white.CommentsForeColor = Color.FromArgb(255, 0, 200, 0).ColorToHtml();// lightGreen
            pristline_white.CommentsBackColor = backcolorwhite;

            // Light is added first and dark second, so before stored profiles are read, index 0 is
            // the light profile and index 1 the dark one.
            cee9116b874f6547582b23503b88f0406.Add(pristline_white);
            cee9116b874f6547582b23503b88f0406.Add(zenrara);

            // declared here, readfrom registry
            GetColourSchemes();

            //2014-07-10 A change of colour setting strategy
            // read the last colors the user selected:
            var setting = AppSettings.RegSettings;
            // SetColor's name is passed as the third argument, and the comparison below checks
            // whether the value read equals that same name.
            var lastviewed = setting.GetSetting_Renamed($"{C.u895}style9", "LastViewed", SConfig.SetColor.ToString());
            var config_saved = SConfig.SetColor.ToString() == lastviewed;
            if (config_saved)
            {
                // Trace: if stored profiles "X" then "Y" are read in that order, each is inserted
                // at 0, giving Y, X, light, dark, so Y is applied. With none stored, the light
                // profile is applied.
                EZenraraCode_SetColor(cee9116b874f6547582b23503b88f0406[0]);
            }
        }

        // 2014-04-24
        private void ReadColors(string profile)
        {
            // Loads one stored profile. The key path is built from the name the ColorProfile
            // constructor leaves in p.Name, then every field, Name included, is overwritten from
            // that key. An empty string is passed as the fallback argument to each read.
            ColorProfile p = new ColorProfile(profile);
            var folder = $@"Software\Zenrara-" + C.u895 + p.Name;
            p.Name = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "Name", "");
            p.DefaultBackColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "DefaultBackColor", "");
            p.DefaultForeColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "DefaultForeColor", "");
            p.LatentBackColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "LatentBackColor", "");
            p.LatentForeColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "LatentForeColor", "");
            p.UniqueBackColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "UniqueBackColor", "");
            p.UniqueForeColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "UniqueForeColor", "");
            p.ObservedBackColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "ObservedBackColor", "");
            p.ObservedForeColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "ObservedForeColor", "");

            p.ParametersBackColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "ParametersBackColor", "");
            p.ParametersForeColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "ParametersForeColor", "");
            p.MatchingBackColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "MatchingBackColor", "");
            p.MatchingForeColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "MatchingForeColor", "");
            p.CommentsBackColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "CommentsBackColor", "");
            p.CommentsForeColor = AppSettings.RegSettings.GetSetting_Renamed($@"{folder}", "CommentsForeColor", "");

            // Inserting at 0 puts the most recently read profile ahead of everything already in
            // the list, built-ins included.
            cee9116b874f6547582b23503b88f0406.Insert(0, p);
        }

        // 2014-04-24
        // formerly runcmdinside, frmZenrara
        private void GetColourSchemes()
        {
            // rk starts null, so a failed open leaves it null and the block below is skipped.
            RegistryKey rk = null;
            try
            //  Read color schemes from regestry, if they exist
            {
                // OpenSubKey with one argument opens the key read-only and returns null if it does
                // not exist; the null check below covers that case too.
                rk = Registry.CurrentUser.OpenSubKey(AppSettings.RegSettings.RegistryPathForthisZenraraVersion() + @"style9.A");
            }
            catch (Exception exception)
            {
                // The error is shown in a message box and then swallowed, so loading continues
                // with no stored profiles.
                DialogResult dialogResult = Su.WinformsErrorMessageBox(exception.Message);
            }

            if (rk != null)
            {
                // Each subkey name is treated as one profile name and handed to ReadColors.
                var profiles = rk.GetSubKeyNames(); //Returns an array of strings containing the names of the subkeys of the current key
                foreach (var profile in profiles)
                    ReadColors(profile);
            }// e.o ff rk  not nothing
        }// e o getcolorschemes

        // 2014-04-24 
        private PersistenceStyle GetPersistenceStyle(int hType)
        {
            // Styles is indexed directly, so hType must be a valid index; the setters filter out
            // -1 before calling this.
            PersistenceStyle p = PersistenceStyle.Styles[hType];
            return p;
        } // e o GetPersistenceStyle

        /// <summary>
        /// Maps a style index to the highlighting style registered for that style's classification
        /// type in the ambient registry. The setters below change properties on the returned style
        /// directly rather than registering a new one.
        /// </summary>
        internal IHighlightingStyle EZenraraCode_HightlightingStyle(int hType)
        {
            var registry = ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance;
            IHighlightingStyleRegistry registry2 = registry;
            var style = registry2[PersistenceStyle.Styles[hType].classificationType];
            return style;
        } // EoF EZenraraCode_HightlightingStyle

        internal void EZenraraCode_setBold(int hType)
        {
            // -1 means "no style" and is skipped; any other value goes straight to Styles and to
            // the registry lookup.
            if (hType != -1)
            {
                var style = EZenraraCode_HightlightingStyle(hType);
                // Copies the persisted flag as it is, so false clears bold just as true sets it.
                style.Bold = GetPersistenceStyle(hType).bold;
            }
        }
        internal void EZenraraCode_setItalic(int hType)
        {
            if (hType != -1)
            {
                var style = EZenraraCode_HightlightingStyle(hType);
                style.Italic = GetPersistenceStyle(hType).italic;
            }
        }
        internal void EZenraraCode_setBackColor(HType hType)
        {
            // The HType value is converted to int both for the -1 check and for indexing Styles.
            if (Convert.ToInt32(hType) != -1)
            {
                // When useBackColor is off, Background is set to null, so no earlier colour stays
                // on the style.
                if (GetPersistenceStyle((int)hType).useBackColor == true)
                    EZenraraCode_HightlightingStyle((int)hType).Background = GetPersistenceStyle((int)hType).backColor.HtmlToColorFunction();
                else
                    EZenraraCode_HightlightingStyle((int)hType).Background = null;// default;
            }
        }// eof sub
        internal void EZenraraCode_setForeColor(HType hType)
        {
            if (Convert.ToInt32(hType) != -1)
            {
                // Same rule as the background setter: the stored colour string is converted to a
                // colour only when useForeColor is on; otherwise Foreground is set to null.
                if (GetPersistenceStyle((int)hType).useForeColor == true)
                    EZenraraCode_HightlightingStyle((int)hType).Foreground = GetPersistenceStyle((int)hType).foreColor.HtmlToColorFunction();
                else
                    EZenraraCode_HightlightingStyle((int)hType).Foreground = null;// default;
            }
        }// eof sub

        internal void EZenraraCode_setBorder(HType hType)
        {
            if (Convert.ToInt32(hType) != -1)
            {
                // The border flag maps to either a solid line or no line; no other border kind is
                // used.
                if (GetPersistenceStyle((int)hType).border == true)
                    EZenraraCode_HightlightingStyle((int)hType).BorderKind = ActiproSoftware.Windows.Controls.Rendering.LineKind.Solid;
                else
                    EZenraraCode_HightlightingStyle((int)hType).BorderKind = ActiproSoftware.Windows.Controls.Rendering.LineKind.None;
            }
        }// eof sub

        // 2014-05-21
        // writes colors corresponding to a color scheme to a registry
        internal void SaveColorDbToRegistry(ColorProfile scheme)
        {
            // does not perform implicit read. Arguments are just stored

            var folder = @"Software\Zenrara-" + C.u895 + scheme.Name;
            //store settings
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "Name", scheme.Name);
            // Values go under the same path ReadColors builds (Software\Zenrara-, then C.u895,
            // then the scheme name) and use the same value names, so a profile saved here matches
            // what ReadColors reads back.
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "DefaultBackColor", scheme.DefaultBackColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "DefaultForeColor", scheme.DefaultForeColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "LatentBackColor", scheme.LatentBackColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "LatentForeColor", scheme.LatentForeColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "UniqueBackColor", scheme.UniqueBackColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "UniqueForeColor", scheme.UniqueForeColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "ObservedBackColor", scheme.ObservedBackColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "ObservedForeColor", scheme.ObservedForeColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "ParametersBackColor", scheme.ParametersBackColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "ParametersForeColor", scheme.ParametersForeColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "MatchingBackColor", scheme.MatchingBackColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "MatchingForeColor", scheme.MatchingForeColor);
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "CommentsBackColor", scheme.CommentsBackColor);
            // The strings are passed through exactly as held in the scheme; nothing here converts
            // or checks them.
            AppSettings.RegSettings.SaveSetting_Renamed($@"{folder}", "CommentsForeColor", scheme.CommentsForeColor);

        }// eof sub
    }
}
