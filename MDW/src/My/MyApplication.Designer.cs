namespace MDW.My
{
    using Microsoft.VisualBasic.ApplicationServices;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    
    
    [EditorBrowsableAttribute(EditorBrowsableState.Never)]
    [GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    internal class MyApplication : ApplicationBase {
        
        public MyApplication() {
        }
    }
}
