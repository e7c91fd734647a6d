/*
 * Sets translated text on a form: its caption, and the Text of controls held in the form's fields,
 * which are looked up by field name through reflection.
 */
using System.Windows.Forms;
using System.Reflection;

namespace DesktopSidebar
{
	public class DialogTranslator : IDialogTranslator
	{
		private Control form;

		public DialogTranslator(Control _form) => form = _form;

		public void SetCaption(string caption) => form.Text = caption;

		public void SetControl(string control, string caption)
		{
			// Names with no matching field, or fields not typed as a Control subclass, are skipped
			// without error.
			FieldInfo fi = form.GetType().GetField(control, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public);
			if (fi != null && fi.FieldType.IsSubclassOf(typeof(Control)))
			{
				Control c = (Control)fi.GetValue(form);
				c.Text = caption;
			}
		}
	}
}
