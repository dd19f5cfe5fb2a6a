/*
 * Shows any bindable data in a grid inside a modal window, and resizes the grid whenever the
 * window is resized.
 */
using System;
using System.Windows.Forms;

namespace FendeLin
{
    public partial class FormTestDt : Form
    {
        public FormTestDt()
        {
            InitializeComponent();
        }
        
        public object DataSource
        {
            set
            {
                dataGridView1.DataSource = value;
            }
        }

        private void FormTestDt_Resize(object sender, EventArgs e)
        {
            // Keeps insets of 40 and 63 pixels from the window's outer size; DoEvents then
            // processes pending messages.
            dataGridView1.Width = this.Width - 40;
            dataGridView1.Height = this.Height - 63;
            Application.DoEvents();
        }
        
        public new void ShowDialog(object value)
        {
            dataGridView1.DataSource = value;
            base.ShowDialog();
        }
    }
}
