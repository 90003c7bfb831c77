/*
 * Shows the two strings from the exception view model in text boxes, closes on the OK button, and
 * copies the message and details to the clipboard with a line break between them.
 */
using System;
using System.Windows;
using Browser.Infrastructure;

namespace ExcepptionBox
{
    /// <summary>
    /// Interaction logic for ExceptionWindow.xaml
    /// </summary>
    public partial class ExceptionWindow : Window, IView
    {

        /// <summary>
        /// The setter only copies the strings into the text boxes, so later changes to the model do
        /// not show in the window.
        /// </summary>
        public ExceptionViewModel Model
        {
            set
            {
                txtMessage.Text = value.Message;
                txtDetails.Text = value.Details;
            }
        }
        
        public ExceptionWindow()
        {
            InitializeComponent();            
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        #region IView Members

        public Browser.Infrastructure.IViewModel ViewModel { get; set; }

        #endregion

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            Clipboard.SetText(txtMessage.Text + System.Environment.NewLine + txtDetails.Text);
        }
    }
}
