// Stand-in for DevExpress XtraScheduler (WinForms): SchedulerStorage/SchedulerDataStorage keep appointments and resources bound to
// their data source through the mappings and custom field mappings (read on load, written back on insert/change/delete, ids
// committed), and raise the appointment events; SchedulerControl shows the appointments as a plain list (ListView) with popup
// menus, an edit form and a print preview of the list; views and their settings are plain properties.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Utils.Menu;
using DevExpress.XtraScheduler.Printing;

namespace DevExpress.XtraScheduler
{
    public enum SchedulerViewType { Day, Week, Month, Timeline, WorkWeek, FullWeek, Gantt, Agenda, Year }
    public enum SchedulerGroupType { None, Date, Resource }
    public enum UsedAppointmentType { None, Recurring, NonRecurring, All, Custom }
    public enum AllowDisplayAppointmentForm { Auto, Always, Never }
    public enum AppointmentContinueArrowDisplayType { Auto, Arrow, Never }
    public enum AppointmentType { Normal, Pattern, Occurrence, ChangedOccurrence, DeletedOccurrence }
    public enum SchedulerMenuItemId { Custom, DefaultMenu, AppointmentMenu, NewAppointment, OpenAppointment, DeleteAppointment, PrintAppointment }

    public interface IPersistentObject
    {
        object Id { get; }
        bool IsDisposed { get; }
    }

    public delegate void PersistentObjectCancelEventHandler(object sender, PersistentObjectCancelEventArgs e);
    public delegate void PersistentObjectsEventHandler(object sender, PersistentObjectsEventArgs e);
    public delegate void FetchAppointmentsEventHandler(object sender, FetchAppointmentsEventArgs e);
    public delegate void AppointmentEventHandler(object sender, AppointmentEventArgs e);
    public delegate void AppointmentOperationEventHandler(object sender, AppointmentOperationEventArgs e);
    public delegate void AppointmentFormEventHandler(object sender, AppointmentFormEventArgs e);
    public delegate void AppointmentDisplayTextEventHandler(object sender, AppointmentDisplayTextEventArgs e);
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public partial class PersistentObjectCancelEventArgs : CancelEventArgs
    {
        public PersistentObjectCancelEventArgs(IPersistentObject obj) { Object = obj; }
        public IPersistentObject Object { get; }
    }

    public partial class PersistentObjectsEventArgs : EventArgs
    {
        public PersistentObjectsEventArgs(IList objects) { Objects = objects; }
        public IList Objects { get; }
    }

    public partial class FetchAppointmentsEventArgs : EventArgs
    {
        public FetchAppointmentsEventArgs(TimeInterval interval) { Interval = interval; }
        public TimeInterval Interval { get; }
        public bool ForceReloadAppointments { get; set; }
    }

    public partial class AppointmentEventArgs : EventArgs
    {
        public AppointmentEventArgs(Appointment appointment) { Appointment = appointment; }
        public Appointment Appointment { get; }
    }

    public partial class AppointmentOperationEventArgs : AppointmentEventArgs
    {
        public AppointmentOperationEventArgs(Appointment appointment) : base(appointment) { }
        public bool Allow { get; set; } = true;
    }

    public partial class AppointmentFormEventArgs : AppointmentEventArgs
    {
        public AppointmentFormEventArgs(Appointment appointment) : base(appointment) { }
        public bool Handled { get; set; }
        public DialogResult DialogResult { get; set; }
    }

    public partial class AppointmentDisplayTextEventArgs : AppointmentEventArgs
    {
        public AppointmentDisplayTextEventArgs(Appointment appointment, string text, string description) : base(appointment) { Text = text; Description = description; }
        public string Text { get; set; }
        public string Description { get; set; }
    }

    public partial class TimeInterval
    {
        public TimeInterval() { }
        public TimeInterval(DateTime start, DateTime end) { Start = start; End = end; }
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
    }

    public partial class TimeRuler { }
    public partial class TimeRulerCollection : Collection<TimeRuler> { }

    /// <summary>Marks an appointment with no resource assigned.</summary>
    public partial class EmptyResourceId
    {
        public static readonly EmptyResourceId Id = new EmptyResourceId();
        public override string ToString() => "";
    }

    public partial class AppointmentResourceIdCollection : Collection<object>
    {
        public object[] ToArray() => Enumerable.ToArray(this);
    }

    public partial class CustomFieldCollection
    {
        readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public object this[string name] { get => values.TryGetValue(name, out var v) ? v : null; set => values[name] = value; }
        public IEnumerable<string> Names => values.Keys;
    }

    /// <summary>An appointment of a storage; changing a property of a stored appointment raises the storage's AppointmentChanging
    /// (a cancel reverts it) and writes it back to the bound data row.</summary>
    public partial class Appointment : IPersistentObject
    {
        internal AppointmentStorage Owner;
        internal object Row;
        int updateCount;
        Snapshot before;

        public Appointment() : this(AppointmentType.Normal) { }
        public Appointment(AppointmentType type) { Type = type; ResourceIds.Add(EmptyResourceId.Id); }
        public Appointment(DateTime start, DateTime end, string subject = "") : this() { start_ = start; end_ = end; subject_ = subject; }

        object id_; string subject_, description_, location_; DateTime start_, end_; bool allDay_; object labelKey_ = 0, statusKey_ = 0;
        public object Id { get => id_; internal set => id_ = value; }
        public AppointmentType Type { get; }
        public bool IsDisposed { get; internal set; }
        public string Subject { get => subject_; set => Set(ref subject_, value); }
        public string Description { get => description_; set => Set(ref description_, value); }
        public string Location { get => location_; set => Set(ref location_, value); }
        public DateTime Start { get => start_; set => Set(ref start_, value); }
        public DateTime End { get => end_; set => Set(ref end_, value); }
        public bool AllDay { get => allDay_; set => Set(ref allDay_, value); }
        public object LabelKey { get => labelKey_; set => Set(ref labelKey_, value); }
        public object StatusKey { get => statusKey_; set => Set(ref statusKey_, value); }
        public AppointmentResourceIdCollection ResourceIds { get; } = new AppointmentResourceIdCollection();
        public object ResourceId
        {
            get => ResourceIds.Count > 0 ? ResourceIds[0] : EmptyResourceId.Id;
            set { BeginUpdate(); ResourceIds.Clear(); ResourceIds.Add(value ?? EmptyResourceId.Id); EndUpdate(); }
        }
        public CustomFieldCollection CustomFields { get; } = new CustomFieldCollection();

        public void BeginUpdate() { if (updateCount++ == 0) before = new Snapshot(this); }
        public void EndUpdate()
        {
            if (updateCount == 0 || --updateCount > 0) return;
            var snap = before;
            if (Owner != null && !snap.SameAs(this) && !Owner.CommitChange(this)) snap.Restore(this);
        }
        public Appointment Copy() { var a = new Appointment(Type); new Native.AppointmentCopyHelper().Assign(this, a); return a; }

        void Set<T>(ref T field, T value)
        {
            if (Equals(field, value)) return;
            BeginUpdate();
            field = value;
            EndUpdate();
        }

