namespace RenveDor.Properties {
    /// <summary>
    ///   The program's application settings, read from its .config file (App.config).
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        /// <summary>Connects to the development scan server (localhost:443) and turns the inactivity timeout off.</summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool Debug {
            get {
                return ((bool)(this["Debug"]));
            }
        }
        
        /// <summary>Connects to the scan server QAServer names, without the gateway.</summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool QA {
            get {
                return ((bool)(this["QA"]));
            }
        }
        
        /// <summary>host:port of the scan server used in QA mode.</summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string QAServer {
            get {
                return ((string)(this["QAServer"]));
            }
        }
        
        /// <summary>A page of the update web site; the update check first tries whether it answers.</summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8052/index.html")]
        public string UpdateSiteURL {
            get {
                return ((string)(this["UpdateSiteURL"]));
            }
        }
        
        /// <summary>The update web site's INI that names the newest build ([Version] Version).</summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8052/Bin_Settings/MSWeb.ini")]
        public string UpdateWebIniURL {
            get {
                return ((string)(this["UpdateWebIniURL"]));
            }
        }
    }
}
