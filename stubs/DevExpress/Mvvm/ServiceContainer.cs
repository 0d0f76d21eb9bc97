// Stand-in for DevExpress DevExpress.Mvvm (called members only): ServiceContainer, where views (or tests) register the
// services that a view model finds through GetService.
using System.Collections.Generic;
using System.Linq;

namespace DevExpress.Mvvm
{
    public class ServiceContainer
    {
        // Services for the whole application; a view model's own container falls back to it.
        public static ServiceContainer Default { get; } = new ServiceContainer();

        private readonly List<KeyValuePair<string, object>> services = new List<KeyValuePair<string, object>>();

        public void RegisterService(object service) => RegisterService(null, service);

        // A service registered again under the same key replaces the earlier one.
        public void RegisterService(string key, object service)
        {
            services.RemoveAll(s => s.Key == key && (key != null || ReferenceEquals(s.Value, service)));
            services.Add(new KeyValuePair<string, object>(key, service));
        }

        // Without a key, the latest service of type T wins, an unkeyed one before a keyed one.
        public T GetService<T>(string key = null) where T : class
        {
            var matches = Enumerable.Reverse(services).Where(s => s.Value is T && (key == null || s.Key == key)).ToList();
            var found = (T)(matches.FirstOrDefault(s => s.Key == null).Value ?? matches.FirstOrDefault().Value);
            return found ?? (this == Default ? null : Default.GetService<T>(key));
        }
    }
}
