// Stand-in for the Infragistics toolbars (Infragistics.Win.UltraWinToolbars): the manager, its
// toolbars and dock areas. The manager shows each toolbar as a ToolStrip (the main menu bar as
// a MenuStrip) in the dock area of its side, or at the top of the form it docks within.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Lays each toolbar out as a ToolStrip in the dock area for its side, or straight on the
    /// container when that side has no dock area. It rebuilds every strip whenever tools, toolbars,
    /// dock areas or the container change, but skips this while initializing or while no container
    /// is set.
    /// </summary>
    public class UltraToolbarsManager : Component, ISupportInitialize
    {
        private readonly List<ToolStrip> strips = new List<ToolStrip>();
        private readonly List<UltraToolbarsDockArea> dockAreas = new List<UltraToolbarsDockArea>();
        private Control container;
        private bool initializing, enabled = true;

        public UltraToolbarsManager()
        {
            Tools = new RootToolsCollection(this);
            Toolbars = new ToolbarsCollection(this);
        }

        public UltraToolbarsManager(IContainer components) : this() { components?.Add(this); }

        public RootToolsCollection Tools { get; }
        public ToolbarsCollection Toolbars { get; }
        public ToolbarSettings ToolbarSettings { get; } = new ToolbarSettings();
        public ToolbarEventManager EventManager { get; } = new ToolbarEventManager();
        /// <summary>
        /// This value and the ones below it, up to ShowShortcutsInToolTips, are stored and never
        /// read by this stub. So style, image transparent colour, menu delay and shortcuts in
        /// tooltips have no effect here, unlike in the library.
        /// </summary>
        public RuntimeCustomizationOptions RuntimeCustomizationOptions { get; set; }
        public ToolbarStyle Style { get; set; }
        public int DesignerFlags { get; set; }
        public Type DockWithinContainerBaseType { get; set; }
        public Color ImageTransparentColor { get; set; }
        public int ShowFullMenusDelay { get; set; }
        public bool ShowShortcutsInToolTips { get; set; }

        public bool Enabled
        {
            get { return enabled; }
            set
            {
                enabled = value;
                foreach (ToolStrip s in strips) s.Enabled = value;
            }
        }

        /// <summary>The form whose edges the toolbars dock to.</summary>
        public Control DockWithinContainer
        {
            get { return container; }
            set { container = value; Rebuild(); }
        }

        public event ToolClickEventHandler ToolClick;

        internal void RaiseToolClick(ToolBase tool)
        {
            if (enabled) ToolClick?.Invoke(this, new ToolClickEventArgs(tool));
        }

        /// <summary>The tool shown at a point given in screen coordinates, or null.</summary>
        public ToolBase ToolFromPoint(Point screenPoint)
        {
            foreach (ToolStrip s in strips.Concat(OpenDropDowns()))
            {
                if (!s.Visible) continue;
                ToolStripItem item = s.GetItemAt(s.PointToClient(screenPoint));
                if (item?.Tag is ToolBase) return (ToolBase)item.Tag;
            }
            return null;
        }

        private IEnumerable<ToolStrip> OpenDropDowns()
        {
            var open = new List<ToolStrip>();
            var pending = new Stack<ToolStripItemCollection>(strips.Select(s => s.Items));
            while (pending.Count > 0)
                foreach (ToolStripItem item in pending.Pop())
                {
                    var dd = item as ToolStripDropDownItem;
                    if (dd != null && dd.DropDown.Visible)
                    {
                        open.Add(dd.DropDown);
                        pending.Push(dd.DropDownItems);
                    }
                }
            return open;
        }

        internal void AddDockArea(UltraToolbarsDockArea area)
        {
            if (!dockAreas.Contains(area)) dockAreas.Add(area);
            Rebuild();
        }

        public void BeginInit() { initializing = true; }

        public void EndInit()
        {
            initializing = false;
            Rebuild();
        }

        /// <summary>Shows the toolbars again after tools, toolbars or the container changed.</summary>
        internal void Rebuild()
        {
            if (initializing || container == null) return;
            foreach (ToolStrip s in strips) s.Parent?.Controls.Remove(s);
            strips.Clear();
            foreach (ToolBase t in AllTools()) t.Items.Clear();
            foreach (UltraToolbar bar in Toolbars.OrderByDescending(b => b.DockedRow).ThenByDescending(b => b.DockedColumn))
            {
                ToolStrip strip = bar.IsMainMenuBar ? new MenuStrip() : new ToolStrip { GripStyle = ToolStripGripStyle.Hidden };
                strip.Text = bar.Text;
                strip.Enabled = enabled;
                foreach (ToolBase t in bar.NonInheritedTools)
                {
                    strip.Items.Add(Place(t, bar.IsMainMenuBar));
                }
                UltraToolbarsDockArea area = dockAreas.FirstOrDefault(a => a.DockedPosition == bar.DockedPosition);
                bool sideways = bar.DockedPosition == DockedPosition.Left || bar.DockedPosition == DockedPosition.Right;
                if (sideways) strip.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow;
                strip.Dock = UltraToolbarsDockArea.DockOf(bar.DockedPosition);
                (area ?? container).Controls.Add(strip);
                strips.Add(strip);
            }
            foreach (UltraToolbarsDockArea area in dockAreas)
            {
                var mine = strips.Where(s => s.Parent == area).ToList();
                if (area.Dock == DockStyle.Left || area.Dock == DockStyle.Right) area.Width = mine.Sum(s => s.PreferredSize.Width);
                else area.Height = mine.Sum(s => s.PreferredSize.Height);
            }
        }

        private IEnumerable<ToolBase> AllTools()
        {
            var all = new List<ToolBase>();
            foreach (ToolBase t in Tools) all.Add(t);
            foreach (UltraToolbar b in Toolbars)
                foreach (ToolBase t in b.NonInheritedTools) all.Add(t);
            return all.Concat(all.OfType<PopupMenuTool>().SelectMany(p => p.Tools.Cast<ToolBase>())).ToList();
        }

        /// <summary>The ToolStrip item for one placement of a tool.</summary>
        internal static ToolStripItem Place(ToolBase t, bool inMenu)
        {
            ToolStripItem item = t.CreateItem(inMenu);
            ToolBase root = t.Root;
            item.Tag = root;
            root.Items.Add(item);
            root.UpdateItems();
            int width = t.InstanceProps.Width > 0 ? t.InstanceProps.Width : root.SharedProps.Width;
            if (item is ToolStripControlHost && width > 0) item.Width = width;
            return item;
        }
    }

    public class UltraToolbar
    {
        public UltraToolbar(string key)
        {
            Key = key;
            NonInheritedTools = new NonInheritedTools(this);
        }

        internal UltraToolbarsManager Manager;
        public string Key { get; }
        public string Text { get; set; }
        public int DockedColumn { get; set; }
        public int DockedRow { get; set; }
        public DockedPosition DockedPosition { get; set; } = DockedPosition.Top;
        public bool IsMainMenuBar { get; set; }
        /// <summary>
        /// Only stored: this stub never floats a toolbar, and every bar is docked to a side of the
        /// form.
        /// </summary>
        public Point FloatingLocation { get; set; }
        public Size FloatingSize { get; set; }
        public NonInheritedTools NonInheritedTools { get; }
    }

    public class ToolbarsCollection : IEnumerable<UltraToolbar>
    {
        private readonly List<UltraToolbar> bars = new List<UltraToolbar>();
        private readonly UltraToolbarsManager manager;

        internal ToolbarsCollection(UltraToolbarsManager manager) { this.manager = manager; }

        public UltraToolbar this[string key] => bars.First(b => string.Equals(b.Key, key, StringComparison.OrdinalIgnoreCase));

        public void AddRange(UltraToolbar[] range)
        {
            foreach (UltraToolbar b in range)
            {
                b.Manager = manager;
                bars.Add(b);
            }
            manager.Rebuild();
        }

        public IEnumerator<UltraToolbar> GetEnumerator() => bars.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => bars.GetEnumerator();
    }

    /// <summary>The strip along one side of the form that holds that side's toolbars.</summary>
    public class UltraToolbarsDockArea : Control
    {
        private DockedPosition position;
        private UltraToolbarsManager manager;

        public DockedPosition DockedPosition
        {
            get { return position; }
            set { position = value; Dock = DockOf(value); }
        }

        public UltraToolbarsManager ToolbarsManager
        {
            get { return manager; }
            set { manager = value; manager?.AddDockArea(this); }
        }

        /// <summary>The type's name alone, as the program's help lookup compares it.</summary>
        public override string ToString() => GetType().FullName;

        internal static DockStyle DockOf(DockedPosition p) =>
            p == DockedPosition.Bottom ? DockStyle.Bottom : p == DockedPosition.Left ? DockStyle.Left : p == DockedPosition.Right ? DockStyle.Right : DockStyle.Top;
    }

    /// <summary>
    /// This stub never reads these settings, so toolbars cannot be customized or hidden, and
    /// non-menu strips always hide their grip, whatever is set here.
    /// </summary>
    public class ToolbarSettings
    {
        public DefaultableBoolean AllowCustomize { get; set; }
        public DefaultableBoolean AllowHiding { get; set; }
        public GrabHandleStyle GrabHandleStyle { get; set; }
    }

    /// <summary>Switches events of the manager off and on.</summary>
    public class ToolbarEventManager
    {
        /// <summary>The only event the program switches is ToolValueChanged, which this stand-in never raises.</summary>
        public void SetEnabled(ToolbarEventIds id, bool enabled) { }
    }

    public enum DockedPosition { Top, Bottom, Left, Right }
    public enum GrabHandleStyle { Default, Hidden, None }
    public enum RuntimeCustomizationOptions { Default, None }
    public enum ToolbarEventIds { ToolValueChanged }
    public enum ToolbarStyle { Default, Office2003, OfficeXP }
}
