// Stand-in for DevExpress XtraTab (WinForms): XtraTabControl over WinForms' TabControl, with pages that can be hidden (PageVisible).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraTab
{
    /// <summary>Tab control over WinForms' TabControl; pages are XtraTabPage (TabPage). PageVisible=False takes a page out of the tab strip.</summary>
    public partial class XtraTabControl : TabControl, ISupportInitialize
    {
        public new XtraTabPageCollection TabPages => new XtraTabPageCollection(this);
        public XtraTabPage SelectedTabPage { get => SelectedTab as XtraTabPage; set { if (value != null) SelectedTab = value; } }
        internal readonly List<XtraTabPage> allPages = new List<XtraTabPage>();
        /// <summary>
        /// BeginInit and EndInit are empty in this stub, so nothing is deferred during
        /// initialization, unlike DevExpress, where the control holds back layout updates until
        /// EndInit.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
        internal void UpdateVisible(XtraTabPage page)
        {
            if (!allPages.Contains(page)) return;
            if (page.PageVisible && !base.TabPages.Contains(page))
            {
                int pos = allPages.Where(p => p.PageVisible).ToList().IndexOf(page);
                base.TabPages.Insert(Math.Min(pos, base.TabPages.Count), page);
            }
            else if (!page.PageVisible && base.TabPages.Contains(page)) base.TabPages.Remove(page);
        }
    }

    public partial class XtraTabPageCollection
    {
        readonly XtraTabControl owner;
        public XtraTabPageCollection(XtraTabControl owner) { this.owner = owner; }
        public void Add(XtraTabPage page) { owner.allPages.Add(page); page.Owner = owner; if (page.PageVisible) owner.Controls.Add(page); }
        public void AddRange(XtraTabPage[] pages) { foreach (var p in pages) Add(p); }
        public void Remove(XtraTabPage page) { owner.allPages.Remove(page); owner.Controls.Remove(page); }
        public int Count => owner.allPages.Count;
        public XtraTabPage this[int index] => owner.allPages[index];
        public IEnumerator<XtraTabPage> GetEnumerator() => owner.allPages.GetEnumerator();
    }

    public partial class XtraTabPage : TabPage
    {
        bool visible = true;
        internal XtraTabControl Owner;
        public XtraTabPageImageOptions ImageOptions { get; } = new XtraTabPageImageOptions();
        public bool PageVisible { get => visible; set { visible = value; Owner?.UpdateVisible(this); } }
    }

    public partial class XtraTabPageImageOptions { public Image Image { get; set; } }
}
