// Stand-in for DevExpress DevExpress.Mvvm (called members only): ISplashScreenService and its parameterless
// ShowSplashScreen. The service itself is a view's (WPF) behaviour; a view model finds it through GetService.
namespace DevExpress.Mvvm
{
    public interface ISplashScreenService
    {
        bool IsSplashScreenActive { get; }
        void ShowSplashScreen(string documentType);
        void HideSplashScreen();
        void SetSplashScreenState(object state);
        void SetSplashScreenProgress(double progress, double maxProgress);
    }

    public static class SplashScreenServiceExtensions
    {
        public static void ShowSplashScreen(this ISplashScreenService service)
        {
            service.ShowSplashScreen(null);
        }
    }
}
