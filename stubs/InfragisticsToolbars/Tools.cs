// Stand-in for the Infragistics toolbars (Infragistics.Win.UltraWinToolbars): the tools. A tool
// defined in the manager's Tools is the root of its key; the tools of the same key placed on
// toolbars and menus share its SharedProps and Checked state. Each placement becomes a
// ToolStrip item; clicking it raises the manager's ToolClick with the root tool.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Each placement of a tool becomes a ToolStrip item made by CreateItem and recorded on the
    /// root tool of its key. UpdateItems refreshes that item from the root's shared properties, and
    /// its clicks go through the root to the manager's ToolClick.
    /// </summary>
    public class ToolBase
    {
        private readonly SharedProps ownProps;
        internal object Parent; // the manager, a toolbar or a popup menu
        internal readonly List<ToolStripItem> Items = new List<ToolStripItem>();

        protected ToolBase(string key)
        {
            Key = key;
            ownProps = new SharedProps(this);
            InstanceProps = new InstanceProps();
        }

        public string Key { get; }

        /// <summary>The properties every tool of this key shares.</summary>
        public SharedProps SharedProps => Root.ownProps;

        /// <summary>The properties as the designers set them on the root tool.</summary>
        public SharedProps SharedPropsInternal => SharedProps;

        public InstanceProps InstanceProps { get; }

        internal UltraToolbarsManager Manager
        {
            get
            {
                object p = Parent;
                if (p is UltraToolbarsManager) return (UltraToolbarsManager)p;
                if (p is UltraToolbar) return ((UltraToolbar)p).Manager;
                return (p as ToolBase)?.Manager;
            }
        }

        internal ToolBase Root
        {
            get
            {
                UltraToolbarsManager m = Manager;
                ToolBase root = m == null || m == Parent ? null : m.Tools.Find(Key);
                return root ?? this;
            }
        }

        /// <summary>Brings every placed item of this tool in line with the shared properties.</summary>
        internal virtual void UpdateItems()
        {
            SharedProps p = ownProps;
            foreach (ToolStripItem item in Items)
            {
                if (!(item is ToolStripControlHost)) item.Text = p.Caption ?? "";
                item.ToolTipText = (p.ToolTipText ?? p.Caption ?? "").Replace("&", "");
                item.Enabled = p.Enabled;
                item.Visible = p.Visible;
                Image image = (p.AppearancesSmall.Appearance?.Image ?? p.AppearancesLarge.Appearance?.Image) as Image;
                if (!(item is ToolStripControlHost)) item.Image = image;
                // The art may be blank placeholders, so toolbar buttons show their caption beside the image.
                if (item is ToolStripButton || item is ToolStripDropDownButton)
                    item.DisplayStyle = image == null ? ToolStripItemDisplayStyle.Text
                        : p.DisplayStyle == ToolDisplayStyle.ImageOnlyOnToolbars || string.IsNullOrEmpty(p.Caption) ? ToolStripItemDisplayStyle.Image
                        : ToolStripItemDisplayStyle.ImageAndText;
                var menuItem = item as ToolStripMenuItem;
                if (menuItem != null && menuItem.DropDownItems.Count == 0)
                {
                    try { menuItem.ShortcutKeys = (Keys)p.Shortcut; }
                    catch (Exception) { menuItem.ShortcutKeys = Keys.None; }
                }
            }
        }

        /// <summary>Makes the ToolStrip item that shows this tool, on a toolbar or in a menu.</summary>
        internal virtual ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripItem item = inMenu ? (ToolStripItem)new ToolStripMenuItem() : new ToolStripButton();
            item.Click += (s, e) => Root.OnClick();
            return item;
        }

        internal virtual void OnClick() => Manager?.RaiseToolClick(this);
    }

    public class ButtonTool : ToolBase
    {
        public ButtonTool(string key) : base(key) { }
    }

    /// <summary>A button that stays pressed (or checked, in a menu) until clicked again.</summary>
    public class StateButtonTool : ToolBase
    {
        private bool isChecked;

        /// <summary>
        /// The option set key is dropped, so buttons of one option set do not uncheck each other
        /// here as they do in the library.
        /// </summary>
        public StateButtonTool(string key, string optionSetKey) : base(key) { }

        public bool Checked
        {
            get { return ((StateButtonTool)Root).isChecked; }
            set
            {
                var root = (StateButtonTool)Root;
                if (root.isChecked == value) return;
                root.isChecked = value;
                root.UpdateItems();
                // A change of state is a click: the manager raises ToolClick, also when code sets it.
                root.Manager?.RaiseToolClick(root);
            }
        }

        internal override void UpdateItems()
        {
            base.UpdateItems();
            foreach (ToolStripItem item in Items)
            {
                if (item is ToolStripButton) ((ToolStripButton)item).Checked = isChecked;
                if (item is ToolStripMenuItem) ((ToolStripMenuItem)item).Checked = isChecked;
            }
        }

        internal override void OnClick()
        {
            Checked = !Checked;
        }
    }

    public class LabelTool : ToolBase
    {
        public LabelTool(string key) : base(key) { }

        internal override ToolStripItem CreateItem(bool inMenu) => new ToolStripLabel();
    }

    /// <summary>A tool that shows a control of the form (found by ControlName) on a toolbar.</summary>
    public class ControlContainerTool : ToolBase
    {
        public ControlContainerTool(string key) : base(key) { }

        private Control control;

        public string ControlName { get; set; }

        internal override ToolStripItem CreateItem(bool inMenu)
        {
            Control container = Manager?.DockWithinContainer;
            if (control == null && !string.IsNullOrEmpty(ControlName) && container != null)
                control = container.Controls.Find(ControlName, true).FirstOrDefault();
            return control == null ? (ToolStripItem)new ToolStripLabel() : new ToolStripControlHost(control);
        }
    }

    public class PopupMenuTool : ToolBase
    {
        public PopupMenuTool(string key) : base(key) { Tools = new ToolsCollection(this); }

        /// <summary>The tools of the menu (those of the root menu tool are shown).</summary>
        public ToolsCollection Tools { get; }

        internal override ToolStripItem CreateItem(bool inMenu)
        {
            var menu = (PopupMenuTool)Root;
            ToolStripDropDownItem item = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem() : new ToolStripDropDownButton();
            foreach (ToolBase t in menu.Tools)
            {
                item.DropDownItems.Add(UltraToolbarsManager.Place(t, true));
            }
            return item;
        }

        internal override void OnClick() { }
    }

    public class SharedProps
    {
        private readonly ToolBase tool;
        private string caption, toolTipText;
        private bool enabled = true, visible = true;
        private Shortcut shortcut;

        internal SharedProps(ToolBase tool)
        {
            this.tool = tool;
            AppearancesSmall = new ToolAppearances(tool);
            AppearancesLarge = new ToolAppearances(tool);
        }

        public string Caption { get { return caption; } set { caption = value; tool.UpdateItems(); } }
        public string ToolTipText { get { return toolTipText; } set { toolTipText = value; tool.UpdateItems(); } }
        public bool Enabled { get { return enabled; } set { enabled = value; tool.UpdateItems(); } }
        public bool Visible { get { return visible; } set { visible = value; tool.UpdateItems(); } }
        public Shortcut Shortcut { get { return shortcut; } set { shortcut = value; tool.UpdateItems(); } }
        public string Category { get; set; }
        public object Tag { get; set; }
        public int Width { get; set; }
        public ToolDisplayStyle DisplayStyle { get; set; }
        public ToolAppearances AppearancesSmall { get; }
        public ToolAppearances AppearancesLarge { get; }
    }

    public class InstanceProps
    {
        public int Width { get; set; }
    }

    public class ToolAppearances
    {
        private readonly ToolBase tool;
        private Appearance appearance;

        internal ToolAppearances(ToolBase tool) { this.tool = tool; }

        public Appearance Appearance
        {
            get { return appearance; }
            set { appearance = value; tool.UpdateItems(); }
        }
    }

    public class ToolsCollectionBase : IEnumerable
    {
        private readonly List<ToolBase> tools = new List<ToolBase>();
        private readonly object owner;

        internal ToolsCollectionBase(object owner) { this.owner = owner; }

        public int Count => tools.Count;
        public ToolBase this[int index] => tools[index];
        public ToolBase this[string key] => Find(key) ?? throw new KeyNotFoundException(key);

        internal ToolBase Find(string key) => tools.FirstOrDefault(t => string.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase));

        public void AddRange(ToolBase[] range)
        {
            foreach (ToolBase t in range)
            {
                t.Parent = owner;
                tools.Add(t);
            }
            ((owner as UltraToolbarsManager) ?? (owner as UltraToolbar)?.Manager ?? (owner as ToolBase)?.Manager)?.Rebuild();
        }

        public ToolEnumerator GetEnumerator() => new ToolEnumerator(tools);
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ToolEnumerator : IEnumerator
    {
        private readonly List<ToolBase> tools;
        private int index = -1;

        internal ToolEnumerator(List<ToolBase> tools) { this.tools = tools; }

        public ToolBase Current => tools[index];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++index < tools.Count;
        public void Reset() { index = -1; }
    }

    public class RootToolsCollection : ToolsCollectionBase
    {
        internal RootToolsCollection(UltraToolbarsManager owner) : base(owner) { }
    }

    public class ToolsCollection : ToolsCollectionBase
    {
        internal ToolsCollection(PopupMenuTool owner) : base(owner) { }
    }

    public class NonInheritedTools : ToolsCollectionBase
    {
        internal NonInheritedTools(UltraToolbar owner) : base(owner) { }
    }

    public class ToolClickEventArgs : EventArgs
    {
        public ToolClickEventArgs(ToolBase tool) { Tool = tool; }
        public ToolBase Tool { get; }
    }

    public delegate void ToolClickEventHandler(object sender, ToolClickEventArgs e);

    public enum ToolDisplayStyle { Default, ImageOnlyOnToolbars }
}
