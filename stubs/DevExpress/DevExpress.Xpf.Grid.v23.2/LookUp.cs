// Stand-ins for DevExpress.Xpf.Grid.LookUp (v23.2): LookUpEdit and LookUpEditSettings, the lookup
// editor and its column settings (values only, as LookUpEditBase/LookUpEditSettingsBase hold them).
using DevExpress.Xpf.Editors;
using DevExpress.Xpf.Editors.Settings;

namespace DevExpress.Xpf.Grid.LookUp
{
    /// <summary>Stand-in for DevExpress.Xpf.Grid.LookUp.LookUpEdit.</summary>
    public class LookUpEdit : LookUpEditBase { }

    /// <summary>Stand-in for DevExpress.Xpf.Grid.LookUp.LookUpEditSettings.</summary>
    public class LookUpEditSettings : LookUpEditSettingsBase { }
}
