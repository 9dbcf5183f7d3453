// Stand-in for DevExpress.Utils.Behaviors and DevExpress.Utils.DragDrop (WinForms): a behaviour manager that attaches
// behaviours to controls and components and keeps them for GetBehavior, a registry of behaviour sources, and a
// drag-and-drop behaviour over WinForms drag-and-drop that raises BeginDragDrop/DragOver/DragDrop/EndDragDrop.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.Utils.Behaviors
{
    /// <summary>A behaviour attached to one target (a control or a component such as a grid view).</summary>
    public abstract partial class Behavior
    {
        public object Target { get; private set; }
        public BehaviorManager Manager { get; internal set; }
        internal void AttachTo(object target, object source) { Target = target; OnAttach(source); }
        internal void DetachFrom() { OnDetach(); Target = null; }
        /// <summary>Called when attached; source is the registered behaviour source for the target, or the target itself.</summary>
        protected internal virtual void OnAttach(object source) { }
        protected internal virtual void OnDetach() { }
        protected virtual Behavior Clone() => (Behavior)MemberwiseClone();
        internal Behavior CloneBehavior() => Clone();
    }

    public partial class BehaviorManager : Component, ISupportInitialize
    {
        static readonly List<Tuple<Type, Type, Func<object, object>, Type>> sources = new List<Tuple<Type, Type, Func<object, object>, Type>>();
        readonly List<Tuple<object, Behavior>> attached = new List<Tuple<object, Behavior>>();

        public BehaviorManager() { }
        public BehaviorManager(IContainer container) : this() { container?.Add(this); }

        /// <summary>Registers how a behaviour of type TBehavior finds its source for a target of type TTarget.</summary>
        public static void Register<TTarget, TBehavior, TSource>(Func<TTarget, TSource> createSource)
        {
            lock (sources)
            {
                sources.RemoveAll(t => t.Item1 == typeof(TTarget) && t.Item2 == typeof(TBehavior));
                sources.Add(Tuple.Create(typeof(TTarget), typeof(TBehavior), (Func<object, object>)(o => createSource((TTarget)o)), typeof(TSource)));
            }
        }

        /// <summary>The registered source for a behaviour on a target (the registration for the behaviour's own type and the
        /// most derived target type wins), or null.</summary>
        public static object GetRegisteredSource(Type behaviorType, object target)
        {
            if (target == null) return null;
            Tuple<Type, Type, Func<object, object>, Type> hit;
            lock (sources)
                hit = sources.Where(t => t.Item2.IsAssignableFrom(behaviorType) && t.Item1.IsInstanceOfType(target))
                    .OrderByDescending(t => t.Item2 == behaviorType).ThenByDescending(t => Depth(t.Item1)).FirstOrDefault();
            return hit?.Item3(target);
        }

        static Type RegisteredSourceType(Type behaviorType, object target)
        {
            lock (sources)
                return sources.Where(t => t.Item2 == behaviorType && t.Item1.IsInstanceOfType(target)).OrderByDescending(t => Depth(t.Item1)).Select(t => t.Item4).FirstOrDefault();
        }

        static int Depth(Type t) { int d = 0; for (; t != null; t = t.BaseType) d++; return d; }

        public void Attach<TBehavior>(object target, Action<TBehavior> behaviorSettings = null) where TBehavior : Behavior
        {
            // A behaviour without a parameterless constructor takes (source type, temperature): the source type registered for it.
            var behavior = typeof(TBehavior).GetConstructor(Type.EmptyTypes) != null ? (TBehavior)Activator.CreateInstance(typeof(TBehavior), true)
                : (TBehavior)Activator.CreateInstance(typeof(TBehavior), RegisteredSourceType(typeof(TBehavior), target), null);
            behaviorSettings?.Invoke(behavior);
            AttachBehavior(target, behavior);
        }

        public TBehavior GetBehavior<TBehavior>(object target) where TBehavior : Behavior
            => attached.Where(t => ReferenceEquals(t.Item1, target)).Select(t => t.Item2).OfType<TBehavior>().FirstOrDefault();

        public void SetBehaviors(object target, Behavior[] behaviors)
        {
            foreach (var t in attached.Where(t => ReferenceEquals(t.Item1, target)).ToList()) { t.Item2.DetachFrom(); attached.Remove(t); }
            foreach (var b in behaviors ?? new Behavior[0]) AttachBehavior(target, b.Target == null ? b : b.CloneBehavior());
        }

        void AttachBehavior(object target, Behavior behavior)
        {
            behavior.Manager = this;
            attached.Add(Tuple.Create(target, behavior));
            behavior.AttachTo(target, GetRegisteredSource(behavior.GetType(), target) ?? target);
        }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { foreach (var t in attached) t.Item2.DetachFrom(); attached.Clear(); }
            base.Dispose(disposing);
        }
    }
}

