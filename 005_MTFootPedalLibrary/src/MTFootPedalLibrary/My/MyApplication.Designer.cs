namespace MTFootPedalLibrary.My {
  using System.CodeDom.Compiler;
  using Microsoft.VisualBasic;
  using Microsoft.VisualBasic.CompilerServices;
  using System.ComponentModel;

  

    [EditorBrowsable(EditorBrowsableState.Never), GeneratedCode("MyTemplate", "10.0.0.0")]
    internal class MyApplication : Microsoft.VisualBasic.ApplicationServices.ApplicationBase
    {
        public MyApplication() {}
    }
}
