using System;
using System.Windows.Forms;

namespace MPCrashReporter
{
    /// <summary>
    /// Tells the user that the program hit an error, with the exception's message and full text.
    /// </summary>
    public partial class CrashReporter : Form
    {
        public CrashReporter(Exception exception)
        {
            InitializeComponent();

            lbl_message.Text = exception.Message;
            tb_details.Text = exception.ToString();
        }

        private void btn_close_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
