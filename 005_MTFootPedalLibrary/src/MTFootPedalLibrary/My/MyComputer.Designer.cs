namespace MTFootPedalLibrary.My {
  using System.CodeDom.Compiler;
  using System.Diagnostics;
  using System.ComponentModel;

  

      [EditorBrowsable(EditorBrowsableState.Never), GeneratedCode("MyTemplate", "10.0.0.0")]
        internal class MyComputer : Microsoft.VisualBasic.Devices.Computer
        {
            [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never)]
            public MyComputer() {}
        }
}
