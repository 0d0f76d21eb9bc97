// Stand-in for DevExpress DevExpress.Mvvm (called members only): ViewModelBase, NavigationViewModelBase and the
// ISupportServices / ISupportParameter hooks through which views hand services and parameters to a view model.
// No WPF type is named here, so the view models run under Mono.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;

namespace DevExpress.Mvvm
{
    public interface ISupportServices
    {
        ServiceContainer ServiceContainer { get; }
    }

    public interface ISupportParameter
    {
        object Parameter { get; set; }
    }

    public abstract class ViewModelBase : INotifyPropertyChanged, ISupportServices, ISupportParameter
    {
        private readonly Dictionary<string, object> propertyBag = new Dictionary<string, object>();
        private object parameter;

        public event PropertyChangedEventHandler PropertyChanged;

        // The program never runs inside a XAML designer here.
        public static bool IsInDesignMode => false;

        protected ServiceContainer ServiceContainer { get; } = new ServiceContainer();

        ServiceContainer ISupportServices.ServiceContainer => ServiceContainer;

        object ISupportParameter.Parameter
        {
            get { return parameter; }
            set { parameter = value; OnParameterChanged(value); }
        }

        protected virtual void OnParameterChanged(object parameter)
        {
        }

        protected T GetService<T>() where T : class => ServiceContainer.GetService<T>();

        protected T GetService<T>(string key) where T : class => ServiceContainer.GetService<T>(key);

        protected void RaisePropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        // Stores value in storage and notifies only when it differs from the stored value.
        protected bool SetProperty<T>(ref T storage, T value, Expression<Func<T>> expression)
        {
            if (EqualityComparer<T>.Default.Equals(storage, value))
            {
                return false;
            }
            storage = value;
            RaisePropertyChanged(PropertyName(expression));
            return true;
        }

        // Properties kept by the view model itself, by name; an unset one reads as default(T).
        protected T GetProperty<T>(Expression<Func<T>> expression)
        {
            object value;
            return propertyBag.TryGetValue(PropertyName(expression), out value) ? (T)value : default(T);
        }

        protected bool SetProperty<T>(Expression<Func<T>> expression, T value)
        {
            if (EqualityComparer<T>.Default.Equals(GetProperty(expression), value))
            {
                return false;
            }
            propertyBag[PropertyName(expression)] = value;
            RaisePropertyChanged(PropertyName(expression));
            return true;
        }

        private static string PropertyName<T>(Expression<Func<T>> expression)
        {
            var body = expression.Body as UnaryExpression;
            return ((MemberExpression)(body?.Operand ?? expression.Body)).Member.Name;
        }
    }

    public abstract class NavigationViewModelBase : ViewModelBase
    {
    }
}
