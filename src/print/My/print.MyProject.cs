/*
 * Declares the My helper classes. MyComputer derives from the Visual Basic Computer device class
 * and MyApplication from ApplicationBase, each with an empty constructor, so the project can reach
 * these Visual Basic runtime services at module level.
 */
namespace print.My {
    
    
    /// <summary>
    /// 在模块级公开 My.Computer。
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    internal class MyComputer : global::Microsoft.VisualBasic.Devices.Computer {
        /// <summary>
        /// Hidden from the editor and the debugger; the constructor adds nothing to the base
        /// Computer setup.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        [global::System.Diagnostics.DebuggerHiddenAttribute()]
        public MyComputer() {
        }
    }
}
namespace print.My {
    
    
    /// <summary>
    /// 在模块级公开 My.Application。
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    internal class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.ApplicationBase {
        /// <summary>
        /// The empty constructor leaves all setup to ApplicationBase.
        /// </summary>
        public MyApplication() {
        }
    }
}
