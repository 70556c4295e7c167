// Stand-in for the Xceed.Wpf.Toolkit library (not served by any registry): its MessageBox, handed on to WPF's own.
using System.Windows;

namespace Xceed.Wpf.Toolkit
{
    /// <summary>
    /// The buttons of a message box; the values are those of WPF's MessageBoxButton.
    /// </summary>
    public enum MessageBoxButtonEx
    {
        OK = MessageBoxButton.OK,
        YesNo = MessageBoxButton.YesNo
    }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageText, string caption, MessageBoxButtonEx button, MessageBoxImage icon)
        {
            return System.Windows.MessageBox.Show(messageText, caption, (MessageBoxButton)button, icon);
        }
    }
}
