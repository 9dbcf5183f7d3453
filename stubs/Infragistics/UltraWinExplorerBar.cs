// Stand-in for Infragistics.Win.UltraWinExplorerBar: an explorer bar in list-view style shows the container of its selected group,
// with a button per visible group to select it. Groups are found by position or key; styles are plain properties.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinExplorerBar
{
    public enum AnimationSpeed { Default, Slow, Medium, Fast, None }
    public enum GroupStyle { Default, LargeImagesWithText, SmallImagesWithText, ControlContainer, ListView }
    public enum UltraExplorerBarStyle { Default, ExplorerBar, Listbar, OutlookNavigationPane, Toolbox, VisualStudio2005Toolbox }
    public enum UltraExplorerBarViewStyle { Default, Standard, XP, Office2000, Office2003, Office2007, VisualStudio2005 }

    public partial class UltraExplorerBarContainerControl : Panel { }

    public partial class UltraExplorerBarGroup
    {
        private bool visible = true;
        private string text;
        internal UltraExplorerBar Bar;

        public string Key { get; set; }
        public string Text { get => text; set { text = value; Bar?.Arrange(); } }
        public bool Visible { get => visible; set { visible = value; Bar?.Arrange(); } }
        public UltraExplorerBarContainerControl Container { get; set; }
        public string ForceApplyResources { get; set; }
    }

    public partial class GroupsCollection : IEnumerable<UltraExplorerBarGroup>
    {
        private readonly UltraExplorerBar bar;
        internal readonly List<UltraExplorerBarGroup> Items = new List<UltraExplorerBarGroup>();
        internal GroupsCollection(UltraExplorerBar bar) { this.bar = bar; }

        public int Count => Items.Count;
        public UltraExplorerBarGroup this[int index] => Items[index];
        public UltraExplorerBarGroup this[string key] =>
            Items.FirstOrDefault(g => string.Equals(g.Key, key, StringComparison.OrdinalIgnoreCase)) ?? throw new ArgumentException("Group not found: " + key);

        public void AddRange(UltraExplorerBarGroup[] groups)
        {
            foreach (var g in groups) { g.Bar = bar; Items.Add(g); }
            bar.Arrange();
        }

        public IEnumerator<UltraExplorerBarGroup> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class GroupSettings
    {
        public DefaultableBoolean AllowDrag { get; set; }
        public GroupStyle Style { get; set; }
    }

    public partial class ItemSettings
    {
        public DefaultableBoolean Enabled { get; set; }
    }

    public partial class UltraExplorerBar : Control, ISupportInitialize
    {
        private readonly FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true, FlowDirection = FlowDirection.TopDown, WrapContents = false };
        private UltraExplorerBarGroup selected;

        public UltraExplorerBar()
        {
            Groups = new GroupsCollection(this);
            Controls.Add(buttons);
        }

        public GroupsCollection Groups { get; }
        public GroupSettings GroupSettings { get; } = new GroupSettings();
        public ItemSettings ItemSettings { get; } = new ItemSettings();
        public DefaultableBoolean AcceptsFocus { get; set; }
        public AnimationSpeed AnimationSpeed { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public bool ShowDefaultContextMenu { get; set; }
        public UltraExplorerBarStyle Style { get; set; }
        public UltraExplorerBarViewStyle ViewStyle { get; set; }

        /// <summary>The group whose container is shown (the first visible one until another is chosen).</summary>
        public UltraExplorerBarGroup SelectedGroup
        {
            get => selected != null && selected.Visible ? selected : Groups.FirstOrDefault(g => g.Visible);
            set { selected = value; Arrange(); }
        }

        public void BeginInit() { }
        public void EndInit() => Arrange();

        internal void Arrange()
        {
            var current = SelectedGroup;
            buttons.Controls.Clear();
            foreach (var g in Groups)
            {
                if (g.Container != null)
                {
                    g.Container.Dock = DockStyle.Fill;
                    g.Container.Visible = g == current;
                    if (g.Container.Parent != this) Controls.Add(g.Container);
                }
                if (!g.Visible) continue;
                var b = new Button { Text = g.Text ?? g.Key, AutoSize = true, Tag = g };
                b.Click += (s, e) => SelectedGroup = (UltraExplorerBarGroup)((Control)s).Tag;
                buttons.Controls.Add(b);
            }
            current?.Container?.BringToFront();
        }
    }
}
