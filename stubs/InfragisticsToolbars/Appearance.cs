// Stand-in for the shared Infragistics.Win types (appearances and common values) that the
// program's toolbars and tree use. Written from the callers; no registry here serves the library.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
    /// <summary>How a tool looks (its image), or a named look of a control (its back colour).</summary>
    public class Appearance
    {
        public Appearance() { }
        public Appearance(string key) { Key = key; }
        public string Key { get; }
        public object Image { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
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
