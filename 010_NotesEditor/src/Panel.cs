/*
 * Implements a sidebar panel that shows a counter line above a list of colored text notes, kept in
 * the panel settings XML. Create places the control in the host window and builds the counter and
 * list controls from the sidebar's control factory. InitializeNotes then replays the saved notes
 * through AddaNote and reads the general settings, and Save writes them back in the same notes,
 * colors and GeneralSettings layout. Paths that add a note set the shared ICL field first;
 * AddaNote maps that translated color name to a text skin and a code from 1 to 9 kept in user-data
 * slot 0. Adding, editing, clearing and property changes all end by refreshing the counter text
 * and the layout.
 */
#define OFFICIAL

using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Runtime.InteropServices;
using System.Diagnostics;
using DesktopSidebar;

namespace NotesEditor
{
	/// <summary>
	/// One object serves as the panel window and as the callback parent for its own counter, list
	/// and details controls, so every child event comes back here.
	/// </summary>
	public class Panel : System.Windows.Forms.UserControl, IPanel, IPanelWindow, IPanelProperties, IPanelContextMenu, ICommandTarget, ITextOutputParent, IListOutputParent, IDetailsWndParent
	{
		ISkinManager	sm;
		/// <summary>
		/// Translated color name that AddaNote reads to color the next row; each add path and each
		/// row edit overwrites it.
		/// </summary>
		string			ICL;
		/// <summary>
		/// Starts as translated White in Create, is passed to the add and properties dialogs, and
		/// is persisted as sDICL.
		/// </summary>
		string			DICL;
		/// <summary>
		/// When false, ArrangeChildren gives the counter zero height and GetFitHeight leaves it
		/// out.
		/// </summary>
		bool			m_bShowNotesCounter = true;
		/// <summary>
		/// Passed to the edit dialog through setsdn and persisted as sSDN.
		/// </summary>
		bool			SDN = true;
		/// <summary>
		/// Drives WrapText on the list and is persisted as sTW.
		/// </summary>
		bool			TW = true;
		private ISidebar m_sidebar = null;
		private IPanelParent m_panelParent = null;
		private IPanelConfig m_panelConfig	= null;
		/// <summary>
		/// Cookie handed to Create and passed back on each call to the panel parent.
		/// </summary>
		private int m_panelCookie = 0;
		private ITextOutput m_notesCounter = null;
		private IListOutput m_notes = null;
		
		#region DLL Imports

		/// <summary>
		/// Win32 SetParent, used to move this control's window under the window handle the host
		/// gives to Create.
		/// </summary>
		[DllImport("user32.dll", EntryPoint="SetParent")]
		
		static extern int SetParent(int hwndChild, int hwndNewParent);

		#endregion 

		private System.ComponentModel.Container components = null;

		#region constructor/deconstructor