namespace DevExpress.Utils.DragDrop
{
    using DevExpress.Utils.Behaviors;

    [Flags] public enum DragDropActions { None = 0, Copy = 1, Move = 2, Link = 4, All = Copy | Move | Link }
    public enum InsertType { None, Before, After, AsChild }
    public enum DragDropState { None, Succeeded, Failed, Canceled }

    public partial class BeginDragDropEventArgs : CancelEventArgs
    {
        public BeginDragDropEventArgs(object source, object data, DragDropActions allowableActions) { Source = source; Data = data; AllowableActions = allowableActions; }
        public object Source { get; }
        public object Data { get; set; }
        public DragDropActions AllowableActions { get; set; }
        public Image PreviewImage { get; set; }
    }

    public partial class DragDropEventArgs : EventArgs
    {
        public object Source { get; set; }
        public object Target { get; set; }
        public object Data { get; set; }
        public Point Location { get; set; }
        public Keys KeyState { get; set; }
        public DragDropActions Action { get; set; } = DragDropActions.Move;
        public bool AllowDrop { get; set; } = true;
        public bool Handled { get; set; }
        internal Action<DragDropEventArgs> DefaultAction { get; set; }
        /// <summary>Runs the source's own handling of the drop (for a grid view: the source's Drop, if it has one).</summary>
        public void Default() { if (!Handled) { DefaultAction?.Invoke(this); Handled = true; } }
    }

    public partial class DragOverEventArgs : DragDropEventArgs
    {
        public InsertType InsertType { get; set; }
        public Point InsertIndicatorLocation { get; set; }
        public Cursor Cursor { get; set; }
    }

    public partial class EndDragDropEventArgs : EventArgs
    {
        public EndDragDropEventArgs(object source, object target, object data, DragDropState state) { Source = source; Target = target; Data = data; State = state; }
        public object Source { get; }
        public object Target { get; }
        public object Data { get; }
        public DragDropState State { get; }
    }

    public delegate void BeginDragDropEventHandler(object sender, BeginDragDropEventArgs e);
    public delegate void DragOverEventHandler(object sender, DragOverEventArgs e);
    public delegate void DragDropEventHandler(object sender, DragDropEventArgs e);
    public delegate void EndDragDropEventHandler(object sender, EndDragDropEventArgs e);

    /// <summary>Designer component whose handlers every behaviour created with it raises too.</summary>
    public partial class DragDropEvents : Component
    {
        public DragDropEvents() { }
        public DragDropEvents(IContainer container) : this() { container?.Add(this); }
        public event BeginDragDropEventHandler BeginDragDrop;
        public event DragOverEventHandler DragOver;
        public event DragDropEventHandler DragDrop;
        public event EndDragDropEventHandler EndDragDrop;
        internal void RaiseBegin(object s, BeginDragDropEventArgs e) => BeginDragDrop?.Invoke(s, e);
        internal void RaiseOver(object s, DragOverEventArgs e) => DragOver?.Invoke(s, e);
        internal void RaiseDrop(object s, DragDropEventArgs e) => DragDrop?.Invoke(s, e);
        internal void RaiseEnd(object s, EndDragDropEventArgs e) => EndDragDrop?.Invoke(s, e);
    }

    /// <summary>Drags from and drops onto the target's control (a control, or a view's GridControl) through WinForms drag-and-drop.</summary>
    public partial class DragDropBehavior : Behavior
    {
        Type sourceType;
        DragDropEvents events;
        Control control;
        Point downAt;
        bool pressed;
        object dragData;

        public DragDropBehavior() { }
        public static DragDropBehavior Create(Type dragDropSourceType, bool allowDrop = true, bool allowDrag = true, bool insertIndicatorVisible = true, bool previewVisible = true, DragDropEvents events = null)
            => new DragDropBehavior { sourceType = dragDropSourceType, AllowDrop = allowDrop, AllowDrag = allowDrag, InsertIndicatorVisible = insertIndicatorVisible, PreviewVisible = previewVisible, events = events };

        public bool AllowDrop { get; set; } = true;
        public bool AllowDrag { get; set; } = true;
        public bool InsertIndicatorVisible { get; set; }
        public bool PreviewVisible { get; set; }
        /// <summary>The drag-drop source made for the target from the type given to Create.</summary>
        public object Source { get; private set; }

        public event BeginDragDropEventHandler BeginDragDrop;
        public event DragOverEventHandler DragOver;
        public event DragDropEventHandler DragDrop;
        public event EndDragDropEventHandler EndDragDrop;

