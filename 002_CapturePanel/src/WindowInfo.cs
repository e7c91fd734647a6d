/*
 * Groups a window class name, caption and occurrence number into one value.
 */
using System.Windows.Forms;

namespace CapturePanel
{
  public struct WindowInfo 
  {
    public string ClassName;
    public string Caption;
    public int Occurrence;
  }
}
