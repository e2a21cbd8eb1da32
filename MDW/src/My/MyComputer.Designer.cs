namespace MDW.My
{
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    
    
    [GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    [EditorBrowsableAttribute(EditorBrowsableState.Never)]
    internal class MyComputer : Microsoft.VisualBasic.Devices.Computer {
        
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [DebuggerHiddenAttribute()]
        public MyComputer() {
        }
    }
}
