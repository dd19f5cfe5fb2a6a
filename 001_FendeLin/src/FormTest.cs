/*
 * An empty form: its constructor builds the designer layout and its load handler does nothing.
 */
using System;
using System.Windows.Forms;

namespace FendeLin
{
    public partial class FormTest : Form
    {
        public FormTest()
        {
            InitializeComponent();
        }

        private void FormTest_Load(object sender, EventArgs e)
        {

        }
    }
}
