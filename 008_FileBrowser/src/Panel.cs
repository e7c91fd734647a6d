/*
 * Hosts a file manager control inside a sidebar panel, places a row of skinned toolbar buttons
 * above it, and keeps a named list of favourite folders. The sidebar calls Create, which
 * re-parents the window, builds the buttons and then the child controls, and restores the saved
 * path, view and favourites; Save writes the same three back. Button clicks arrive in OnClick by
 * command id. The file manager reports enabled states, which are stored per command id and used to
 * ignore clicks. The favorites dictionary and the favourites menu items share display names, and
 * every change to either ends by checking again whether the current folder is a favourite.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Collections.Specialized;
using DesktopSidebar;
using ctlFileManager;

namespace FileBrowser
{
	public class Panel : System.Windows.Forms.UserControl, IPanel, IPanelWindow, IDetailsWndParent, ISkinButtonParent
	{
		/// <summary>
		/// Makes the sidebar's window the Win32 parent of this control, with handles passed as
		/// 32-bit ints.
		/// </summary>
		[DllImportAttribute("user32.dll", EntryPoint="SetParent")]
		private static extern int SetParent(int hwndChild, int hwndNewParent);
		
		#region IPanel Member Variables
        
        // required design variable
		private System.ComponentModel.IContainer components;
        
        private IPanelParent m_panelParent = null;
		/// <summary>
		/// Handed back on every call to the panel parent so it knows which panel is calling.
		/// </summary>
		private int m_panelCookie = 0;
		private IPanelConfig m_panelConfig = null;
        private Sidebar m_sidebar = null;
        
		private ISkinButton dsbtnDirUp;
		private ISkinButton dsbtnDelete;
		private ISkinButton dsbtnCopy;
		private ISkinButton dsbtnPaste;
		private ISkinButton dsbtnView;
		private ISkinButton dsbtnRefresh;
		private ISkinButton dsbtnNewFolder;
		private ISkinButton dsbtnFavorites;
		#endregion
		private System.Windows.Forms.ContextMenu cmnuChooseView;
		private System.Windows.Forms.MenuItem cmnuItemLargeIcons;
		private System.Windows.Forms.MenuItem cmnuItemSmallIcons;
		private System.Windows.Forms.MenuItem cmnuItemList;
		private System.Windows.Forms.MenuItem cmnuItemDetails;
		private ctlFileManager.ctlFileManager fileViewer;
		private System.Windows.Forms.ContextMenu cmnuFavorites;
		private System.Windows.Forms.MenuItem cmnuItemAdd;
		private System.Windows.Forms.MenuItem cmnuItemRemove;
		private System.Windows.Forms.MenuItem cmnuItemSeperator;
		/// <summary>
		/// toolbarButtons maps a skin name part such as "Delete" to its button, and its insertion
		/// order sets both the command ids and the left-to-right layout. toolbarButtonStatus maps a
		/// command id to whether that button is enabled.
		/// </summary>
		private ListDictionary toolbarButtons = new ListDictionary(), toolbarButtonStatus = new ListDictionary();
		/// <summary>
		/// Maps a favourite's display name to its folder path; the favourites menu items carry the
		/// same names as their text.
		/// </summary>
		private ListDictionary favorites = new ListDictionary();

		public Panel()
		{            
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Panel));
			this.cmnuChooseView = new System.Windows.Forms.ContextMenu();
			this.cmnuItemLargeIcons = new System.Windows.Forms.MenuItem();
			this.cmnuItemSmallIcons = new System.Windows.Forms.MenuItem();
			this.cmnuItemList = new System.Windows.Forms.MenuItem();
			this.cmnuItemDetails = new System.Windows.Forms.MenuItem();
			this.fileViewer = new ctlFileManager.ctlFileManager();
			this.cmnuFavorites = new System.Windows.Forms.ContextMenu();
			this.cmnuItemAdd = new System.Windows.Forms.MenuItem();
			this.cmnuItemRemove = new System.Windows.Forms.MenuItem();
			this.cmnuItemSeperator = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();
			// 
			// cmnuChooseView
			// 
			this.cmnuChooseView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							this.cmnuItemLargeIcons,
																							this.cmnuItemSmallIcons,
																							this.cmnuItemList,
																							this.cmnuItemDetails});
			// 
			// cmnuItemLargeIcons
			// 
			this.cmnuItemLargeIcons.Checked = true;
			this.cmnuItemLargeIcons.Index = 0;
			this.cmnuItemLargeIcons.RadioCheck = true;
			this.cmnuItemLargeIcons.Text = "Large Icons";
			this.cmnuItemLargeIcons.Click += new System.EventHandler(this.cmnuCVItems_Click);
			// 
			// cmnuItemSmallIcons
			// 
			this.cmnuItemSmallIcons.Index = 1;
			this.cmnuItemSmallIcons.RadioCheck = true;
			this.cmnuItemSmallIcons.Text = "Small Icons";
			this.cmnuItemSmallIcons.Click += new System.EventHandler(this.cmnuCVItems_Click);
			// 
			// cmnuItemList
			// 
			this.cmnuItemList.Index = 2;
			this.cmnuItemList.RadioCheck = true;
			this.cmnuItemList.Text = "List";
			this.cmnuItemList.Click += new System.EventHandler(this.cmnuCVItems_Click);
			// 
			// cmnuItemDetails
			// 
			this.cmnuItemDetails.Index = 3;
			this.cmnuItemDetails.RadioCheck = true;
			this.cmnuItemDetails.Text = "Details";
			this.cmnuItemDetails.Click += new System.EventHandler(this.cmnuCVItems_Click);
			// 
			// fileViewer
			// 
			this.fileViewer.Location = new System.Drawing.Point(0, 0);
			this.fileViewer.Name = "fileViewer";
			this.fileViewer.P_CurrentFolder = "Desktop";
			this.fileViewer.P_FileSpec = "*.*";
			this.fileViewer.P_FocusedColour = System.Drawing.SystemColors.Control;
			this.fileViewer.P_MultiSelect = true;
			this.fileViewer.P_Text = "";
			this.fileViewer.P_UnFocusedColour = System.Drawing.SystemColors.InactiveBorder;
			this.fileViewer.P_View = System.Windows.Forms.View.LargeIcon;
			this.fileViewer.P_WatchInterval = 5000;
			this.fileViewer.Size = new System.Drawing.Size(192, 176);
			this.fileViewer.TabIndex = 0;
			this.fileViewer.View = System.Windows.Forms.View.LargeIcon;
			this.fileViewer.E_FolderChanged += new ctlFileManager.ctlFileManager.LVFolderChanged(this.fileViewer_E_FolderChanged);
			this.fileViewer.ButtonStateChanged += new ctlFileManager.ButtonStateEventHandler(this.fileViewer_ButtonStateChanged);
			// 
			// cmnuFavorites
			// 
			this.cmnuFavorites.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						  this.cmnuItemSeperator,
																						  this.cmnuItemAdd,
																						  this.cmnuItemRemove});
			// 
			// cmnuItemAdd
			// 
			this.cmnuItemAdd.Index = 1;
			this.cmnuItemAdd.RadioCheck = true;
			this.cmnuItemAdd.Text = "Add current folder";
			this.cmnuItemAdd.Click += new System.EventHandler(this.cmnuItemAdd_Click);
			// 
			// cmnuItemRemove
			// 
			this.cmnuItemRemove.Enabled = false;
			this.cmnuItemRemove.Index = 2;
			this.cmnuItemRemove.Text = "Remove current folder";
			this.cmnuItemRemove.Click += new System.EventHandler(this.cmnuItemRemove_Click);
			// 
			// cmnuItemSeperator
			// 
			this.cmnuItemSeperator.Index = 0;
			this.cmnuItemSeperator.Text = "-";
			// 
			// Panel
			// 
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Controls.Add(this.fileViewer);
			this.Name = "Panel";
			this.Size = new System.Drawing.Size(312, 272);
			this.Resize += new System.EventHandler(this.Panel_Resize);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
			this.ResumeLayout(false);

		}
		#endregion

		#region Implementation of IPanel
		// called after creation.
		public void Create(int hwndParent, Sidebar sidebar, IPanelParent parent, IPanelConfig config, ICanvas canvas, IXmlNode configRoot, IXmlNode panelConfig, IXmlNode settingsRoot, IXmlNode panelSettings, int cookie)
		{
			m_sidebar = sidebar;
			m_panelParent = parent;
			m_panelCookie = cookie;
			m_panelConfig = config;

            // Done first so the windows created below live under the sidebar window.
            SetParent(this.Handle.ToInt32(), hwndParent);
            
			m_panelParent.SetCaption(m_panelCookie, "File Browser");
			
			// create toolbar stuff
			InitializeToolbar();
			// InitializeToolbar runs before this, so the buttons already exist when the Resize
			// handler wired here lays them out. InitializeSettings must come after, because it
			// uses fileViewer and the menus.
			InitializeComponent();
			InitializeSettings(panelSettings);
		}

		// called before destruction so that the panel can clean up everything.
		public void Close()
		{
			// Closes each of the eight skin buttons created by InitializeToolbar.
			dsbtnDirUp.Close();
			dsbtnDelete.Close();
			dsbtnCopy.Close();
			dsbtnPaste.Close();
			dsbtnView.Close();
			dsbtnRefresh.Close();
			dsbtnNewFolder.Close();
			dsbtnFavorites.Close();
		}

		// called every second (and once a minute, when minute is true).
		public bool Tick(bool minute) { return false; }

		// called when the user has chosen to save the configuration.
		// add your stuff to the panelSettings and settingsRoot nodes.
		public void Save(IXmlBuilder panelSettings, IXmlBuilder settingsRoot)
		{
			// Written as the path/value attribute that InitializeSettings reads back.
			panelSettings.AddChild("path").AddAttribute("value",fileViewer.P_CurrentFolder);

			// store current view
			string ViewName = "";
			// A view outside these four cases has no name that InitializeSettings matches, so on
			// load it falls back to menu index 0, Large Icons.
			switch(fileViewer.P_View)
			{
				case View.LargeIcon:
					ViewName = "Large Icons";
					break;
				case View.SmallIcon:
					ViewName = "Small Icons";
					break;
				case View.Details:
					ViewName = "Details";
					break;
				case View.List:
					ViewName = "List";
					break;
			}
			panelSettings.AddChild("view").AddAttribute("value",ViewName);

			// store favourites
			IXmlBuilder favoritesNode = panelSettings.AddChild("favorites");
			// Favourites are written in the dictionary's enumeration order, which is also the
			// order in which they are put back into the menu on load.
			foreach(System.Collections.DictionaryEntry item in favorites)
			{
				IXmlBuilder folderNode = favoritesNode.AddChild("folder");
				folderNode.AddAttribute("displayName",(string)item.Key);
				folderNode.AddAttribute("path",(string)item.Value);
			}
			
		}
		//end Save		
	
		// called when the panel is requested to resize itself; return your preferred height.
		public int GetFitHeight(int width) { return 150; }

		// return the hwnd to show within the region.
		public IntPtr GetHwnd() { return this.Handle; }

		// called when the user chooses 'details' in the panel context menu, and when the sidebar starts and your panel was already showing details,
		// if your panel implements a details window interface. note that multiple calls to OnCreateDetailsWnd can occur for the same window!
		public void OnCreateDetailsWnd(object details) { }

		// called when your details window is destroyed.
		public void OnCloseDetailsWnd(object details) {	}
		#endregion

		#region Implementation of ISkinButtonParent
		// called when a toolbar button is clicked
		//---------------------------------------------------------------------
		public void OnClick(ISkinButton button, int commandId)
		{
			// ignore clicks on "disabled" buttons
			if (toolbarButtonStatus.Contains(commandId) && !((bool)toolbarButtonStatus[commandId]))
				return;

			// Ids follow InitializeToolbar's loop over toolbarButtons: DirUp 100, Delete 200, Copy
			// 300, Paste 400, View 500, NewFolder 600, Refresh 700, Favorites 800. The check above
			// treats a button with no recorded status as enabled.
			if (commandId == 100) // Up one level
				fileViewer.F_UpOneLevel();
			else if (commandId == 200) // Delete
				fileViewer.F_DeleteSelectedFiles();
			else if (commandId == 300) // Copy
				fileViewer.F_CopySelectedFiles();
			else if (commandId == 400) // Paste
				fileViewer.F_PasteFromClipboard();
			else if (commandId == 500) // View
			{
				// The view menu opens under the button, at the left and bottom of its rectangle,
				// as a point passed to Show relative to this control.
				tagRECT buttonRect = dsbtnView.GetControlRect();
				Point	ViewPoint = new Point(buttonRect.left, buttonRect.bottom);
				
				cmnuChooseView.Show(this,ViewPoint);
			}
			else if (commandId == 600) // New Folder
				fileViewer.F_CreateFolder();
			else if (commandId == 700) // Refresh
				fileViewer.F_Refresh();
			else if (commandId == 800) // Favorites
			{
				tagRECT buttonRect = dsbtnFavorites.GetControlRect();
				Point	ViewPoint = new Point(buttonRect.left, buttonRect.bottom);
				
				cmnuFavorites.Show(this,ViewPoint);
			}
		}
		#endregion

		#region Implementation of ISkinButtonParent
		public void OnDrawBackground(ISkinButton button, IGraphics graphics)
		{
			// Lets the sidebar paint the skin background behind each button's own window.
			m_panelParent.DrawControlBackground(graphics, m_panelCookie, button.GetHwnd());
		}
		#endregion

		private void InitializeSettings(IXmlNode root)
		{
			if (root != null)
			{				
				try
				{
					// Any exception in this block is swallowed by the catch below, so every step
					// after the failing one is skipped; a failure reading the path, for example,
					// leaves the view and the favourites unloaded.
					string PathName = root.GetNode("path/").GetAttribute("value");
					fileViewer.P_CurrentFolder = PathName;
				
					string ViewName = root.GetNode("view/").GetAttribute("value");
					// An unrecognised view name keeps index 0, so Large Icons is applied.
					int MenuIndex = 0;
					switch(ViewName)
					{
						case "Large Icons":
							MenuIndex = 0;
							break;
						case "Small Icons":
							MenuIndex = 1;
							break;
						case "List":
							MenuIndex = 2;
							break;
						case "Details":
							MenuIndex = 3;
							break;
					}
					// Reuses the menu handler so the check marks and the viewer's view change
					// together.
					cmnuCVItems_Click(cmnuChooseView.MenuItems[MenuIndex],new EventArgs());

					// favorites
					IXmlNode favoritesNode = root.GetNode("favorites/");
					for (int i = 0; i < favoritesNode.GetChildCount(); i++)
					{
						IXmlNode folderNode = favoritesNode.GetChild(i);
						// ListDictionary.Add throws on a repeated display name, and the catch then
						// ends loading of all later favourites.
						favorites.Add(folderNode.GetAttribute("displayName"),folderNode.GetAttribute("path"));
						MenuItem TempItem = new MenuItem(folderNode.GetAttribute("displayName"),new System.EventHandler(this.cmnuFavoritesItems_Click));
						// Inserting at i keeps the saved order and leaves the separator, which
						// starts at index 0, below all favourites; after two entries the separator
						// sits at index 2.
						cmnuFavorites.MenuItems.Add(i,TempItem);
					}
					// The saved folder was set before the favourites were known.
					fileViewer_E_FolderChanged(fileViewer.P_CurrentFolder);
				}
				catch
				{
					// ignore settings errors
				}
			}
		}
		//end InitializeSettings

		private void Panel_Paint(object sender, PaintEventArgs e)
		{
			// Between GetHdc and ReleaseHdc the Graphics object must not be used directly, so the
			// release follows the sidebar drawing.
			System.IntPtr	hdc = e.Graphics.GetHdc();
			
			// create a temporary IGraphics over the HDC and pass that to DrawPanelBackground()
			IGraphics sidebarGraphics = m_sidebar.CreateGraphics(hdc.ToInt32());
			
			m_panelParent.DrawPanelBackground(sidebarGraphics, m_panelCookie);
			
			e.Graphics.ReleaseHdc(hdc);
		}

		// Initialize the toolbar buttons
		//-----------------------------------------------------------------
		private void InitializeToolbar()
		{
			ISkinManager	skinManager	= m_sidebar.GetSkinManager();
			IControlFactory ctlFactory	= m_sidebar.GetControlFactory();
			
			dsbtnDirUp		= ctlFactory.CreateSkinButton();
			dsbtnCopy		= ctlFactory.CreateSkinButton();
			dsbtnPaste		= ctlFactory.CreateSkinButton();
			dsbtnDelete		= ctlFactory.CreateSkinButton();
			dsbtnRefresh	= ctlFactory.CreateSkinButton();
			dsbtnView		= ctlFactory.CreateSkinButton();
			dsbtnNewFolder	= ctlFactory.CreateSkinButton();
			dsbtnFavorites	= ctlFactory.CreateSkinButton();
			
			toolbarButtons.Add("DirUp",dsbtnDirUp);
			toolbarButtons.Add("Delete",dsbtnDelete);
			toolbarButtons.Add("Copy",dsbtnCopy);
			toolbarButtons.Add("Paste",dsbtnPaste);
			toolbarButtons.Add("View",dsbtnView);
			toolbarButtons.Add("NewFolder",dsbtnNewFolder);
			toolbarButtons.Add("Refresh",dsbtnRefresh);
			toolbarButtons.Add("Favorites",dsbtnFavorites);
			
			int commandId = 100;
			foreach(System.Collections.DictionaryEntry item in toolbarButtons)
			{
				// Skin ids come from names such as "FileBrowser.DeleteButton", so the dictionary
				// keys must match the skin names and the names the file manager sends in
				// ButtonStateChanged.
				int buttonId = skinManager.Name2Id("FileBrowser." + item.Key.ToString() + "Button");
				ISkinButton button = (ISkinButton)item.Value;
				
				// The same skin id is used for the normal and checked states, and this panel
				// becomes the button's parent for clicks and background drawing.
				button.Init(skinManager, this, buttonId, buttonId, commandId);
				// Each button gets its own child window under this control's handle.
				button.Create(this.Handle.ToInt32(), true);
				commandId += 100; // all command IDs are unique
			}
		}
		//end InitializeToolbar

		private void Panel_Resize(object sender, System.EventArgs e)
		{
			// Buttons are laid out left to right from x 0, each starting at the previous one's
			// right edge. For example, three 24x20 buttons land at x 0, 24 and 48, LastHeight
			// becomes 20, and the viewer starts at y 22; in a 272-high panel it gets height 250.
			int lastWindowCoord	= 0;
			int LastHeight = 0;
			
			foreach(System.Collections.DictionaryEntry item in toolbarButtons)
			{
				ISkinButton button = (ISkinButton)item.Value;
				tagSIZE buttonSize = button.GetSize();
				button.MoveWindow(lastWindowCoord, 0, buttonSize.cx, buttonSize.cy);
				lastWindowCoord = button.GetControlRect().right;
				LastHeight = System.Math.Max(LastHeight,button.GetControlRect().bottom);
			}
			
			// position the File Manager below the toolbar
			fileViewer.Top = LastHeight + 2;
			fileViewer.Width = this.Width;
			fileViewer.Height = this.Height - fileViewer.Top;
		}

		private void cmnuCVItems_Click(object sender, System.EventArgs e)
		{
			// Check marks are managed by hand: all are cleared and only the sender is checked.
			foreach(MenuItem TempMenu in cmnuChooseView.MenuItems)
				TempMenu.Checked = false;
			((MenuItem)sender).Checked = true;

			// Matching is on menu text, so the strings here, in Save and in InitializeSettings
			// must stay in step.
			switch(((MenuItem)sender).Text)
			{
				case "Large Icons":
					fileViewer.P_View = View.LargeIcon;
					break;
				case "Small Icons":
					fileViewer.P_View = View.SmallIcon;
					break;
				case "List":
					fileViewer.P_View = View.List;
					break;
				case "Details":
					fileViewer.P_View = View.Details;
					break;	
			}
		}

		private void fileViewer_ButtonStateChanged(object sender, ctlFileManager.ButtonStateEventArgs e)
		{
			// Button names that are not in toolbarButtons are ignored.
			if (toolbarButtons.Contains(e.ButtonName))
			{
				ISkinButton button = (ISkinButton)toolbarButtons[e.ButtonName];
				
				// An enabled button uses a skin name such as "FileBrowser.PasteButton", and a
				// disabled one "FileBrowser.PasteButtonDisabled".
				string skinName = "FileBrowser." + e.ButtonName + "Button";
				if (!e.Enabled)
					skinName += "Disabled";
				
				int skinID = m_sidebar.GetSkinManager().Name2Id(skinName);
				// A zero id from Name2Id leaves the current skin in place, but the status below is
				// still recorded.
				if (skinID != 0)
				{
					button.SetNormalSkin(skinID);
					button.SetCheckedSkin(skinID);
				}
				
				// using the command ID is redundant, but it limits the amount of loops
				// when the toolbar buttons are clicked
				toolbarButtonStatus[button.GetCommandId()] = e.Enabled;
			}
		}

		private void cmnuFavoritesItems_Click(object sender, System.EventArgs e)
		{
			// Looks up the path by the clicked item's text, which relies on the text being the
			// dictionary key.
			fileViewer.P_CurrentFolder = (string)favorites[((MenuItem)sender).Text];
		}//end cmnuFavoritesItems_Click

		private void cmnuItemAdd_Click(object sender, System.EventArgs e)
		{
			// prompt for folder name
			JGInput AddFolderName = new JGInput("Add Current Folder","Please enter the title for the new favorites entry.",System.IO.Path.GetFileName(fileViewer.P_CurrentFolder));
			if (AddFolderName.ShowDialog(this) == DialogResult.OK)
			{
				// Display names must be unique. A second favourite for the same folder cannot be
				// added from here, because Add is disabled while the current folder is already
				// listed.
				if (favorites.Contains(AddFolderName.Result))
					MessageBox.Show("There is already a favorite with this name.","File Browser Panel Error");
				else
				{
					favorites.Add(AddFolderName.Result, fileViewer.P_CurrentFolder);
					MenuItem TempItem = new MenuItem(AddFolderName.Result,new System.EventHandler(this.cmnuFavoritesItems_Click));
					// New entries go to the top of the menu, above older favourites and the
					// separator.
					cmnuFavorites.MenuItems.Add(0,TempItem);
					// The current folder is now a favourite, so this turns Add off and Remove on.
					fileViewer_E_FolderChanged(fileViewer.P_CurrentFolder);
				}
			}
		}//end cmnuItemAdd_Click

		private void cmnuItemRemove_Click(object sender, System.EventArgs e)
		{
			// remove this item
			string ItemName = "";
			// Removes the first favourite whose path equals the current folder; the break right
			// after Remove is required because changing the dictionary invalidates the enumerator.
			foreach(System.Collections.DictionaryEntry item in favorites)
			{
				if ((string)item.Value == fileViewer.P_CurrentFolder)
				{
					ItemName = (string)item.Key;
					favorites.Remove(ItemName);
					break;
				}
			}
			// Then drops the menu item with the same display name.
			foreach(MenuItem TempItem in cmnuFavorites.MenuItems)
			{
				if (TempItem.Text == ItemName)
				{
					cmnuFavorites.MenuItems.Remove(TempItem);
					break;
				}
			}
			fileViewer_E_FolderChanged(fileViewer.P_CurrentFolder);
		}//end cmnuItemRemove_Click

		private void fileViewer_E_FolderChanged(string selectedFolder)
		{
			// check if this folder is in the favorites list
			bool EnableAddItem = true;
			// Each stored path is compared with the folder by exact, case-sensitive string
			// equality.
			foreach(string TempFolder in favorites.Values)
			{
				if (TempFolder == selectedFolder)
				{
					EnableAddItem = false;
					break;
				}
			}// end for each
			// Add and Remove are always set opposite to each other, so Remove is offered only when
			// the current folder is already a favourite.
			cmnuItemAdd.Enabled = EnableAddItem;
			cmnuItemRemove.Enabled = !cmnuItemAdd.Enabled;
		}//end fileViewer_E_FolderChanged
	}
}
