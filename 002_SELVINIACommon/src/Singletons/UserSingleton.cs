/*
 * Instance returns one lazily created User shared by all callers; the holder class has only a
 * private constructor.
 */
using System;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class UserSingleton
    {
        public static User Instance { get { return lazy.Value; } }

        private UserSingleton() { }

        private static readonly Lazy<User> lazy = new Lazy<User>(() => new User());

    }
}
