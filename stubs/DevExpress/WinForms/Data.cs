// Stand-in for DevExpress.Data (WinForms side): summaries, unbound columns, sort orders, row event args, custom
// filter functions (CriteriaOperator keeps the registered functions) and the mask manager base.
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public enum CustomSummaryProcess { Start, Calculate, Finalize }
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }

    public delegate void CustomSummaryEventHandler(object sender, CustomSummaryEventArgs e);
    public delegate void RowDeletedEventHandler(object sender, RowDeletedEventArgs e);
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);

    public partial class CustomSummaryEventArgs : EventArgs
    {
        public int RowHandle { get; set; }
        public object FieldValue { get; set; }
        public object Item { get; set; }
        public CustomSummaryProcess SummaryProcess { get; set; }
        public int GroupLevel { get; set; }
        public object TotalValue { get; set; }
    }

    public partial class RowDeletedEventArgs : EventArgs
    {
        public RowDeletedEventArgs(int rowHandle, object row) { RowHandle = rowHandle; Row = row; }
        public int RowHandle { get; }
        public object Row { get; }
    }

    public partial class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs() : this(CollectionChangeAction.Refresh, -1) { }
        public SelectionChangedEventArgs(CollectionChangeAction action, int controllerRow) { Action = action; ControllerRow = controllerRow; }
        public CollectionChangeAction Action { get; }
        public int ControllerRow { get; }
    }
}

namespace DevExpress.Data.Filtering
{
    /// <summary>A function that filter and unbound expressions may call by name.</summary>
    public interface ICustomFunctionOperator
    {
        string Name { get; }
        object Evaluate(params object[] operands);
        Type ResultType(params Type[] operands);
    }

    /// <summary>Base of filter criteria; keeps the custom functions registered for expression evaluation.</summary>
    public abstract partial class CriteriaOperator
    {
        static readonly Dictionary<string, ICustomFunctionOperator> customFunctions = new Dictionary<string, ICustomFunctionOperator>(StringComparer.OrdinalIgnoreCase);

        public static void RegisterCustomFunction(ICustomFunctionOperator customFunction)
        {
            if (customFunction == null) throw new ArgumentNullException(nameof(customFunction));
            lock (customFunctions) customFunctions[customFunction.Name] = customFunction;
        }

        public static ICustomFunctionOperator GetCustomFunction(string functionName)
        {
            lock (customFunctions) return functionName != null && customFunctions.TryGetValue(functionName, out var f) ? f : null;
        }
    }
}

namespace DevExpress.Data.Mask
{
    /// <summary>Holds an editor's value while a mask formats it; mask kinds override the text conversion.</summary>
    public partial class MaskManager
    {
        object value;
        public virtual void SetInitialEditValue(object initialEditValue) => value = initialEditValue;
        public virtual object GetCurrentEditValue() => value;
        public virtual string GetCurrentEditText() => Convert.ToString(value);
    }
}
