// Stand-in for DevExpress XtraBars Docking and Docking2010 (WinForms): DockManager/DockPanel as plain docked panels (a DockPanel's
// `Dock` takes a DockingStyle and docks the WinForms panel the same way), DocumentManager/TabbedView as plain component trees,
// WindowsUI FlyoutAction/FlyoutCommand and Customization.FlyoutDialog as a plain modal window with one button per command.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraBars.Docking
{
    public enum DockingStyle { Float, Top, Bottom, Left, Right, Fill }
    public enum DockVisibility { Visible, Hidden, AutoHide }

    public partial class DockPanelOptions
    {
        public bool ShowCloseButton { get; set; } = true;
        /// <summary>
        /// Neither option is read: this panel draws no caption or buttons, whereas a DevExpress
        /// DockPanel shows them in its caption bar.
        /// </summary>
        public bool ShowMaximizeButton { get; set; } = true;
    }

    public partial class ControlContainer : Panel
    {
        public ControlContainer() { Dock = DockStyle.Fill; }
    }

    public partial class AutoHideContainer : Panel { }

    public partial class DockPanel : Panel
    {
        public DockPanel() { }
        DockingStyle dock = DockingStyle.Float;

        /// <summary>Docks the panel as WinForms docks a control: Float leaves it undocked.</summary>
        public new DockingStyle Dock
        {
            get => dock;
            set
            {
                dock = value;
                base.Dock = value == DockingStyle.Top ? DockStyle.Top : value == DockingStyle.Bottom ? DockStyle.Bottom
                    : value == DockingStyle.Left ? DockStyle.Left : value == DockingStyle.Right ? DockStyle.Right
                    : value == DockingStyle.Fill ? DockStyle.Fill : DockStyle.None;
            }
        }
        public Guid ID { get; set; }
        public DockPanelOptions Options { get; } = new DockPanelOptions();
        public Size OriginalSize { get; set; }
        public DockingStyle SavedDock { get; set; }
        public int SavedIndex { get; set; }
        public DockPanel SavedParent { get; set; }
        public bool FloatVertical { get; set; }
        bool tabbed;
        /// <summary>A panel shown as a tabbed document fills the form's remaining area.</summary>
        public bool DockedAsTabbedDocument { get => tabbed; set { tabbed = value; if (value) base.Dock = DockStyle.Fill; } }
        DockVisibility visibility;
        /// <summary>
        /// Only Hidden hides the panel: AutoHide leaves it docked and visible here, whereas
        /// DevExpress collapses it into a tab on the form's edge.
        /// </summary>
        public DockVisibility Visibility { get => visibility; set { visibility = value; Visible = value != DockVisibility.Hidden; } }
        public void Close() { Visibility = DockVisibility.Hidden; }
    }

    public partial class DockPanelCollection : Collection<DockPanel>
    {
        public void AddRange(DockPanel[] panels) { foreach (var p in panels) Add(p); }
    }

    public partial class AutoHideContainerCollection : Collection<AutoHideContainer>
    {
        public void AddRange(AutoHideContainer[] containers) { foreach (var c in containers) Add(c); }
    }

    public partial class DockManager : Component, ISupportInitialize
    {
        public DockManager() { }
        public DockManager(IContainer container) { container?.Add(this); }
        public ContainerControl Form { get; set; }
        public DockPanelCollection RootPanels { get; } = new DockPanelCollection();
        public AutoHideContainerCollection AutoHideContainers { get; } = new AutoHideContainerCollection();
        public List<string> TopZIndexControls { get; } = new List<string>();

        /// <summary>Removes the panel from the manager and from the form.</summary>
        public void RemovePanel(DockPanel panel)
        {
            RootPanels.Remove(panel);
            panel.Parent?.Controls.Remove(panel);
            panel.Dispose();
        }
        /// <summary>
        /// Empty, so layout is not suspended while the designer code adds panels; only EndInit acts
        /// in this stub.
        /// </summary>
        public void BeginInit() { }

        /// <summary>Puts root panels that no designer line added (tabbed documents) on the form, a tabbed document in front so it fills.</summary>
        public void EndInit()
        {
            if (Form == null) return;
            foreach (var panel in RootPanels.Where(p => p.Parent == null))
            {
                Form.Controls.Add(panel);
                if (panel.DockedAsTabbedDocument) panel.BringToFront();
            }
        }
    }
}

namespace DevExpress.XtraBars.Docking2010
{
    public partial class ViewCollection : Collection<Views.BaseView>
    {
        public void AddRange(Views.BaseView[] views) { foreach (var v in views) Add(v); }
    }

    public partial class DocumentManager : Component, ISupportInitialize
    {
        public DocumentManager() { }
        public DocumentManager(IContainer container) { container?.Add(this); }
        public ContainerControl ContainerControl { get; set; }
        public Views.BaseView View { get; set; }
        public ViewCollection ViewCollection { get; } = new ViewCollection();
        public void BeginInit() { }
        /// <summary>
        /// Empty: the view, groups and documents are only held, never shown, whereas DevExpress
        /// builds the tabbed document area from them.
        /// </summary>
        public void EndInit() { }
    }
}

