// Stand-in for Infragistics.Win.UltraWinToolbars: the toolbars manager's tools and ribbon tabs/groups with their captions, which
// the dictionary translates. Nothing is drawn: it is a component holding the collections.
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinToolbars
{
    public partial class SharedProps
    {
        public string Caption { get; set; }
    }

    public partial class ToolBase
    {
        public ToolBase(string key) { Key = key; }
        public string Key { get; }
        public SharedProps SharedProps { get; } = new SharedProps();
    }

    public partial class ToolsCollection : Collection<ToolBase> { }

    public partial class RibbonGroup
    {
        public RibbonGroup(string key) { Key = key; }
        public string Key { get; }
        public string Caption { get; set; }
    }

    public partial class RibbonTab
    {
        public RibbonTab(string key) { Key = key; }
        public string Key { get; }
        public string Caption { get; set; }
        public Collection<RibbonGroup> Groups { get; } = new Collection<RibbonGroup>();
    }

    public partial class Ribbon
    {
        /// <summary>
        /// Tabs here, like a tab's Groups, are found by position only, whereas the Infragistics
        /// collections also look up tabs and groups by key.
        /// </summary>
        public Collection<RibbonTab> Tabs { get; } = new Collection<RibbonTab>();
    }

    public partial class UltraToolbarsManager : Component
    {
        public UltraToolbarsManager() { }
        public UltraToolbarsManager(IContainer container) { container?.Add(this); }
        public ToolsCollection Tools { get; } = new ToolsCollection();
        public Ribbon Ribbon { get; } = new Ribbon();
    }
}
