/*
 * Keeps one lazily created instance, reached through Instance, through which callers share the
 * state of configuration edits. It holds flags for an edited configuration, an edited user
 * configuration and a required new login, plus the edited objects and a username captured at grid
 * load.
 */
using System;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class ConfigFeedback
    {
        public static ConfigFeedback Instance { get { return lazy.Value; } }

        private ConfigFeedback() { }

        private static readonly Lazy<ConfigFeedback> lazy = new Lazy<ConfigFeedback>(() => new ConfigFeedback());

        #region instance fields

        public bool UserNeedsToLoginAgain { get; set; }

        public bool HasConfigBeenEdited { get; set; }

        public KingConfig EditedConfiguration { get; set; }

        public bool HasUserConfigBeenEdited { get; set; }

        public User EditedUserConfiguration { get; set; }

        public string UsernameAtGridLoad { get; set; }

        #endregion
    }
}
