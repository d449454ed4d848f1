namespace Common.My {
    /// <summary>
    /// This module gets used to set a default value or fetch a user setting.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.7.0.0")]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    internal sealed class MySettings : global::System.Configuration.ApplicationSettingsBase {
        /// <summary>
        /// Wrapped in Synchronized so the one shared settings instance can be read and written from
        /// several threads.
        /// </summary>
        private static MySettings defaultInstance = ((MySettings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new MySettings())));

        /// <summary>
        /// Every caller gets this same instance, so changes made through it are visible everywhere.
        /// </summary>
        public static MySettings Default {
            get {
                return defaultInstance;
            }
        }
    }
}
