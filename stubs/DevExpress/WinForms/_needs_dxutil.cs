// Minimum of other helpers' types that dxutil's stand-ins use (deleted at merge; the owners' declarations win).
namespace DevExpress.XtraEditors.Controls
{
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
}
