// Stand-in for DevExpress WinForms (DevExpress.XtraEditors.XtraMessageBox): shows the message through
// System.Windows.Forms.MessageBox. Only the overloads the VB code calls.
using System.Windows.Forms;

namespace DevExpress.XtraEditors
{
    public static class XtraMessageBox
    {
        public static DialogResult Show(string text) => MessageBox.Show(text);

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
            => MessageBox.Show(text, caption, buttons, icon);
    }
}