        sealed class Snapshot
        {
            readonly object[] values; readonly object[] resources;
            public Snapshot(Appointment a)
            {
                values = new object[] { a.subject_, a.description_, a.location_, a.start_, a.end_, a.allDay_, a.labelKey_, a.statusKey_ };
                resources = a.ResourceIds.ToArray();
            }
            public bool SameAs(Appointment a) => new Snapshot(a).values.SequenceEqual(values) && a.ResourceIds.SequenceEqual(resources);
            public void Restore(Appointment a)
            {
                a.subject_ = (string)values[0]; a.description_ = (string)values[1]; a.location_ = (string)values[2];
                a.start_ = (DateTime)values[3]; a.end_ = (DateTime)values[4]; a.allDay_ = (bool)values[5];
                a.labelKey_ = values[6]; a.statusKey_ = values[7];
                a.ResourceIds.Clear(); foreach (var r in resources) a.ResourceIds.Add(r);
            }
        }
    }

    public partial class AppointmentBaseCollection : Collection<Appointment> { }

    public partial class AppointmentLabel
    {
        public AppointmentLabel() { }
        public AppointmentLabel(object id, string displayName, Color color) { Id = id; DisplayName = displayName; Color = color; }
        public object Id { get; set; }
        public string DisplayName { get; set; }
        public Color Color { get; set; }
    }

    public partial class AppointmentLabelCollection : Collection<AppointmentLabel>
    {
        public void AddRange(IEnumerable<AppointmentLabel> labels) { foreach (var l in labels.ToList()) Add(l); }
        public AppointmentLabel GetById(object id) => this.FirstOrDefault(l => Equals(l.Id?.ToString(), id?.ToString()));
    }

    public partial class AppointmentMappingInfo
    {
        public string AppointmentId { get; set; }
        public string Start { get; set; }
        public string End { get; set; }
        public string Subject { get; set; }
        public string Description { get; set; }
        public string Location { get; set; }
        public string AllDay { get; set; }
        public string Label { get; set; }
        public string Status { get; set; }
        public string ResourceId { get; set; }
    }

    public partial class ResourceMappingInfo
    {
        public string Id { get; set; }
        public string Caption { get; set; }
        public string Image { get; set; }
    }

    public partial class AppointmentCustomFieldMapping
    {
        public AppointmentCustomFieldMapping() { }
        public AppointmentCustomFieldMapping(string name, string member) { Name = name; Member = member; }
        public string Name { get; set; }
        public string Member { get; set; }
    }

    public partial class AppointmentCustomFieldMappingCollection : Collection<AppointmentCustomFieldMapping> { }

    public partial class Resource : IPersistentObject
    {
        public Resource() { }
        public Resource(object id, string caption) { Id = id; Caption = caption; }
        public object Id { get; set; }
        public string Caption { get; set; }
        public Image Image { get; set; }
        /// <summary>A hidden resource's appointments are not listed while the control groups (by date or resource).</summary>
        public bool Visible { get; set; } = true;
        public bool IsDisposed => false;
    }

    /// <summary>Reads and writes a data source's rows by member name (objects, DataRowView), as the mappings name them.</summary>
    internal static class Rows
    {
        public static IList List(object dataSource)
        {
            if (dataSource is IListSource ls) return ls.GetList();
            return dataSource as IList;
        }

        public static object Get(object row, string member)
        {
            if (row == null || string.IsNullOrEmpty(member)) return null;
            var p = TypeDescriptor.GetProperties(row).Find(member, true);
            var v = p?.GetValue(row);
            return v is DBNull ? null : v;
        }

        public static void Set(object row, string member, object value)
        {
            if (row == null || string.IsNullOrEmpty(member)) return;
            var p = TypeDescriptor.GetProperties(row).Find(member, true);
            if (p == null || p.IsReadOnly) return;
            var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
            if (value == null || value is EmptyResourceId)
            {
                // A DataRowView column takes null as DBNull; other rows take null only where the member can hold it.
                if (!p.PropertyType.IsValueType || t != p.PropertyType || row is System.Data.DataRowView) p.SetValue(row, null);
                return;
            }
            if (t != typeof(object) && !t.IsInstanceOfType(value))
                value = t.IsEnum ? Enum.ToObject(t, value) : Convert.ChangeType(value, t, CultureInfo.InvariantCulture);
            p.SetValue(row, value);
        }

        /// <summary>Resource ids as the storage writes them when appointments share resources: an XML list of ids.</summary>
        public static IEnumerable<object> ParseResourceIds(object value)
        {
            if (value == null) yield break;
            var s = value as string;
            if (s != null && s.TrimStart().StartsWith("<ResourceIds", StringComparison.Ordinal))
            {
                foreach (var e in XElement.Parse(s).Elements("ResourceId"))
                {
                    var type = System.Type.GetType((string)e.Attribute("Type") ?? "System.String") ?? typeof(string);
                    yield return Convert.ChangeType((string)e.Attribute("Value"), type, CultureInfo.InvariantCulture);
                }
            }
            else if (s == null || s.Length > 0) yield return value;
        }

        public static string FormatResourceIds(IEnumerable<object> ids) =>
            new XElement("ResourceIds", ids.Where(i => !(i is EmptyResourceId)).Select(i =>
                new XElement("ResourceId", new XAttribute("Type", i.GetType().FullName), new XAttribute("Value", Convert.ToString(i, CultureInfo.InvariantCulture))))).ToString(SaveOptions.DisableFormatting);
    }

    public partial class AppointmentStorage : IEnumerable<Appointment>
    {
        readonly SchedulerDataStorage storage;
        readonly List<Appointment> items = new List<Appointment>();
        object dataSource;
        bool writing;

        public AppointmentStorage(SchedulerDataStorage storage) { this.storage = storage; }
        public AppointmentMappingInfo Mappings { get; } = new AppointmentMappingInfo();
        public AppointmentCustomFieldMappingCollection CustomFieldMappings { get; } = new AppointmentCustomFieldMappingCollection();
        public AppointmentLabelCollection Labels { get; } = new AppointmentLabelCollection();
        public bool CommitIdToDataSource { get; set; } = true;
        public bool ResourceSharing { get; set; }
        public int Count => items.Count;
        public Appointment this[int index] => items[index];

        public object DataSource
        {
            get => dataSource;
            set
            {
                if (dataSource is IBindingList old) old.ListChanged -= SourceListChanged;
                dataSource = value;
                if (dataSource is IBindingList bl) bl.ListChanged += SourceListChanged;
                Reload();
            }
        }

        void SourceListChanged(object sender, ListChangedEventArgs e)
        {
            if (!writing && e.ListChangedType != ListChangedType.ItemChanged) Reload();
        }

        /// <summary>Rebuilds the appointments from the data source rows through the mappings.</summary>
        internal void Reload()
        {
            if (storage.IsUpdateLocked) { storage.ReloadPending = true; return; }
            foreach (var a in items) { a.Owner = null; a.IsDisposed = true; }
            items.Clear();
            var list = Rows.List(dataSource);
            if (list != null)
                foreach (var row in list.Cast<object>().ToList())
                {
                    var a = new Appointment();
                    Read(a, row);
                    a.Row = row;
                    a.Owner = this;
                    items.Add(a);
                }
            storage.OnAppointmentsReloaded();
        }

