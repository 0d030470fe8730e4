using Microsoft.VisualBasic.Devices;

namespace CalteRen.My
{
    // What VB's My gives a VB program: the computer and default instances of the forms.
    internal static class MyProject
    {
        public static readonly Computer Computer = new Computer();
        public static readonly MyForms Forms = new MyForms();

        internal sealed class MyForms
        {
            private frmPassword _frmPassword;
            private frmSettings _frmSettings;
            private frmDebug _frmDebug;
            private frmAbout _frmAbout;
            private frmSuper _frmSuper;

            // A closed (disposed) form is replaced by a new instance, as VB's default instances are.
            private static T Get<T>(ref T instance) where T : System.Windows.Forms.Form, new()
            {
                if (instance == null || instance.IsDisposed)
                    instance = new T();
                return instance;
            }

            public frmPassword frmPassword => Get(ref _frmPassword);
            public frmSettings frmSettings => Get(ref _frmSettings);
            public frmDebug frmDebug => Get(ref _frmDebug);
            public frmAbout frmAbout => Get(ref _frmAbout);
            public frmSuper frmSuper => Get(ref _frmSuper);
        }
    }
}