		/// <summary>
		/// Only hooks events here; the host objects and the child controls arrive later, in Create.
		/// </summary>
		public Panel()
		{
			this.Resize += new System.EventHandler(this.Panel_Resize);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
		}
		
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) 
				components.Dispose();
			base.Dispose(disposing);
		}
		#endregion

		#region implementation IPanel

		/// <summary>
		/// The host references are stored first because SetCaption and every later callback use
		/// them. Both child controls are created with this control's handle as their parent. ICL
		/// and DICL default to translated White before InitializeNotes can override them, and the
		/// counter text is computed last, after the saved notes are loaded.
		/// </summary>
		public void Create(int hwndParent, Sidebar sidebar, IPanelParent parent, IPanelConfig config, ICanvas canvas, IXmlNode configRoot, IXmlNode panelConfig, IXmlNode settingsRoot, IXmlNode panelSettings, int cookie) 
		{
			m_sidebar = sidebar;
			m_panelParent = parent;
			m_panelCookie = cookie;
			m_panelConfig = config;
			// set the caption of the panel
			m_panelParent.SetCaption(m_panelCookie, "Notes Editor");

			SetParent((int)this.Handle, hwndParent);
			
			sm = m_sidebar.GetSkinManager();

			m_notesCounter = sidebar.GetControlFactory().CreateTextOutput();
			m_notesCounter.Init(sidebar.GetGlobalSettings(), sidebar.GetSkinManager(), this, true);
			m_notesCounter.Create((int)this.Handle,true);

			m_notes = sidebar.GetControlFactory().CreateListOutput();
			m_notes.Init(sidebar.GetGlobalSettings(), sidebar.GetSkinManager(), this, true);
			m_notes.Create((int)this.Handle,true);
			
			m_notes.ShowRowSeparator(true);
			
			// With no saved settings, InitializeNotes returns at once and ICL stays White, so the
			// first added note matches the White branch in AddaNote and gets code 8.
			ICL = m_sidebar.GetTranslator().TranslateCommand("White");
			DICL = m_sidebar.GetTranslator().TranslateCommand("White");
			
			InitializeNotes(panelSettings);
			
			// let the Translator translate the context menus
			sidebar.GetTranslator().TranslateDialog2(new DialogTranslator(this), "NotesEditor.Panel");
			UpdateNoteCounter();			
		}
		
		/// <summary>
		/// Each if compares ICL with a translated color name; the matching branch sets the row's
		/// skin and stores its code in user-data slot 0, running from Black = 1 to Turquoise = 9.
		/// If ICL matches none of the names, the row keeps its default skin and this method stores
		/// no code. Any exception is swallowed.
		/// </summary>
		private void AddaNote(string sNote)
		{
			try
			{
				IListRow nrow = m_notes.AddRow();
				
				if (ICL == m_sidebar.GetTranslator().TranslateCommand("Black")) 
				{
					nrow.SetTextSkin(sm.Name2Id("black"));
					nrow.SetUserData(0, 1);
				}
				
				if (ICL == m_sidebar.GetTranslator().TranslateCommand("Red"))
				{
					nrow.SetTextSkin(sm.Name2Id("red"));
					nrow.SetUserData(0, 2);
				}

				if (ICL == m_sidebar.GetTranslator().TranslateCommand("Green"))
				{
					nrow.SetTextSkin(sm.Name2Id("green"));
					nrow.SetUserData(0, 3);
				}
				
				if (ICL == m_sidebar.GetTranslator().TranslateCommand("Yellow"))
				{
					nrow.SetTextSkin(sm.Name2Id("yellow"));
					nrow.SetUserData(0, 4);
				}

				if (ICL == m_sidebar.GetTranslator().TranslateCommand("Blue"))
				{
					nrow.SetTextSkin(sm.Name2Id("blue"));
					nrow.SetUserData(0, 5);
				}

				if (ICL == m_sidebar.GetTranslator().TranslateCommand("Purple"))
				{
					nrow.SetTextSkin(sm.Name2Id("purple"));
					nrow.SetUserData(0, 6);
				}

				if (ICL == m_sidebar.GetTranslator().TranslateCommand("Orange"))
				{
					nrow.SetTextSkin(sm.Name2Id("orange"));
					nrow.SetUserData(0, 7);
				}

				if (ICL == m_sidebar.GetTranslator().TranslateCommand("White"))
				{
					nrow.SetTextSkin(sm.Name2Id("white"));
					nrow.SetUserData(0, 8);
				}

				if (ICL == m_sidebar.GetTranslator().TranslateCommand("Turquoise")) 
				{
					nrow.SetTextSkin(sm.Name2Id("turquoise"));
					nrow.SetUserData(0, 9);
				}

				// The text is set after the color so the row is fully styled when it is first
				// drawn with content.
				nrow.SetText(sNote);
			}
			catch 
			{
				
			}
		}
		
		/// <summary>
		/// Builds the counter text from the list size with translated words: 0 gives translated "No
		/// Notes", 1 gives "1 " plus translated "Note", and for example 3 gives "3 " plus
		/// translated "Notes".
		/// </summary>
		private void UpdateNoteCounter()
		{
			string t = String.Format("{0} " + m_sidebar.GetTranslator().TranslateCommand("Notes"), m_notes.size());
			if (m_notes.size() == 0)
				t = m_sidebar.GetTranslator().TranslateCommand("No Notes");
			if (m_notes.size() == 1)
				t = String.Format("{0} " + m_sidebar.GetTranslator().TranslateCommand("Note"), m_notes.size());
			m_notesCounter.SetText(t);
		}

		/// <summary>
		/// Reads the notes/ and colors/ children in pairs by index. For note i, child i of colors/
		/// sets ICL when its color attribute equals one of the nine English names, and AddaNote
		/// then adds the text. A value that matches none leaves ICL with the previous note's color.
		/// An exception in the loop shows an OK/Cancel error box with translated messages, and OK
		/// opens a help page.
		/// </summary>
		private void InitializeNotes(IXmlNode root)
		{
			if (root != null) 
			{
				try
				{
					IXmlNode nodenotes = root.GetNode("notes/");
					IXmlNode nodecolors = root.GetNode("colors/");
					// The loop count comes from notes/ only, so each note i expects a colors/
					// child at the same index.
					for (int i = 0; i < nodenotes.GetChildCount(); ++i)
					{
						IXmlNode nchild = nodenotes.GetChild(i);	
						IXmlNode cchild = nodecolors.GetChild(i);	
						if (cchild.GetAttribute("color") == "Black")
							ICL = m_sidebar.GetTranslator().TranslateCommand("Black");
						if (cchild.GetAttribute("color") == "Red")
							ICL = m_sidebar.GetTranslator().TranslateCommand("Red");
						if (cchild.GetAttribute("color") == "Green")
							ICL = m_sidebar.GetTranslator().TranslateCommand("Green");
						if (cchild.GetAttribute("color") == "Yellow")
							ICL = m_sidebar.GetTranslator().TranslateCommand("Yellow");
						if (cchild.GetAttribute("color") == "Blue")
							ICL = m_sidebar.GetTranslator().TranslateCommand("Blue");
						if (cchild.GetAttribute("color") == "Purple")
							ICL = m_sidebar.GetTranslator().TranslateCommand("Purple");
						if (cchild.GetAttribute("color") == "Orange")
							ICL = m_sidebar.GetTranslator().TranslateCommand("Orange");
						if (cchild.GetAttribute("color") == "White")
							ICL = m_sidebar.GetTranslator().TranslateCommand("White");
						if (cchild.GetAttribute("color") == "Turquoise")
							ICL = m_sidebar.GetTranslator().TranslateCommand("Turquoise");
						AddaNote(nchild.GetAttribute("text"));
					}
				}
				catch 
				{
					string headerT = m_sidebar.GetTranslator().Msg("enc");
					string bodyT = m_sidebar.GetTranslator().Msg("ne");
					if (MessageBox.Show(bodyT,headerT,MessageBoxButtons.OKCancel,MessageBoxIcon.Error) == DialogResult.OK)
						Process.Start("http://www.desktopsidebar.com/forums/index.php?showtopic=1925&st=0&#entry11261");					
				}
				
				// These reads sit outside the try, so a missing GeneralSettings node, or an sSDN
				// or sTW value that is not a boolean string, makes the exception reach the caller.
				IXmlNode generalSettings = root.GetNode("GeneralSettings/");
				// Only the exact string "yes" shows the counter; any other value hides it.
				m_bShowNotesCounter = (generalSettings.GetAttribute("value")=="yes");
				SDN = System.Convert.ToBoolean(generalSettings.GetAttribute("sSDN"));
				DICL = generalSettings.GetAttribute("sDICL");
				TW = System.Convert.ToBoolean(generalSettings.GetAttribute("sTW"));
				if (TW) 
					m_notes.WrapText(true);
				else
					m_notes.WrapText(false);
				
			}
		}
		
		/// <summary>
		/// The counter's height (0 when hidden) plus the list's height for the given width, which
		/// matches the split that ArrangeChildren applies.
		/// </summary>
		public int GetFitHeight(int width) 
		{
			return (m_bShowNotesCounter ? m_notesCounter.GetFitHeight() : 0) + m_notes.GetFitHeight(width);
		}
		 
		/// <summary>
		/// Closes both child controls and drops the references to them.
		/// </summary>
		public void Close() 
		{
			m_notesCounter.Close();
			m_notes.Close();
			m_notesCounter = null;
			m_notes = null;
		}
		
		/// <summary>
		/// The panel has no timed work and always answers false.
		/// </summary>
		public bool Tick(bool minute) 
		{
			return false;
		}
		
		/// <summary>
		/// Each row with non-empty text gets a text attribute and a colors/color child whose
		/// attribute maps its user-data code 1–9 back to the English name that InitializeNotes
		/// expects. GeneralSettings stores the counter flag as yes/no, and SDN and TW as
		/// Convert.ToString booleans ("True"/"False"), which Convert.ToBoolean reads back.
		/// </summary>
		public void Save(IXmlBuilder panelSettings, IXmlBuilder settingsRoot) 
		{
			IXmlBuilder notenode = panelSettings.AddChild("notes");
			IXmlBuilder colornode = panelSettings.AddChild("colors");
			for (int i = 0; i < m_notes.size(); ++i)
			{
				IXmlBuilder child =	notenode.AddChild("note");			
				// The add and edit dialog paths store a single space for an empty note, so their
				// rows pass this check.
				if (m_notes.GetRow(i).GetText() != "")
				{
					child.AddAttribute("text", m_notes.GetRow(i).GetText());
					int colorCode = m_notes.GetRow(i).GetUserData(0);
					IXmlBuilder colorchild = colornode.AddChild("color");
					if (colorCode == 1)
						colorchild.AddAttribute("color","Black");
					if (colorCode == 2)
						colorchild.AddAttribute("color","Red");
					if (colorCode == 3)
						colorchild.AddAttribute("color","Green");
					if (colorCode == 4)
						colorchild.AddAttribute("color","Yellow");
					if (colorCode == 5)
						colorchild.AddAttribute("color","Blue");
					if (colorCode == 6)
						colorchild.AddAttribute("color","Purple");
					if (colorCode == 7)
						colorchild.AddAttribute("color","Orange");
					if (colorCode == 8)
						colorchild.AddAttribute("color","White");
					if (colorCode == 9)
						colorchild.AddAttribute("color","Turquoise");	
				}
			}
			IXmlBuilder generalSettings = panelSettings.AddChild("GeneralSettings");
			generalSettings.AddAttribute("value", m_bShowNotesCounter ? "yes" : "no");
			generalSettings.AddAttribute("sSDN", Convert.ToString(SDN));
			generalSettings.AddAttribute("sDICL", DICL);
			generalSettings.AddAttribute("sTW", Convert.ToString(TW));
		}
		
		public IntPtr GetHwnd() 
		{ 
			return this.Handle; 
		} 
		#endregion
		
		#region implementation ITextOutputParent
		/// <summary>
		/// Clicking the counter opens the add dialog. Detail popups are hidden first and the dialog
		/// receives DICL. On OK, the dialog's icl becomes ICL before AddaNote runs, so the new row
		/// takes that color. Context-menu command 101 repeats this same flow.
		/// </summary>
		public void OnClick(ITextOutput textOutput, bool dblclk) 
		{
			try
			{
				m_sidebar.GetControlFactory().HideAllDetails();
				AddNote anote = new AddNote(m_sidebar);
				anote.setdicl(DICL);
				
				if (anote.ShowDialog(this) == DialogResult.OK)
				{
					ICL = anote.icl;

					// An empty note is stored as a single space so that the row still holds text.
					if (anote.GetNote() == "")
						AddaNote(" ");
					else
						AddaNote(anote.GetNote());
					// A new row can change the fit height, so the host re-arranges the panels and
					// the counter is recounted.
					m_notes.Invalidate();
					m_panelParent.ArrangePanels();
					UpdateNoteCounter();
				}
			}
			catch
			{
				
			}
		}
		

		/// <summary>
		/// Lets the host paint the skinned background behind the counter control.
		/// </summary>
		public void OnDrawBackground(ITextOutput textOutput, IGraphics graphics) 
		{
			m_panelParent.DrawControlBackground(graphics, m_panelCookie, textOutput.GetHwnd());
		}
 
		public void OnMouseLeave(ITextOutput textOutput) 
		{
		}
		public void OnShowDetails(ITextOutput textOutput) 
		{
		}
		public void OnMouseHover(ITextOutput textOutput) 
		{
		}
		#endregion
		#region panel window
		/// <summary>
		/// Places the counter at the top at its fit height, or at zero height when hidden, and
		/// starts the list at that y. Example: with a fit height of 20 and a 200 by 300 panel, the
		/// counter gets 0,0,200,20 and the list gets 0,20,200,300.
		/// </summary>
		private void ArrangeChildren() 
		{
			int y = 0;

			this.SuspendLayout();

			if (m_bShowNotesCounter)
				y = m_notesCounter.GetFitHeight();
			
			m_notesCounter.MoveWindow(0,0,this.Size.Width, y);
			m_notes.MoveWindow(0,y,this.Size.Width, this.Height);
			
			this.ResumeLayout(false);
		}

		private void Panel_Resize(object sender, System.EventArgs e)
		{
			ArrangeChildren();	
		}

		/// <summary>
		/// Wraps the paint device context in a host graphics object so the host can draw the panel
		/// background, then releases the HDC.
		/// </summary>
		private void Panel_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			IntPtr dc = e.Graphics.GetHdc();
			IGraphics graphics = m_sidebar.CreateGraphics((int)dc);
			m_panelParent.DrawPanelBackground(graphics, m_panelCookie);
			e.Graphics.ReleaseHdc(dc);		
		}
		#endregion
		#region implementation IPanelProperties
		/// <summary>
		/// Fills the dialog with the current settings. On OK it copies them back, applies TW to
		/// wrapping and re-lays out, because the counter may have been shown or hidden.
		/// </summary>
		public void ShowProperties(int hwnd) 
		{
			CPropertiesDlg dlg = new CPropertiesDlg(m_sidebar);
			dlg.SetShowNotesCounter(m_bShowNotesCounter);
			dlg.setdn(SDN);
			dlg.setdicl(DICL);
			dlg.settw(TW);
			if (dlg.ShowDialog(this) == DialogResult.OK) 
			{
				m_bShowNotesCounter = dlg.GetShowNotesCounter();
				SDN = dlg.dn();
				DICL = dlg.dicl;
				TW = dlg.twt();
				if (TW) 
					m_notes.WrapText(true);
				else
					m_notes.WrapText(false);
				ArrangeChildren();
				UpdateNoteCounter();
			}
		}
		#endregion
		
		#region implementation IPanelContextMenu
		/// <summary>
		/// Builds a popup with the private commands 101 (add) and 102 (empty), which
		/// OnPrivateCommand handles, and adds a separator at position 2.
		/// </summary>
		IntPtr /*HMENU*/ DesktopSidebar.IPanelContextMenu.GetContextMenu(tagPOINT pt) 
		{
			IControlFactory fact = m_sidebar.GetControlFactory();
			IntPtr /*HMENU*/ pMenu = fact.CreatePopupMenu();
			
			string addnote = m_sidebar.GetTranslator().TranslateCommand("Add a note");
			string empty = m_sidebar.GetTranslator().TranslateCommand("Empty");

			fact.InsertMenuItem((int)pMenu, 0, addnote, 101);
			fact.InsertMenuItem((int)pMenu, 0, empty, 102);
			fact.InsertMenuSeparator((int)pMenu, 2);
			
			return pMenu;
		}
		#endregion
		
		#region implementation ICommandTarget
		public void OnUpdatePrivateCommand(int id, IUpdateUI pAction) 
		{
		}
 
		/// <summary>
		/// Command 102 asks a translated Yes/No warning and on Yes clears every note; command 101
		/// runs the same add flow as clicking the counter.
		/// </summary>
		public void OnPrivateCommand(int id) 
		{
			if (id == 102)
			{
				string headerT = m_sidebar.GetTranslator().Msg("enc");
				string bodyT = m_sidebar.GetTranslator().Msg("e");
				if (MessageBox.Show(bodyT, headerT, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
				{
					m_notes.Clear();
					UpdateNoteCounter();
					m_notes.Invalidate();
					m_panelParent.ArrangePanels();
				}
			}

			if (id == 101)
			{
				// add note
				try
				{
					m_sidebar.GetControlFactory().HideAllDetails();
					AddNote anote = new AddNote(m_sidebar);
					anote.setdicl(DICL);
					if (anote.ShowDialog(this) == DialogResult.OK)
					{
						ICL = anote.icl;
						if (anote.GetNote() == "")
							AddaNote(" ");
						else
							AddaNote(anote.GetNote());
						m_notes.Invalidate();
						m_panelParent.ArrangePanels();
						UpdateNoteCounter();
					}
				}
				catch
				{
				}
			}
		}
		 
		public void OnCommand(string cmdName) 
		{
		}
		 
		public void OnUpdateCommand(string cmdName, IUpdateUI pAction) 
		{
		}
		 
		/// <summary>
		/// Images for the two menu commands; any other id gets -1.
		/// </summary>
		public int GetPrivateCommandImage(int id) 
		{
			if (id == 102)
				return 29;
			else if (id == 101)
				return 16;
			else
				return -1;
		}
		#endregion
		#region Child Controls Implementation
		#region implementation IListOutputParent
		/// <summary>
		/// Opens the edit dialog filled with the row's text, SDN and the translated color name for
		/// its code. On OK, the returned icl goes through the same nine-way color mapping as
		/// AddaNote and the text is replaced, with an empty note stored as a single space. An Abort
		/// result deletes the row. The list, the layout and the counter refresh whatever the
		/// result.
		/// </summary>
		void DesktopSidebar.IListOutputParent.OnClick(IListOutput list, IListRow row, bool dbclk) 
		{
			m_sidebar.GetControlFactory().HideAllDetails();
			EditNote anote = new EditNote(m_sidebar);
			{
				anote.SetNote(row.GetText());
				anote.setsdn(SDN);
				int colorCode;
				colorCode = row.GetUserData(0);
				if (colorCode == 1)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("Black"));
				if (colorCode == 2)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("Red"));
				if (colorCode == 3)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("Green"));
				if (colorCode == 4)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("Yellow"));
				if (colorCode == 5)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("Blue"));
				if (colorCode == 6)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("Purple"));
				if (colorCode == 7)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("Orange"));
				if (colorCode == 8)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("White"));
				if (colorCode == 9)
					anote.setcolor(m_sidebar.GetTranslator().TranslateCommand("Turquoise"));
					
				// The result is read afterwards from anote.DialogResult, so both OK and Abort are
				// checked from the same value.
				anote.ShowDialog(this);

				if (anote.DialogResult == DialogResult.OK)
					if (anote.GetNote() == "")
					{
						ICL = anote.icl;
						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Black")) 
						{
							row.SetTextSkin(sm.Name2Id("black"));
							row.SetUserData(0, 1);
						}
				
						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Red"))
						{
							row.SetTextSkin(sm.Name2Id("red"));
							row.SetUserData(0, 2);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Green"))
						{
							row.SetTextSkin(sm.Name2Id("green"));
							row.SetUserData(0, 3);
						}
				
						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Yellow"))
						{
							row.SetTextSkin(sm.Name2Id("yellow"));
							row.SetUserData(0, 4);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Blue"))
						{
							row.SetTextSkin(sm.Name2Id("blue"));
							row.SetUserData(0, 5);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Purple"))
						{
							row.SetTextSkin(sm.Name2Id("purple"));
							row.SetUserData(0, 6);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Orange"))
						{
							row.SetTextSkin(sm.Name2Id("orange"));
							row.SetUserData(0, 7);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("White"))
						{
							row.SetTextSkin(sm.Name2Id("white"));
							row.SetUserData(0, 8);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Turquoise")) 
						{
							row.SetTextSkin(sm.Name2Id("turquoise"));
							row.SetUserData(0, 9);
						}

						row.SetText(" ");
					}
					else
					{
						ICL = anote.icl;
						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Black")) 
						{
							row.SetTextSkin(sm.Name2Id("black"));
							row.SetUserData(0, 1);
						}
				
						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Red"))
						{
							row.SetTextSkin(sm.Name2Id("red"));
							row.SetUserData(0, 2);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Green"))
						{
							row.SetTextSkin(sm.Name2Id("green"));
							row.SetUserData(0, 3);
						}
				
						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Yellow"))
						{
							row.SetTextSkin(sm.Name2Id("yellow"));
							row.SetUserData(0, 4);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Blue"))
						{
							row.SetTextSkin(sm.Name2Id("blue"));
							row.SetUserData(0, 5);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Purple"))
						{
							row.SetTextSkin(sm.Name2Id("purple"));
							row.SetUserData(0, 6);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Orange"))
						{
							row.SetTextSkin(sm.Name2Id("orange"));
							row.SetUserData(0, 7);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("White"))
						{
							row.SetTextSkin(sm.Name2Id("white"));
							row.SetUserData(0, 8);
						}

						if (ICL == m_sidebar.GetTranslator().TranslateCommand("Turquoise")) 
						{
							row.SetTextSkin(sm.Name2Id("turquoise"));
							row.SetUserData(0, 9);
						}

						row.SetText(anote.GetNote());
					}
				// Abort comes from the edit dialog and removes the clicked row.
				if (anote.DialogResult == DialogResult.Abort)
					m_notes.Delete(row);
				m_notes.Invalidate();
				m_panelParent.ArrangePanels();
				UpdateNoteCounter();
			}
		}
		 
		public void OnShowDetails(IListOutput list, IListRow row) 
		{
		}
		 
		public void OnLeave(IListOutput list, IListRow row) 
		{
		}
		 
		public void OnScrolled(IListOutput list) 
		{
		}
		 
		public void OnHover(IListOutput list, IListRow row) 
		{
		} 

		void DesktopSidebar.IListOutputParent.OnDrawBackground(IListOutput list, IGraphics graphics) 
		{
			m_panelParent.DrawControlBackground(graphics, m_panelCookie, list.GetHwnd());
		}
		 
		/// <summary>
		/// Builds a text details window titled with translated "Notec" that holds the full row
		/// text, created with zero offset and size, and hands it to the list to show for that row.
		/// </summary>
		void DesktopSidebar.IListOutputParent.OnShowDetails(IListOutput list, IListRow row) 
		{
			ITextDetailsWnd details = m_sidebar.GetControlFactory().CreateTextDetailsWnd();
			details.Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), m_panelConfig, this, m_sidebar.GetTranslator().TranslateCommand("Notec"));
			DesktopSidebar.tagPOINT offset;
			offset.x = 0; offset.y = 0;
			DesktopSidebar.tagSIZE size;
			size.cx=0; size.cy=0;
			details.Create(this.Handle.ToInt32(), 3, ref offset, ref size);
			details.Set(row.GetText());
			
			// now show the details!
			list.TakeoverDetails(details,row);
		}
		 
		public void OnCreateDetailsWnd(object details) 
		{
		}
		 
		public void OnCloseDetailsWnd(object details) 
		{
		}
		#endregion
 
		#endregion
	}
}