        void Read(Appointment a, object row)
        {
            a.Id = Rows.Get(row, Mappings.AppointmentId);
            a.BeginUpdate();
            a.Subject = Convert.ToString(Rows.Get(row, Mappings.Subject));
            a.Description = Convert.ToString(Rows.Get(row, Mappings.Description));
            a.Location = Convert.ToString(Rows.Get(row, Mappings.Location));
            a.Start = Rows.Get(row, Mappings.Start) is object s ? Convert.ToDateTime(s, CultureInfo.InvariantCulture) : DateTime.MinValue;
            a.End = Rows.Get(row, Mappings.End) is object e ? Convert.ToDateTime(e, CultureInfo.InvariantCulture) : a.Start;
            a.AllDay = Rows.Get(row, Mappings.AllDay) is object d && Convert.ToBoolean(d, CultureInfo.InvariantCulture);
            a.LabelKey = Rows.Get(row, Mappings.Label) ?? 0;
            a.StatusKey = Rows.Get(row, Mappings.Status) ?? 0;
            var ids = Rows.ParseResourceIds(Rows.Get(row, Mappings.ResourceId)).ToList();
            a.ResourceIds.Clear();
            foreach (var id in ids.DefaultIfEmpty(EmptyResourceId.Id)) a.ResourceIds.Add(id);
            var owner = a.Owner; a.Owner = null; a.EndUpdate(); a.Owner = owner;
            foreach (var m in CustomFieldMappings.Where(m => !string.IsNullOrEmpty(m.Member))) a.CustomFields[m.Name] = Rows.Get(row, m.Member);
        }

        void Write(Appointment a, object row)
        {
            Rows.Set(row, Mappings.Subject, a.Subject);
            Rows.Set(row, Mappings.Description, a.Description);
            Rows.Set(row, Mappings.Location, a.Location);
            Rows.Set(row, Mappings.Start, a.Start);
            Rows.Set(row, Mappings.End, a.End);
            Rows.Set(row, Mappings.AllDay, a.AllDay);
            Rows.Set(row, Mappings.Label, a.LabelKey);
            Rows.Set(row, Mappings.Status, a.StatusKey);
            var resources = a.ResourceIds.Where(r => !(r is EmptyResourceId)).ToList();
            Rows.Set(row, Mappings.ResourceId, ResourceSharing ? Rows.FormatResourceIds(resources) : resources.FirstOrDefault());
            foreach (var m in CustomFieldMappings.Where(m => !string.IsNullOrEmpty(m.Member))) Rows.Set(row, m.Member, a.CustomFields[m.Name]);
            if (CommitIdToDataSource && a.Id != null) Rows.Set(row, Mappings.AppointmentId, a.Id);
        }

        internal bool CommitChange(Appointment a)
        {
            var e = new PersistentObjectCancelEventArgs(a);
            storage.RaiseAppointmentChanging(e);
            if (e.Cancel) return false;
            WriteRow(() => { if (a.Row != null) { Write(a, a.Row); (a.Row as IEditableObject)?.EndEdit(); } });
            storage.RaiseAppointmentsChanged(new PersistentObjectsEventArgs(new[] { a }));
            return true;
        }

        void WriteRow(Action action) { writing = true; try { action(); } finally { writing = false; } }

        internal void CommitId(Appointment a, object id)
        {
            a.Id = id;
            if (CommitIdToDataSource && a.Row != null) WriteRow(() => Rows.Set(a.Row, Mappings.AppointmentId, id));
        }

        /// <summary>Adds an appointment: AppointmentInserting may cancel it; otherwise a new row is added to the data source.</summary>
        public int Add(Appointment a)
        {
            if (a.Owner == this) return items.IndexOf(a);
            var e = new PersistentObjectCancelEventArgs(a);
            storage.RaiseAppointmentInserting(e);
            if (e.Cancel) return -1;
            a.Owner = this;
            items.Add(a);
            var list = Rows.List(dataSource);
            if (list != null)
                WriteRow(() =>
                {
                    object row;
                    if (list is IBindingList bl && bl.AllowNew) row = bl.AddNew();
                    else
                    {
                        var type = list.GetType().GetInterfaces().Where(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IList<>)).Select(i => i.GetGenericArguments()[0]).FirstOrDefault();
                        row = type != null ? Activator.CreateInstance(type) : null;
                        if (row != null) list.Add(row);
                    }
                    if (row != null)
                    {
                        Write(a, row);
                        (row as IEditableObject)?.EndEdit();
                        (list as ICancelAddNew)?.EndNew(list.IndexOf(row));
                        a.Row = row;
                    }
                });
            storage.RaiseAppointmentsInserted(new PersistentObjectsEventArgs(new[] { a }));
            return items.Count - 1;
        }

        /// <summary>Removes an appointment: AppointmentDeleting may cancel it; otherwise its row leaves the data source.</summary>
        public void Remove(Appointment a)
        {
            if (a.Owner != this) return;
            var e = new PersistentObjectCancelEventArgs(a);
            storage.RaiseAppointmentDeleting(e);
            if (e.Cancel) return;
            items.Remove(a);
            var list = Rows.List(dataSource);
            if (list != null && a.Row != null && list.Contains(a.Row)) WriteRow(() => list.Remove(a.Row));
            a.Owner = null;
            a.IsDisposed = true;
            storage.RaiseAppointmentsDeleted(new PersistentObjectsEventArgs(new[] { a }));
        }

        public bool Contains(Appointment a) => items.Contains(a);

        public void Clear()
        {
            foreach (var a in items) { a.Owner = null; a.IsDisposed = true; }
            items.Clear();
            storage.OnAppointmentsReloaded();
        }

        public Appointment GetAppointmentById(object id) =>
            id == null ? null : items.FirstOrDefault(a => a.Id != null && string.Equals(Convert.ToString(a.Id, CultureInfo.InvariantCulture), Convert.ToString(id, CultureInfo.InvariantCulture)));

        public Appointment CreateAppointment(AppointmentType type) => new Appointment(type);