        protected internal override void OnAttach(object source)
        {
            if (sourceType != null)
            {
                try { Source = Activator.CreateInstance(sourceType, Target); } catch (MissingMethodException) { Source = null; }
            }
            control = Target as Control ?? Target?.GetType().GetProperty("GridControl")?.GetValue(Target) as Control;
            if (control == null) return;
            Hook(control);
            control.ControlAdded += OnChildAdded;
        }

        protected internal override void OnDetach()
        {
            if (control == null) return;
            control.ControlAdded -= OnChildAdded;
            Unhook(control);
            control = null;
        }

        void OnChildAdded(object sender, ControlEventArgs e) => Hook(e.Control);

        void Hook(Control c)
        {
            c.AllowDrop = AllowDrop;
            c.MouseDown += OnMouseDown; c.MouseMove += OnMouseMove; c.MouseUp += OnMouseUp;
            c.DragOver += OnDragOver; c.DragDrop += OnDragDrop;
            foreach (Control child in c.Controls) Hook(child);
        }

        void Unhook(Control c)
        {
            c.MouseDown -= OnMouseDown; c.MouseMove -= OnMouseMove; c.MouseUp -= OnMouseUp;
            c.DragOver -= OnDragOver; c.DragDrop -= OnDragDrop;
            foreach (Control child in c.Controls) Unhook(child);
        }

        void OnMouseDown(object sender, MouseEventArgs e) { pressed = e.Button == MouseButtons.Left; downAt = e.Location; }
        void OnMouseUp(object sender, MouseEventArgs e) => pressed = false;
        void OnMouseMove(object sender, MouseEventArgs e)
        {
            if (!pressed || !AllowDrag) return;
            var d = SystemInformation.DragSize;
            if (Math.Abs(e.X - downAt.X) < d.Width && Math.Abs(e.Y - downAt.Y) < d.Height) return;
            pressed = false;
            DoDragDrop((Control)sender, Source ?? Target);
        }

        /// <summary>Runs one drag from the control: BeginDragDrop (cancellable), the WinForms drag loop, then EndDragDrop.</summary>
        public DragDropState DoDragDrop(Control from, object data)
        {
            var begin = new BeginDragDropEventArgs(Target, data, DragDropActions.Move);
            BeginDragDrop?.Invoke(this, begin);
            events?.RaiseBegin(this, begin);
            if (begin.Cancel) { RaiseEnd(begin.Data, DragDropState.Canceled); return DragDropState.Canceled; }
            dragData = begin.Data;
            var result = from.DoDragDrop(new DataObject(typeof(DragDropBehavior).FullName, this), ToEffects(begin.AllowableActions));
            var state = result == DragDropEffects.None ? DragDropState.Failed : DragDropState.Succeeded;
            RaiseEnd(dragData, state);
            dragData = null;
            return state;
        }

        void RaiseEnd(object data, DragDropState state)
        {
            var end = new EndDragDropEventArgs(Target, Target, data, state);
            EndDragDrop?.Invoke(this, end);
            events?.RaiseEnd(this, end);
        }

        static DragDropEffects ToEffects(DragDropActions a) => (DragDropEffects)(((a & DragDropActions.Copy) != 0 ? 1 : 0) | ((a & DragDropActions.Move) != 0 ? 2 : 0) | ((a & DragDropActions.Link) != 0 ? 4 : 0));

        DragDropBehavior Dragged(DragEventArgs e) => e.Data?.GetData(typeof(DragDropBehavior).FullName) as DragDropBehavior;

        void Fill(DragDropEventArgs a, DragEventArgs e, DragDropBehavior from)
        {
            a.Source = from.Target; a.Target = Target; a.Data = from.dragData;
            a.Location = control.PointToClient(new Point(e.X, e.Y)); a.KeyState = (Keys)e.KeyState;
        }

        void OnDragOver(object sender, DragEventArgs e)
        {
            var from = Dragged(e);
            if (from == null || !AllowDrop) { e.Effect = DragDropEffects.None; return; }
            var a = new DragOverEventArgs();
            Fill(a, e, from);
            DragOver?.Invoke(this, a);
            events?.RaiseOver(this, a);
            if (a.Cursor != null) Cursor.Current = a.Cursor;
            e.Effect = a.AllowDrop ? ToEffects(a.Action) & e.AllowedEffect : DragDropEffects.None;
        }

        void OnDragDrop(object sender, DragEventArgs e)
        {
            var from = Dragged(e);
            if (from == null || !AllowDrop) return;
            var a = new DragDropEventArgs();
            Fill(a, e, from);
            var drop = Source?.GetType().GetMethod("Drop", new[] { typeof(DragDropEventArgs) });
            if (drop != null) a.DefaultAction = x => drop.Invoke(Source, new object[] { x });
            DragDrop?.Invoke(this, a);
            events?.RaiseDrop(this, a);
            a.Default();
        }
    }
}
