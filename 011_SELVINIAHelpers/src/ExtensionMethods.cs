using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;

namespace SELVINIA.Helpers
{
    public static class ExtensionMethods
    {
        /// <summary>
        /// The first length characters, or the whole text when it is shorter; null stays null (the
        /// models and the data layer pass optional texts, such as an approval row's comments).
        /// </summary>
        public static string Left(this string value, int length)
        {
            return value == null || value.Length <= length ? value : value.Substring(0, length);
        }

        /// <summary>
        /// The [Description] text of an enum value, or its name when it has none.
        /// </summary>
        public static string GetDescription(this Enum value)
        {
            var field = value.GetType().GetField(value.ToString());
            var attribute = field?.GetCustomAttribute<DescriptionAttribute>();
            return attribute?.Description ?? value.ToString();
        }

        public static bool IsLong(this string value)
        {
            return long.TryParse(value, out _);
        }

        /// <summary>
        /// The text as a number ("00123" gives 123), or 0 when it is not one.
        /// </summary>
        public static long ToLongOrDefault(this string value)
        {
            return long.TryParse(value, out long result) ? result : 0;
        }

        /// <summary>
        /// One entry per public readable property whose value differs between the two objects,
        /// with both values as text.
        /// </summary>
        public static List<Changes> ComparePropertyValues<T>(this T oldObject, T newObject)
        {
            var changes = new List<Changes>();
            foreach (var property in typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.CanRead && p.GetIndexParameters().Length == 0))
            {
                object oldValue = property.GetValue(oldObject);
                object newValue = property.GetValue(newObject);
                if (!Equals(oldValue, newValue))
                {
                    changes.Add(new Changes
                    {
                        PropertyName = property.Name,
                        OldValue = oldValue?.ToString(),
                        NewValue = newValue?.ToString()
                    });
                }
            }
            return changes;
        }
    }
}
