// Stand-in for the shared Infragistics.Win types (appearances and common values) that the
// program's toolbars and tree use. Written from the callers; no registry here serves the library.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
    /// <summary>How a tool or node looks: its image (an Image or an image-list index) and colours.</summary>
    public class AppearanceBase
    {
        public object Image { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
    }

    public class Appearance : AppearanceBase
    {
        public Appearance() { }
        public Appearance(string key) { Key = key; }
        public string Key { get; }
    }

    /// <summary>Named appearances of a control.</summary>
    public class AppearancesCollection
    {
        private readonly Dictionary<string, Appearance> byKey = new Dictionary<string, Appearance>(StringComparer.OrdinalIgnoreCase);

        public Appearance Add(string key)
        {
            var a = new Appearance(key);
            byKey[key] = a;
            return a;
        }

        public Appearance this[string key]
        {
            get
            {
                Appearance a;
                return byKey.TryGetValue(key, out a) ? a : null;
            }
        }
    }

    public enum DefaultableBoolean { Default, False }

    public enum UIElementBorderStyle { Default, None }
}
