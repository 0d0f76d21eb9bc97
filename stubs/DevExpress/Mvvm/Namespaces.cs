// Stand-in for DevExpress DevExpress.Mvvm.POCO: C# callers name this namespace in using directives but call nothing in
// it here, so it holds only this marker, which lets those using directives compile. (DevExpress.Mvvm.UI holds the
// views' services, in UI.cs.)
namespace DevExpress.Mvvm.POCO
{
    internal static class NamespaceMarker
    {
    }
}
