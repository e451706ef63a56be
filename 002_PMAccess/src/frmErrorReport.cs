using System.Windows.Forms;

namespace PMAccess
{
    /// <summary>
    /// Shows an error to the user, who may add a note and send it (DialogResult.OK) or cancel.
    /// </summary>
    public partial class frmErrorReport : Form
    {
        public frmErrorReport()
        {
            InitializeComponent();
        }
    }
}
