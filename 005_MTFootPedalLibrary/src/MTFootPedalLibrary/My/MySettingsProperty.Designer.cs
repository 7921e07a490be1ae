namespace MTFootPedalLibrary.My {
  
  
  
  
      [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
      [Microsoft.VisualBasic.HideModuleName()]
      internal sealed class MySettingsProperty {
        
        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")]
        internal static global::MTFootPedalLibrary.My.MySettings Settings {
            get {
                return global::MTFootPedalLibrary.My.MySettings.Default;
            }
        }
    }
}