        public IEnumerator<Appointment> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class ResourceStorage : IEnumerable<Resource>
    {
        readonly SchedulerDataStorage storage;
        readonly List<Resource> items = new List<Resource>();
        object dataSource;

        public ResourceStorage(SchedulerDataStorage storage) { this.storage = storage; }
        public ResourceMappingInfo Mappings { get; } = new ResourceMappingInfo();
        public object DataSource
        {
            get => dataSource;
            set
            {
                if (dataSource is IBindingList old) old.ListChanged -= SourceListChanged;
                dataSource = value;
                if (dataSource is IBindingList bl) bl.ListChanged += SourceListChanged;
                Reload();
            }
        }

        // A change to an unmapped member (e.g. a check box column of the same rows) leaves the resources as they are.
        void SourceListChanged(object sender, ListChangedEventArgs e)
        {
            var member = e.ListChangedType == ListChangedType.ItemChanged ? e.PropertyDescriptor?.Name : null;
            if (member == null || member == Mappings.Id || member == Mappings.Caption || member == Mappings.Image) Reload();
        }

        void Reload()
        {
            items.Clear();
            var list = Rows.List(dataSource);
            if (list != null)
                foreach (var row in list.Cast<object>())
                {
                    var image = Rows.Get(row, Mappings.Image);
                    items.Add(new Resource(Rows.Get(row, Mappings.Id), Convert.ToString(Rows.Get(row, Mappings.Caption)))
                    {
                        Image = image as Image ?? (image is byte[] bytes && bytes.Length > 0 ? TryImage(bytes) : null)
                    });
                }
            storage.OnResourcesChanged();
        }

        static Image TryImage(byte[] bytes)
        {
            try { return Image.FromStream(new System.IO.MemoryStream(bytes)); } catch (ArgumentException) { return null; }
        }

        public void Clear() { items.Clear(); storage.OnResourcesChanged(); }
        public Resource GetResourceById(object id) => items.FirstOrDefault(r => Equals(Convert.ToString(r.Id), Convert.ToString(id)));
        public IEnumerator<Resource> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class SchedulerDataStorage : Component, ISupportInitialize
    {
        int updateCount;
        internal bool ReloadPending;

        public SchedulerDataStorage() { Appointments = new AppointmentStorage(this); Resources = new ResourceStorage(this); }
        public SchedulerDataStorage(IContainer container) : this() { container?.Add(this); }
        public AppointmentStorage Appointments { get; }
        public ResourceStorage Resources { get; }
        public string TimeZoneId { get; set; }
        internal bool IsUpdateLocked => updateCount > 0;

        public event PersistentObjectCancelEventHandler AppointmentInserting;
        public event PersistentObjectCancelEventHandler AppointmentChanging;
        public event PersistentObjectCancelEventHandler AppointmentDeleting;
        public event PersistentObjectsEventHandler AppointmentsInserted;
        public event PersistentObjectsEventHandler AppointmentsChanged;
        public event PersistentObjectsEventHandler AppointmentsDeleted;
        public event FetchAppointmentsEventHandler FetchAppointments;
        internal event EventHandler DataChanged;
        internal event EventHandler ResourcesChanged;
        internal Func<TimeInterval> VisibleInterval;

        internal void RaiseAppointmentInserting(PersistentObjectCancelEventArgs e) => AppointmentInserting?.Invoke(this, e);
        internal void RaiseAppointmentChanging(PersistentObjectCancelEventArgs e) => AppointmentChanging?.Invoke(this, e);
        internal void RaiseAppointmentDeleting(PersistentObjectCancelEventArgs e) => AppointmentDeleting?.Invoke(this, e);
        internal void RaiseAppointmentsInserted(PersistentObjectsEventArgs e) { AppointmentsInserted?.Invoke(this, e); OnAppointmentsReloaded(); }
        internal void RaiseAppointmentsChanged(PersistentObjectsEventArgs e) { AppointmentsChanged?.Invoke(this, e); OnAppointmentsReloaded(); }
        internal void RaiseAppointmentsDeleted(PersistentObjectsEventArgs e) { AppointmentsDeleted?.Invoke(this, e); OnAppointmentsReloaded(); }
        internal void OnAppointmentsReloaded() { if (!IsUpdateLocked) DataChanged?.Invoke(this, EventArgs.Empty); }
        internal void OnResourcesChanged() => ResourcesChanged?.Invoke(this, EventArgs.Empty);

        public Appointment CreateAppointment(AppointmentType type) => Appointments.CreateAppointment(type);

        /// <summary>Gives an appointment its id (written to the data source when CommitIdToDataSource).</summary>
        public void SetAppointmentId(Appointment appointment, object id) => Appointments.CommitId(appointment, id);

        /// <summary>Asks the handler of FetchAppointments for the visible interval's data, then reloads from the data source.</summary>
        public void RefreshData()
        {
            var e = new FetchAppointmentsEventArgs(VisibleInterval?.Invoke() ?? new TimeInterval(DateTime.Today, DateTime.Today.AddDays(1)));
            FetchAppointments?.Invoke(this, e);
            Appointments.Reload();
        }

        public void BeginUpdate() => updateCount++;
        public void EndUpdate()
        {
            if (updateCount > 0 && --updateCount == 0)
            {
                if (ReloadPending) { ReloadPending = false; Appointments.Reload(); }
                else OnAppointmentsReloaded();
            }
        }

        public Exchange.AppointmentExportSynchronizer CreateOutlookExportSynchronizer() => new Outlook.OutlookExportSynchronizer(this);

        public void BeginInit() { }
        public void EndInit() { }
    }

    public partial class SchedulerStorage : SchedulerDataStorage
    {
        public SchedulerStorage() { }
        public SchedulerStorage(IContainer container) : base(container) { }
    }

    // Options and views: plain settings.
    public partial class SchedulerOptionsBehavior
    {
        public string ClientTimeZoneId { get; set; }
        public bool UseAsyncMode { get; set; }
    }

    public partial class SchedulerOptionsCustomization
    {
        public UsedAppointmentType AllowAppointmentCopy { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentCreate { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentDelete { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentDrag { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentDragBetweenResources { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentEdit { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentResize { get; set; } = UsedAppointmentType.All;
        public AllowDisplayAppointmentForm AllowDisplayAppointmentForm { get; set; }
    }

    public partial class ResourceHeaderOptions { public int Height { get; set; } }
    public partial class SchedulerOptionsView { public ResourceHeaderOptions ResourceHeaders { get; } = new ResourceHeaderOptions(); }

    public partial class AppointmentDisplayOptions
    {
        public bool AppointmentAutoHeight { get; set; }
        public int AppointmentHeight { get; set; }
        public AppointmentContinueArrowDisplayType ContinueArrowDisplayType { get; set; }
    }

    public partial class SchedulerViewBase
    {
        public bool Enabled { get; set; } = true;
        public AppointmentDisplayOptions AppointmentDisplayOptions { get; } = new AppointmentDisplayOptions();
    }

    public partial class DayView : SchedulerViewBase
    {
        public TimeSpan TopRowTime { get; set; }
        public bool AllDayAreaScrollBarVisible { get; set; }
        public TimeRulerCollection TimeRulers { get; } = new TimeRulerCollection();
    }

    public partial class WorkWeekView : DayView { }
    public partial class GanttView : SchedulerViewBase { }
    public partial class YearView : SchedulerViewBase { public bool UseOptimizedScrolling { get; set; } }

    public partial class SchedulerViewRepository
    {
        public DayView DayView { get; } = new DayView();
        public WorkWeekView WorkWeekView { get; } = new WorkWeekView();
        public GanttView GanttView { get; } = new GanttView();
        public YearView YearView { get; } = new YearView();
    }

    public partial class SchedulerState { public bool IsDataRefreshAllowed { get; internal set; } = true; }
    public partial class SchedulerServices { public SchedulerState SchedulerState { get; } = new SchedulerState(); }

    public partial class SchedulerMenuItemImageOptions
    {
        readonly SchedulerMenuItem owner;
        internal SchedulerMenuItemImageOptions(SchedulerMenuItem owner) { this.owner = owner; }
        public Image Image { get => owner.Image; set => owner.Image = value; }
    }

    public partial class SchedulerMenuItem : DXMenuItem
    {
        public SchedulerMenuItem() { ImageOptions = new SchedulerMenuItemImageOptions(this); }
        public SchedulerMenuItem(string caption, EventHandler click) : base(caption, click) { ImageOptions = new SchedulerMenuItemImageOptions(this); }
        public new SchedulerMenuItemImageOptions ImageOptions { get; }
    }

    public partial class SchedulerPopupMenu : DXPopupMenu
    {
        public SchedulerPopupMenu(SchedulerMenuItemId id) { Id = id; }
        public SchedulerMenuItemId Id { get; }
    }

    public partial class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(SchedulerPopupMenu menu) { Menu = menu; }
        public SchedulerPopupMenu Menu { get; }
    }

    /// <summary>Shows the storage's appointments as a plain list (start, end, display text, location, description, resources).</summary>
    public partial class SchedulerControl : Control, ISupportInitialize
    {
        readonly ListView list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false };
        SchedulerDataStorage storage;
        SchedulerViewType activeViewType = SchedulerViewType.Day;
        int updateCount;

        public SchedulerControl()
        {
            foreach (var c in new[] { "Start", "End", "Subject", "Location", "Description", "Resources" }) list.Columns.Add(c, 120);
            list.DoubleClick += (s, e) => { var a = SelectedAppointments.FirstOrDefault(); if (a != null) ShowEditAppointmentForm(a); };
            list.MouseUp += ListMouseUp;
            list.KeyDown += (s, e) => { if (e.KeyCode == Keys.Delete) DeleteSelectedAppointments(); };
            Controls.Add(list);
        }

        public SchedulerDataStorage DataStorage
        {
            get => storage;
            set
            {
                if (storage != null) { storage.DataChanged -= StorageChanged; storage.VisibleInterval = null; }
                storage = value;
                if (storage != null) { storage.DataChanged += StorageChanged; storage.VisibleInterval = () => VisibleInterval; }
                RefreshList();
            }
        }
        public SchedulerStorage Storage { get => storage as SchedulerStorage; set => DataStorage = value; }
        public SchedulerViewType ActiveViewType
        {
            get => activeViewType;
            set
            {
                if (activeViewType == value) return;
                activeViewType = value;
                if (initializing) return;
                ActiveViewChanged?.Invoke(this, EventArgs.Empty);
                FetchVisible();
            }
        }
        SchedulerGroupType groupType;
        public SchedulerGroupType GroupType { get => groupType; set { groupType = value; RefreshList(); } }
        DateTime start = DateTime.Today;
        /// <summary>The first day shown; moving it asks the storage for the newly visible interval's appointments.</summary>
        public DateTime Start { get => start; set { if (start == value) return; start = value; FetchVisible(); } }

        void FetchVisible() { if (updateCount == 0 && storage != null) storage.RefreshData(); }
        public object MenuManager { get; set; }
        public SchedulerOptionsBehavior OptionsBehavior { get; } = new SchedulerOptionsBehavior();
        public SchedulerOptionsCustomization OptionsCustomization { get; } = new SchedulerOptionsCustomization();
        public SchedulerOptionsView OptionsView { get; } = new SchedulerOptionsView();
        public SchedulerViewRepository Views { get; } = new SchedulerViewRepository();
        public DayView DayView => Views.DayView;
        public WorkWeekView WorkWeekView => Views.WorkWeekView;
        public SchedulerServices Services { get; } = new SchedulerServices();
        public SchedulerPrintStyleCollection PrintStyles { get; } = new SchedulerPrintStyleCollection();

        public event EventHandler ActiveViewChanged;
        public event AppointmentOperationEventHandler AllowAppointmentDelete;
        public event AppointmentOperationEventHandler AllowAppointmentDrag;
        public event AppointmentOperationEventHandler AllowAppointmentEdit;
        public event AppointmentOperationEventHandler AllowAppointmentResize;
        public event AppointmentFormEventHandler EditAppointmentFormShowing;
        public event AppointmentDisplayTextEventHandler InitAppointmentDisplayText;
        public event AppointmentEventHandler InitNewAppointment;
        public event PopupMenuShowingEventHandler PopupMenuShowing;

        /// <summary>The interval the active view shows from Start (a day, a work week, a week, six weeks for a month or timeline).</summary>
        internal TimeInterval VisibleInterval
        {
            get
            {
                var d = Start.Date;
                // Weeks here always start on Sunday and work weeks on Monday, whatever the
                // culture, and the month and other views span 42 days from the 1st. For example, a
                // Wednesday Start gives the Sunday before through the next Sunday for Week, and
                // the Monday before plus five days for WorkWeek. DevExpress takes the first day of
                // the week from the control's options.
                switch (ActiveViewType)
                {
                    case SchedulerViewType.Day: return new TimeInterval(d, d.AddDays(1));
                    case SchedulerViewType.WorkWeek: d = d.AddDays(-(((int)d.DayOfWeek + 6) % 7)); return new TimeInterval(d, d.AddDays(5));
                    case SchedulerViewType.Week: case SchedulerViewType.FullWeek: d = d.AddDays(-(int)d.DayOfWeek); return new TimeInterval(d, d.AddDays(7));
                    case SchedulerViewType.Year: d = new DateTime(d.Year, 1, 1); return new TimeInterval(d, d.AddYears(1));
                    default: d = new DateTime(d.Year, d.Month, 1); return new TimeInterval(d, d.AddDays(42));
                }
            }
        }

        public TimeInterval SelectedInterval
        {
            get
            {
                var a = SelectedAppointments.FirstOrDefault();
                return a != null ? new TimeInterval(a.Start, a.End) : new TimeInterval(Start.Date, Start.Date.AddDays(1));
            }
        }

        public AppointmentBaseCollection SelectedAppointments
        {
            get
            {
                var c = new AppointmentBaseCollection();
                foreach (ListViewItem i in list.SelectedItems) if (i.Tag is Appointment a && !a.IsDisposed) c.Add(a);
                return c;
            }
        }

        public void BeginUpdate() => updateCount++;
        public void EndUpdate() { if (updateCount > 0 && --updateCount == 0) RefreshList(); }

        void StorageChanged(object sender, EventArgs e) => RefreshList();

        internal void RefreshList()
        {
            if (updateCount > 0) return;
            var selected = SelectedAppointments.Select(a => a.Id).Where(id => id != null).Select(Convert.ToString).ToList();
            ResourceList?.SyncVisibility();
            list.BeginUpdate();
            list.Items.Clear();
            if (storage != null)
                foreach (var a in storage.Appointments.OrderBy(a => a.Start).Where(IsShown))
                {
                    var e = new AppointmentDisplayTextEventArgs(a, a.Subject, a.Description);
                    InitAppointmentDisplayText?.Invoke(this, e);
                    var resources = string.Join("; ", a.ResourceIds.Where(r => !(r is EmptyResourceId))
                        .Select(r => storage.Resources.GetResourceById(r)?.Caption ?? Convert.ToString(r)));
                    var fmt = a.AllDay ? "d" : "g";
                    var item = new ListViewItem(new[] { a.Start.ToString(fmt), a.End.ToString(fmt), e.Text, a.Location, e.Description, resources }) { Tag = a };
                    var label = storage.Appointments.Labels.GetById(a.LabelKey);
                    if (label != null && label.Color.A > 0) item.BackColor = label.Color;
                    item.Selected = a.Id != null && selected.Contains(Convert.ToString(a.Id));
                    list.Items.Add(item);
                }
            list.EndUpdate();
        }

        internal UI.ResourcesCheckedListBoxControl ResourceList;

        bool IsShown(Appointment a) =>
            GroupType == SchedulerGroupType.None || a.ResourceIds.Any(r => storage.Resources.GetResourceById(r)?.Visible == true);

        bool Allowed(AppointmentOperationEventHandler handler, UsedAppointmentType allowed, Appointment a)
        {
            // Only None blocks the operation here. Every other setting, including Recurring,
            // NonRecurring and Custom, acts like All and always raises the handler. In DevExpress
            // the Allow… events are raised only when the option is Custom, and the other values
            // filter by appointment type.
            if (allowed == UsedAppointmentType.None) return false;
            var e = new AppointmentOperationEventArgs(a);
            handler?.Invoke(this, e);
            return e.Allow;
        }

        void DeleteSelectedAppointments()
        {
            foreach (var a in SelectedAppointments.Where(a => Allowed(AllowAppointmentDelete, OptionsCustomization.AllowAppointmentDelete, a)).ToList())
                storage?.Appointments.Remove(a);
        }

        void ListMouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right) return;
            var hit = list.GetItemAt(e.X, e.Y);
            if (hit != null && !hit.Selected) { list.SelectedItems.Clear(); hit.Selected = true; }
            SchedulerPopupMenu menu;
            if (hit?.Tag is Appointment)
            {
                menu = new SchedulerPopupMenu(SchedulerMenuItemId.AppointmentMenu);
                menu.Items.Add(new SchedulerMenuItem("Open", (s, a) => { var apt = SelectedAppointments.FirstOrDefault(); if (apt != null) ShowEditAppointmentForm(apt); }));
                if (OptionsCustomization.AllowAppointmentDelete != UsedAppointmentType.None)
                    menu.Items.Add(new SchedulerMenuItem("Delete", (s, a) => DeleteSelectedAppointments()));
            }
            else
            {
                menu = new SchedulerPopupMenu(SchedulerMenuItemId.DefaultMenu);
                if (OptionsCustomization.AllowAppointmentCreate != UsedAppointmentType.None)
                    menu.Items.Add(new SchedulerMenuItem("New Appointment", (s, a) => CreateNewAppointment()));
            }
            // Before the handler runs, these menus hold only the few items added above. The
            // DevExpress control's default and appointment menus carry many more commands, such as
            // new all-day or recurring appointments, go to today, change view, and label and
            // status submenus.
            PopupMenuShowing?.Invoke(this, new PopupMenuShowingEventArgs(menu));
            if (menu.Items.Count > 0) menu.ShowPopup(list, e.Location);
        }

        /// <summary>Creates an appointment for the selected interval, lets InitNewAppointment fill it and opens the edit form;
        /// an OK adds it to the storage.</summary>
        public void CreateNewAppointment()
        {
            if (storage == null) return;
            var interval = SelectedInterval;
            var a = storage.CreateAppointment(AppointmentType.Normal);
            a.Start = interval.Start; a.End = interval.End;
            InitNewAppointment?.Invoke(this, new AppointmentEventArgs(a));
            if (ShowEditForm(a) == DialogResult.OK && !storage.Appointments.Contains(a)) storage.Appointments.Add(a);
        }

        public void ShowEditAppointmentForm(Appointment apt) => ShowEditForm(apt);

        DialogResult ShowEditForm(Appointment apt)
        {
            var e = new AppointmentFormEventArgs(apt);
            EditAppointmentFormShowing?.Invoke(this, e);
            if (e.Handled) { RefreshList(); return e.DialogResult; }
            if (OptionsCustomization.AllowDisplayAppointmentForm == AllowDisplayAppointmentForm.Never) return DialogResult.None;
            bool readOnly = apt.Owner != null && !Allowed(AllowAppointmentEdit, OptionsCustomization.AllowAppointmentEdit, apt);
            using (var form = new UI.AppointmentForm(this, apt) { ReadOnly = readOnly })
            {
                var result = form.ShowDialog(FindForm());
                RefreshList();
                return result;
            }
        }

        /// <summary>Previews the list of appointments (one line each) in the print preview window of the printing stand-in.</summary>
        public void ShowPrintPreview(SchedulerPrintStyle printStyle)
        {
            // The print style argument is ignored: every style prints the same plain lines taken
            // from the list. DevExpress's daily, weekly, monthly and other styles lay out calendar
            // pages.
            var lines = list.Items.Cast<ListViewItem>().Select(i => string.Join("  |  ", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).ToList();
            int next = 0;
            var font = Font;
            using (var ps = new DevExpress.XtraPrinting.PrintingSystem())
            using (var preview = new DevExpress.XtraPrinting.Preview.PrintPreviewFormEx { PrintingSystem = ps })
            {
                ps.Painter = (g, bounds, page) =>
                {
                    if (page == 0) next = 0;
                    for (float y = bounds.Top; next < lines.Count && y + font.Height <= bounds.Bottom; next++, y += font.Height)
                        g.DrawString(lines[next], font, Brushes.Black, bounds.Left, y);
                    return next < lines.Count;
                };
                preview.ShowDialog(FindForm());
            }
        }

        bool initializing;
        public void BeginInit() { initializing = true; updateCount++; }
        public void EndInit() { initializing = false; EndUpdate(); }
    }

    /// <summary>A date picker (MonthCalendar) that moves its SchedulerControl's Start to the picked date.</summary>
    public partial class DateNavigator : Control, ISupportInitialize
    {
        readonly MonthCalendar calendar = new MonthCalendar { MaxSelectionCount = 1, Dock = DockStyle.Fill };
        public DateNavigator()
        {
            Controls.Add(calendar);
            calendar.DateSelected += (s, e) => { if (SchedulerControl != null) SchedulerControl.Start = e.Start; };
        }
        public DateTime DateTime { get => calendar.SelectionStart; set => calendar.SetDate(value); }
        public SchedulerControl SchedulerControl { get; set; }
        /// <summary>
        /// CellPadding and FirstDayOfWeek are only stored and never reach the MonthCalendar, unlike
        /// DevExpress's DateNavigator, which draws with them.
        /// </summary>
        public Padding CellPadding { get; set; }
        public DayOfWeek FirstDayOfWeek { get; set; }
        public XtraEditors.Repository.RepositoryItemTimeEdit CalendarTimeProperties { get; } = new XtraEditors.Repository.RepositoryItemTimeEdit();
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraScheduler.Native
{
    public partial class AppointmentCopyHelper
    {
        /// <summary>Copies the appointment's values (not its id) into the target.</summary>
        public void Assign(Appointment source, Appointment target)
        {
            target.BeginUpdate();
            target.Subject = source.Subject; target.Description = source.Description; target.Location = source.Location;
            target.Start = source.Start; target.End = source.End; target.AllDay = source.AllDay;
            target.LabelKey = source.LabelKey; target.StatusKey = source.StatusKey;
            target.ResourceIds.Clear(); foreach (var r in source.ResourceIds) target.ResourceIds.Add(r);
            target.EndUpdate();
            foreach (var name in source.CustomFields.Names.ToList()) target.CustomFields[name] = source.CustomFields[name];
        }
    }
}

namespace DevExpress.XtraScheduler.UI
{
    public partial class AppointmentFormController
    {
        public AppointmentFormController(SchedulerControl control, Appointment apt)
        {
            SourceAppointment = apt;
            EditedAppointmentCopy = apt.Copy();
        }
        public Appointment SourceAppointment { get; }
        public Appointment EditedAppointmentCopy { get; }

        /// <summary>Copies the edited values into the source appointment (raising the storage's change events when stored).</summary>
        public void ApplyChanges() => new Native.AppointmentCopyHelper().Assign(EditedAppointmentCopy, SourceAppointment);
    }

    /// <summary>The plain edit window (subject, location, start, end, all day, description) the control opens when no
    /// EditAppointmentFormShowing handler shows one; OK applies the edits to the appointment through its controller.</summary>
    public partial class AppointmentForm : XtraEditors.XtraForm
    {
        public AppointmentForm(SchedulerControl control, Appointment apt) : this(control, apt, false) { }
        public AppointmentForm(SchedulerControl control, Appointment apt, bool openRecurrenceForm)
        {
            Controller = new AppointmentFormController(control, apt);
            Text = apt.Subject;
            StartPosition = FormStartPosition.CenterParent;
            Size = new Size(420, 320);
        }
        protected AppointmentFormController Controller { get; }
        public bool ReadOnly { get; set; }

        protected override void OnLoad(EventArgs e)
        {
            // Only these six values can be edited. The DevExpress appointment form also edits
            // label, status, resources, reminder and recurrence, and none of these can be changed
            // here.
            var a = Controller.EditedAppointmentCopy;
            var grid = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2 };
            var subject = new TextBox { Text = a.Subject, Dock = DockStyle.Fill, ReadOnly = ReadOnly };
            var location = new TextBox { Text = a.Location, Dock = DockStyle.Fill, ReadOnly = ReadOnly };
            // A custom format is a pattern ("g" alone would be the era): the culture's short date and time.
            var shown = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern;
            var start = new DateTimePicker { Format = DateTimePickerFormat.Custom, CustomFormat = shown, Value = a.Start < DateTimePicker.MinimumDateTime ? DateTime.Now : a.Start, Enabled = !ReadOnly };
            var end = new DateTimePicker { Format = DateTimePickerFormat.Custom, CustomFormat = shown, Value = a.End < DateTimePicker.MinimumDateTime ? DateTime.Now : a.End, Enabled = !ReadOnly };
            var allDay = new CheckBox { Checked = a.AllDay, Enabled = !ReadOnly };
            var description = new TextBox { Text = a.Description, Multiline = true, Dock = DockStyle.Fill, Height = 80, ReadOnly = ReadOnly };
            foreach (var (caption, control) in new (string, Control)[] { ("Subject", subject), ("Location", location), ("Start", start), ("End", end), ("All day", allDay), ("Description", description) })
            {
                grid.Controls.Add(new Label { Text = caption, AutoSize = true });
                grid.Controls.Add(control);
            }
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Enabled = !ReadOnly };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            buttons.Controls.Add(cancel); buttons.Controls.Add(ok);
            Controls.Add(grid); Controls.Add(buttons);
            AcceptButton = ok; CancelButton = cancel;
            ok.Click += (s, ev) =>
            {
                a.Subject = subject.Text; a.Location = location.Text; a.Start = start.Value; a.End = end.Value;
                a.AllDay = allDay.Checked; a.Description = description.Text;
                Controller.ApplyChanges();
            };
            base.OnLoad(e);
        }
    }

    public partial class ResourceCheckedListBoxItem
    {
        public ResourceCheckedListBoxItem(Resource resource) { Resource = resource; }
        public Resource Resource { get; }
        public override string ToString() => Resource?.Caption;
    }

    /// <summary>Lists the resources of its SchedulerControl's storage, checked, one item per resource.</summary>
    public partial class ResourcesCheckedListBoxControl : XtraEditors.CheckedListBoxControl
    {
        SchedulerControl schedulerControl;
        SchedulerDataStorage storage;
        // A resource ticked or unticked is shown or hidden at once.
        public ResourcesCheckedListBoxControl() { ItemCheck += (s, e) => schedulerControl?.RefreshList(); }
        public SchedulerControl SchedulerControl
        {
            get => schedulerControl;
            set
            {
                if (schedulerControl != null) schedulerControl.ResourceList = null;
                schedulerControl = value;
                if (value != null) value.ResourceList = this;
                Attach(value?.DataStorage);
            }
        }

        /// <summary>Shows the checked resources and hides the others.</summary>
        internal void SyncVisibility()
        {
            for (int i = 0; i < Items.Count; i++)
                if (Items[i] is XtraEditors.Controls.CheckedListBoxItem it && it.Value is ResourceCheckedListBoxItem item)
                    item.Resource.Visible = it.CheckState == CheckState.Checked;
        }

        void Attach(SchedulerDataStorage s)
        {
            if (storage != null) storage.ResourcesChanged -= ResourcesChanged;
            storage = s;
            if (storage != null) storage.ResourcesChanged += ResourcesChanged;
            ResourcesChanged(null, EventArgs.Empty);
        }

        void ResourcesChanged(object sender, EventArgs e)
        {
            // Resources listed before keep their check state; new ones come checked.
            var uncheckedIds = new HashSet<string>();
            for (int i = 0; i < Items.Count; i++)
                if (Items[i] is XtraEditors.Controls.CheckedListBoxItem it && it.Value is ResourceCheckedListBoxItem old && it.CheckState != CheckState.Checked)
                    uncheckedIds.Add(Convert.ToString(old.Resource.Id));
            BeginUpdate();
            Items.Clear();
            if (storage != null)
                foreach (var r in storage.Resources)
                {
                    bool isChecked = !uncheckedIds.Contains(Convert.ToString(r.Id));
                    Items.Add(new XtraEditors.Controls.CheckedListBoxItem(new ResourceCheckedListBoxItem(r), isChecked) { Owner = this }, isChecked);
                }
            EndUpdate();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (schedulerControl != null && schedulerControl.DataStorage != storage) Attach(schedulerControl.DataStorage);
        }
    }
}

namespace DevExpress.XtraScheduler.Printing
{
    public enum SchedulerPrintStyleKind { Default, Daily, Weekly, Monthly, TriFold, CalendarDetails, Memo }

    public partial class SchedulerPrintStyle
    {
        public SchedulerPrintStyle(SchedulerPrintStyleKind kind) { Kind = kind; }
        public SchedulerPrintStyleKind Kind { get; }
        public bool CalendarHeaderVisible { get; set; }
    }

    public partial class PrintStyleResourceOptions { public bool PrintAllResourcesOnOnePage { get; set; } }

    public partial class WeeklyPrintStyle : SchedulerPrintStyle
    {
        public WeeklyPrintStyle() : base(SchedulerPrintStyleKind.Weekly) { }
        public PrintStyleResourceOptions ResourceOptions { get; } = new PrintStyleResourceOptions();
    }

    public partial class SchedulerPrintStyleCollection
    {
        readonly Dictionary<SchedulerPrintStyleKind, SchedulerPrintStyle> styles = new Dictionary<SchedulerPrintStyleKind, SchedulerPrintStyle>();
        public SchedulerPrintStyle this[SchedulerPrintStyleKind kind]
        {
            get
            {
                if (!styles.TryGetValue(kind, out var s))
                    styles[kind] = s = kind == SchedulerPrintStyleKind.Weekly ? new WeeklyPrintStyle() : new SchedulerPrintStyle(kind);
                return s;
            }
        }
    }
}

namespace DevExpress.XtraScheduler.Exchange
{
    public delegate void ExchangeAppointmentEventHandler(object sender, ExchangeAppointmentEventArgs e);
    public delegate void AppointmentSynchronizingEventHandler(object sender, AppointmentSynchronizingEventArgs e);
    public delegate void AppointmentSynchronizedEventHandler(object sender, AppointmentSynchronizedEventArgs e);
    public delegate void ExchangeExceptionEventHandler(object sender, ExchangeExceptionEventArgs e);

    public partial class ExchangeAppointmentEventArgs : EventArgs
    {
        public ExchangeAppointmentEventArgs(Appointment appointment) { Appointment = appointment; }
        public Appointment Appointment { get; }
    }

    public partial class AppointmentSynchronizingEventArgs : ExchangeAppointmentEventArgs
    {
        public AppointmentSynchronizingEventArgs(Appointment appointment) : base(appointment) { }
        public bool Cancel { get; set; }
    }

    public partial class AppointmentSynchronizedEventArgs : ExchangeAppointmentEventArgs
    {
        public AppointmentSynchronizedEventArgs(Appointment appointment) : base(appointment) { }
    }

    public partial class ExchangeExceptionEventArgs : EventArgs
    {
        public ExchangeExceptionEventArgs(Exception exception) { OriginalException = exception; }
        public Exception OriginalException { get; }
    }

    public abstract partial class AppointmentExportSynchronizer
    {
        protected AppointmentExportSynchronizer(SchedulerDataStorage storage) { Storage = storage; }
        public SchedulerDataStorage Storage { get; }
        public string ForeignIdFieldName { get; set; }
        public int SourceObjectCount => Storage.Appointments.Count;
        public event ExchangeAppointmentEventHandler GetAppointmentForeignId;
        public event AppointmentSynchronizingEventHandler AppointmentSynchronizing;
        public event AppointmentSynchronizedEventHandler AppointmentSynchronized;
        public event ExchangeExceptionEventHandler OnException;
        public abstract void Synchronize();

        protected void RaiseSynchronizing(AppointmentSynchronizingEventArgs e) => AppointmentSynchronizing?.Invoke(this, e);
        protected void RaiseSynchronized(AppointmentSynchronizedEventArgs e) => AppointmentSynchronized?.Invoke(this, e);

        /// <summary>Reports an exchange failure to OnException; unhandled (no handler) it is thrown.</summary>
        protected void RaiseException(Exception ex)
        {
            if (OnException == null) throw ex;
            OnException(this, new ExchangeExceptionEventArgs(ex));
        }
    }
}

namespace DevExpress.XtraScheduler.Outlook.Interop
{
    public interface _AppointmentItem { }
}

namespace DevExpress.XtraScheduler.Outlook
{
    public interface ISupportCalendarFolders
    {
        string CalendarFolderName { get; set; }
    }

    public partial class OutlookAppointmentSynchronizingEventArgs : Exchange.AppointmentSynchronizingEventArgs
    {
        public OutlookAppointmentSynchronizingEventArgs(Appointment appointment, Interop._AppointmentItem outlookAppointment) : base(appointment) { OutlookAppointment = outlookAppointment; }
        public Interop._AppointmentItem OutlookAppointment { get; }
    }

    /// <summary>Outlook is a host program that is not rebuilt: this stand-in keeps one in-memory mailbox whose calendar folder takes
    /// the exported items (StandInCalendars, by folder path; nothing is kept between runs).</summary>
    public static partial class OutlookExchangeHelper
    {
        public static Dictionary<string, List<Microsoft.Office.Interop.Outlook.AppointmentItem>> StandInCalendars { get; } =
            new Dictionary<string, List<Microsoft.Office.Interop.Outlook.AppointmentItem>> { [@"\\Outlook\Calendar"] = new List<Microsoft.Office.Interop.Outlook.AppointmentItem>() };
        public static string[] GetOutlookCalendarPaths() => StandInCalendars.Keys.ToArray();
    }

    /// <summary>An item of the stand-in's Outlook calendar.</summary>
    internal sealed class StandInOutlookAppointment : Interop._AppointmentItem, Microsoft.Office.Interop.Outlook.AppointmentItem
    {
        public string EntryID { get; } = Guid.NewGuid().ToString("N");
        public bool AllDayEvent { get; set; }
        public string Location { get; set; }
        public string Resources { get; set; }
        public Microsoft.Office.Interop.Outlook.OlMeetingStatus MeetingStatus { get; set; }
    }

    /// <summary>Exports the storage's appointments to the chosen calendar folder: each one, unless AppointmentSynchronizing cancels it, is
    /// written to the Outlook item whose EntryID its ForeignIdFieldName custom field keeps (a new item the first time).</summary>
    public partial class OutlookExportSynchronizer : Exchange.AppointmentExportSynchronizer, ISupportCalendarFolders
    {
        public OutlookExportSynchronizer(SchedulerDataStorage storage) : base(storage) { }
        public string CalendarFolderName { get; set; }
        public override void Synchronize()
        {
            if (!OutlookExchangeHelper.StandInCalendars.TryGetValue(CalendarFolderName ?? "", out var calendar))
            {
                RaiseException(new InvalidOperationException("Outlook has no calendar folder " + CalendarFolderName));
                return;
            }
            foreach (var apt in Storage.Appointments.Cast<Appointment>().ToList())
            {
                var id = string.IsNullOrEmpty(ForeignIdFieldName) ? null : apt.CustomFields[ForeignIdFieldName] as string;
                var item = calendar.OfType<StandInOutlookAppointment>().FirstOrDefault(i => i.EntryID == id) ?? new StandInOutlookAppointment();
                // Only AllDay and Location are copied to the Outlook item in this stub; subject,
                // start, end, description and status are not written. The DevExpress synchronizer
                // exports the appointment's main fields to Outlook.
                item.AllDayEvent = apt.AllDay; item.Location = apt.Location;
                var e = new OutlookAppointmentSynchronizingEventArgs(apt, item);
                RaiseSynchronizing(e);
                if (e.Cancel) continue;
                if (!calendar.Contains(item)) calendar.Add(item);
                if (!string.IsNullOrEmpty(ForeignIdFieldName)) apt.CustomFields[ForeignIdFieldName] = item.EntryID;
                RaiseSynchronized(new Exchange.AppointmentSynchronizedEventArgs(apt));
            }
        }
    }
}
