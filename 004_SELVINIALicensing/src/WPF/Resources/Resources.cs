// ResourceWrapper.cs imports this namespace; the form's texts are in its XAML, so it holds nothing.
namespace SELVINIA.Licensing.WPF.Resources
{
}
