namespace WinMailPro {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.13.0.0")]
    internal sealed partial class nlog : global::System.Configuration.ApplicationSettingsBase {
        
        private static nlog defaultInstance = ((nlog)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new nlog())));
        
        public static nlog Default {
            get {
                return defaultInstance;
            }
        }
    }
}
