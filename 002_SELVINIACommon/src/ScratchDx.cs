namespace DevExpress.Mvvm { public interface IMessageBoxService{} public interface ISplashScreenService{} }
