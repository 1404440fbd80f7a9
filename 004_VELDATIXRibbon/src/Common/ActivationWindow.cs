/*
 * A modal dialog that shows a message and asks for an activation key. ShowWindow blocks in
 * ShowDialog until the window closes. Validate closes the dialog only when
 * LicenseValidator.IsValidSerial accepts the typed key; otherwise it shows a message box and stays
 * open. Cancel closes without any check, and the online option only reveals a hidden panel.
 */
#pragma warning disable 1591

namespace VELDATIX.Ribbon.Common {
    using System.Windows;
    using System.Windows.Automation;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Windows.Ink;
    using System.Windows.Markup;
    using System.Windows.Media.Animation;
    using Microsoft.Windows.Design;
    using System.Runtime.CompilerServices;


    /// <summary>
    /// ActivationWindow
    /// </summary>
    [ToolboxBrowsable(false)]
    public partial class ActivationWindow : Window {
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal ActivationWindow(){
            this.InitializeComponent();
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal void ShowWindow(string msg){
            // The text has to be set before ShowDialog, because ShowDialog does not return until
            // the window closes.
            this.message.Text = msg;
            this.ShowDialog();
        }





        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Validate(object sender, System.Windows.RoutedEventArgs e){
            // A rejected key keeps the dialog open so the user can try again.
            if (! Licensing.LicenseValidator.IsValidSerial(tbActivationKey.Text)){
                MessageBox.Show("Please enter correct activation key");
                return;
            }
            this.Close();
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void CancelClosed(object sender, System.Windows.RoutedEventArgs e){
            this.Close();
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ReedemOnlineClosed(object sender, System.Windows.RoutedEventArgs e){
            stackPanel.Visibility = Visibility.Visible;
        }
    }
}
