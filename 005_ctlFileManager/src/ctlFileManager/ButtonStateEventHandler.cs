/*
 * Declares a delegate type for handlers that receive a sender and ButtonStateEventArgs.
 */
namespace ctlFileManager
{
   public delegate void ButtonStateEventHandler(object sender, ButtonStateEventArgs e);
}
