using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace ProjectSpecPrint.Tests
{
    static class MonoFileDialog
    {
        /// <summary>
        /// Whether f is Mono's file dialog still listing its folder: that runs on a thread of its own,
        /// which ends the process if the dialog closes first, so such a dialog is answered only after.
        /// </summary>
        public static bool Listing(Form f)
        {
            const BindingFlags any = BindingFlags.NonPublic | BindingFlags.Instance;
            Control view = f.Controls.Cast<Control>().FirstOrDefault(c => c.GetType().Name == "MWFFileView");
            if (view == null)
                return false;
            object vfs = view.GetType().GetField("vfs", any).GetValue(view);
            Thread worker = (Thread)vfs.GetType().GetField("worker", any).GetValue(vfs);
            return worker != null && worker.IsAlive;
        }
    }
}