namespace DevExpress.XtraBars.Docking2010.Views
{
    public partial class BaseView : Component, ISupportInitialize
    {
        public BaseView() { }
        public BaseView(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public partial class BaseDocument : Component, ISupportInitialize
    {
        public BaseDocument() { }
        public BaseDocument(IContainer container) { container?.Add(this); }
        public string ControlName { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraBars.Docking2010.Views.Tabbed
{
    public partial class DocumentProperties
    {
        public Utils.DefaultBoolean AllowClose { get; set; }
        public Utils.DefaultBoolean AllowFloat { get; set; }
        public Utils.DefaultBoolean AllowFloatOnDoubleClick { get; set; }
        public Utils.DefaultBoolean ShowPinButton { get; set; }
    }

    public partial class Document : BaseDocument
    {
        public Document() { }
        public Document(IContainer container) : base(container) { }
        public Point? FloatLocation { get; set; }
        public Size? FloatSize { get; set; }
        public DocumentProperties Properties { get; } = new DocumentProperties();
    }

    public partial class DocumentCollection : Collection<Document>
    {
        public void AddRange(Document[] documents) { foreach (var d in documents) Add(d); }
    }

    public partial class DocumentGroup : Component, ISupportInitialize
    {
        public DocumentGroup() { }
        public DocumentGroup(IContainer container) { container?.Add(this); }
        public DocumentCollection Items { get; } = new DocumentCollection();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public partial class DocumentGroupCollection : Collection<DocumentGroup>
    {
        public void AddRange(DocumentGroup[] groups) { foreach (var g in groups) Add(g); }
    }

    public partial class BaseDocumentCollection : Collection<BaseDocument>
    {
        public void AddRange(BaseDocument[] documents) { foreach (var d in documents) Add(d); }
    }

    public partial class DockingContainerCollection : Collection<DockingContainer>
    {
        public void AddRange(DockingContainer[] nodes) { foreach (var n in nodes) Add(n); }
    }

    public partial class DockingContainer
    {
        public DocumentGroup Element { get; set; }
        public DockingContainerCollection Nodes { get; } = new DockingContainerCollection();
    }

    public partial class TabbedView : BaseView
    {
        public TabbedView() { }
        public TabbedView(IContainer container) : base(container) { }
        public DocumentGroupCollection DocumentGroups { get; } = new DocumentGroupCollection();
        public BaseDocumentCollection Documents { get; } = new BaseDocumentCollection();
        public DockingContainer RootContainer { get; } = new DockingContainer();
    }
}

namespace DevExpress.XtraBars.Docking2010.Views.WindowsUI
{
    public partial class FlyoutCommand
    {
        public FlyoutCommand() { }
        public string Text { get; set; }
        public DialogResult Result { get; set; }
        public static FlyoutCommand OK => new FlyoutCommand { Text = "OK", Result = DialogResult.OK };
        public static FlyoutCommand Cancel => new FlyoutCommand { Text = "Cancel", Result = DialogResult.Cancel };
    }

    public partial class FlyoutAction
    {
        public string Caption { get; set; }
        public IList<FlyoutCommand> Commands { get; } = new List<FlyoutCommand>();
    }
}

namespace DevExpress.XtraBars.Docking2010.Customization
{
    using DevExpress.XtraBars.Docking2010.Views.WindowsUI;

    public partial class FlyoutInfo
    {
        public FlyoutAction Action { get; set; }
    }

    /// <summary>A plain modal window: the action's caption, the flyout control and one button per command (a click closes it with the command's Result).</summary>
    public partial class FlyoutDialog : Form
    {
        public FlyoutDialog(Form owner, FlyoutAction action)
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor, true); // callers give the dialog a transparent back colour
            Owner = owner;
            Info = new FlyoutInfo { Action = action };
            StartPosition = owner != null ? FormStartPosition.CenterParent : FormStartPosition.CenterScreen;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            Text = action?.Caption;
        }
        public FlyoutInfo Info { get; }
        public Control FlyoutControl { get; set; }

        FlowLayoutPanel buttons;
        protected override void OnLoad(EventArgs e)
        {
            if (buttons != null) { base.OnLoad(e); return; } // shown again: its control and buttons are in place
            buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            foreach (var command in (Info.Action?.Commands ?? new List<FlyoutCommand>()).Reverse())
            {
                var b = new Button { Text = command.Text, DialogResult = command.Result, AutoSize = true };
                buttons.Controls.Add(b);
            }
            if (FlyoutControl != null)
            {
                ClientSize = new Size(Math.Max(FlyoutControl.Width, 200), FlyoutControl.Height + 40);
                FlyoutControl.Dock = DockStyle.Fill;
                Controls.Add(FlyoutControl);
            }
            Controls.Add(buttons);
            base.OnLoad(e);
        }
    }
}
