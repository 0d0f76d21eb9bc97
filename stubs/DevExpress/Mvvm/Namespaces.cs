// Stand-in for DevExpress DevExpress.Mvvm.POCO and DevExpress.Mvvm.UI: C# callers name these namespaces in using
// directives but call nothing in them here (the views' services of Mvvm.UI come with the WPF controls), so each holds
// only this marker, which lets those using directives compile.
namespace DevExpress.Mvvm.POCO
{
    internal static class NamespaceMarker
    {
    }
}

namespace DevExpress.Mvvm.UI
{
    internal static class NamespaceMarker
    {
    }
}
