namespace ClipboardViewer
{
  using System;
  using System.Drawing;
  using System.ComponentModel;
  using System.Windows.Forms;
  using System.Data;
  using System.Resources;
  using System.Runtime.InteropServices;
  using System.Threading;
  using System.IO;
  using DesktopSidebar;
  using ClipObjects;

  /// <summary>
  /// Sidebar panel that keeps a history of clipboard contents.
  /// </summary>
  public class ClipboardPanel : UserControl, IPanel, IPanelWindow, IPanelProperties, IListOutputParent, IDetailsWndParent, ISkinButtonParent, IPanelContextMenu, ICommandTarget
  {
    #region data members

    private System.ComponentModel.IContainer components;

    private int m_MaxEntries = DEFAULT_ENTRIES;           // maximum entries to clipboard
    private int m_MaxEntriesToDisplay = DEFAULT_ENTRIES;  // maximum entries to display
    private bool m_bClearWindowsClipboard = false;        // also clear windows clipboard
    private bool m_bShowSingleLineText = true;            // show only first line of text
    private bool m_bSimpleMode = true;                    // use default clipboard mechanism
    private bool m_bPreventDuplicates = true;             // prevent duplicates in clipboard store
    private bool m_bSerializeToFile = true;               // serialize store to file
    private string m_ClipFileName;   // bmp file name
    private string m_SerializeFile;  // clipboard store file name

    private ClipObjects.ClipObjectStore m_ClipObjectStore = null;

    private int m_RowToDelete = -1;     // row selected through the context menu

    private ISidebar m_sidebar;         // parent sidebar

    private IPanelParent m_panelParent; // parent for getting specific panel data
    private IPanelConfig m_panelConfig; // configuration object for current skin
    private int m_panelCookie;          // cookie to use during callbacks

    private ICommandManager m_commandManager;
    private ClipboardNotificationForm m_ClipboardNotificationForm;

    private IListOutput m_Clips;

    private System.Windows.Forms.ImageList ToolbarImageList;
    private System.Windows.Forms.ToolBarButton m_ClearButton;

    #endregion

    #region constructor

    public ClipboardPanel()
    {
      string appData = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
      m_ClipFileName = appData+@"\Desktop Sidebar\Clipboard";
      m_SerializeFile = appData+@"\Desktop Sidebar\ClipObjects.bin";
    }

    #endregion

    #region IPanel interface methods

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      try
      {
        if(disposing)
        {
          if(components != null)
          {
            components.Dispose();
          }
        }
        base.Dispose(disposing);
      }
      catch (System.Exception e)
      {
        this.m_sidebar.Log("ClipboardViewer::Dispose - "+e.Message);
      }
    }

    #region Windows Form Designer generated code
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ClipboardPanel));
      this.ToolbarImageList = new System.Windows.Forms.ImageList(this.components);
      this.m_ClearButton = new System.Windows.Forms.ToolBarButton();
      
      this.SuspendLayout();
      // 
      // ToolbarImageList
      // 
      this.ToolbarImageList.ImageSize = new System.Drawing.Size(16, 16);
      this.ToolbarImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ToolbarImageList.ImageStream")));
      this.ToolbarImageList.TransparentColor = System.Drawing.Color.Yellow;
      // 
      // m_ClearButton
      // 
      this.m_ClearButton.ImageIndex = 0;
      this.m_ClearButton.ToolTipText = "Clear the clipboard";

      // ClipboardPanel
      // 
      this.BackColor = System.Drawing.SystemColors.Control;
      this.Cursor = System.Windows.Forms.Cursors.Hand;
      this.Size = new System.Drawing.Size(180, 144);
      this.Resize += new System.EventHandler(this.ClipboardPanel_Resize);
      this.Paint += new System.Windows.Forms.PaintEventHandler(this.ClipboardPanel_Paint);
      this.ResumeLayout(false);
    }
    #endregion

    /// <summary>
    /// Display the properties dialog
    /// </summary>
    /// <param name="hwnd">Handle to a window to use as the properties dialog parent.</param>
    public void ShowProperties(int hwnd)
    {
      try
      {
        m_sidebar.GetControlFactory().HideAllDetails();
        CPropertiesDlg propertiesDlg = new CPropertiesDlg(m_sidebar);
        propertiesDlg.MaxItemsUpDown = m_MaxEntries;
        propertiesDlg.MaxItemsToDisplayUpDown = m_MaxEntriesToDisplay;
        propertiesDlg.EmptyWindowsClipboard = m_bClearWindowsClipboard;
        propertiesDlg.ShowSingleLineText = m_bShowSingleLineText;
        propertiesDlg.SimpleMode = m_bSimpleMode;
        propertiesDlg.PreventDuplicates = m_bPreventDuplicates;
        propertiesDlg.SerializeToFile = m_bSerializeToFile;

        if (propertiesDlg.ShowDialog(this) == DialogResult.OK)
        {
          m_MaxEntries = propertiesDlg.MaxItemsUpDown;
          m_MaxEntriesToDisplay = propertiesDlg.MaxItemsToDisplayUpDown;
          m_bClearWindowsClipboard = propertiesDlg.EmptyWindowsClipboard;
          m_bShowSingleLineText = propertiesDlg.ShowSingleLineText;
          m_bSimpleMode = propertiesDlg.SimpleMode;
          m_bPreventDuplicates = propertiesDlg.PreventDuplicates;
          m_bSerializeToFile = propertiesDlg.SerializeToFile;

          lock(m_ClipObjectStore)
          {
            if (m_ClipObjectStore.m_ClipObjects.Count > m_MaxEntries)
            {
              m_ClipObjectStore.m_ClipObjects.RemoveRange(m_MaxEntries, m_ClipObjectStore.m_ClipObjects.Count - m_MaxEntries);
              SaveClipboardData();
            }
          }

          AddClipsToOutput();
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::ShowProperties - "+e.Message);
      }
    }


    /// <summary>
    /// Invoked when the detail wnd is about to be created
    /// </summary>
    /// <param name="details">Detail being created</param>
    public void OnCreateDetailsWnd(object details)
    {
    }


    /// <summary>
    /// Invoked when the detail wnd is closing
    /// </summary>
    /// <param name="details">Detail being closed</param>
    public void OnCloseDetailsWnd(object details)
    {
      try
      {
        if (m_ClipFileName.Length > 0)
        {
          if (File.Exists(m_ClipFileName + ".bmp"))
          {
            File.Delete(m_ClipFileName + ".bmp");
          }
          if (File.Exists(m_ClipFileName + ".wmf"))
          {
            File.Delete(m_ClipFileName + ".wmf");
          }
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::OnCloseDetailsWnd - "+e.Message);
      }
    }


    /// <summary>
    /// Create a panel for this control
    /// </summary>
    /// <param name="hwndParent">The parent window.</param>
    /// <param name="Sidebar">A reference to the Sidebar interface.</param>
    /// <param name="parent">The IPanelParent interface of the parent panel.</param>
    /// <param name="config">The IPanelConfig interface of the parent sidebar.</param>
    /// <param name="canvas">The ICanvas object with which the panel should use to draw.</param>
    /// <param name="configRoot">A reference to the config XML node.</param>
    /// <param name="panelConfig">A reference to the panel XML node in the config XML.</param>
    /// <param name="settingsRoot">A reference to the settings XML node.</param>
    /// <param name="panelSettings">A reference to the panel XML node in the settings DOM.</param>
    /// <param name="cookie">A cookie which the panel should use to identify itself to its parent during callbacks.</param>
    public void Create(int hwndParent, Sidebar Sidebar, IPanelParent parent, IPanelConfig config, ICanvas canvas, IXmlNode configRoot, IXmlNode panelConfig, IXmlNode settingsRoot, IXmlNode panelSettings, int cookie)
    {
      m_sidebar = Sidebar;
      m_panelParent = parent;
      m_panelCookie = cookie;
      m_panelConfig = config;
      m_commandManager = m_sidebar.GetCommandManager();

      try
      {
        m_panelParent.SetCaption(m_panelCookie, "Clipboard Viewer");

        SetParent((int)Handle, hwndParent);

        m_Clips = m_sidebar.GetControlFactory().CreateListOutput();
				m_Clips.Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), this, true);
        m_Clips.Create((int)Handle, true);
        m_Clips.ShowRowSeparator(true);

        InitializeClips(panelSettings);

        InitializeComponent();

        m_ClipboardNotificationForm = new ClipboardNotificationForm(this);
        m_ClipboardNotificationForm.Show();
        m_ClipboardNotificationForm.Visible = false;

        AddClipsToOutput();
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::Create - "+e.Message);
      }
    }

    [DllImport("user32.dll",EntryPoint="SetParent")]
    private static extern int SetParent(int hwndChild,	// handle to window
      int hwndNewParent 	// new parent window
    );


    /// <summary>
    /// Retrieve the panel window handle
    /// </summary>
    /// <returns>The panel's window handle</returns>
    /// <remarks>This function is only called after IPanel::Create.</remarks>
    public IntPtr GetHwnd()
    {
      return Handle;
    }


    /// <summary>
    /// Draw the list background
    /// </summary>
    /// <param name="list">List being drawing.</param>
    /// <param name="graphics">IGraphics interface through which drawing will occur.</param>
    void IListOutputParent.OnDrawBackground(IListOutput list, IGraphics graphics)
    {
      m_panelParent.DrawControlBackground(graphics, m_panelCookie, list.GetHwnd());
    }


    /// <summary>
    /// Repaints the window.
    /// </summary>
    private void ClipboardPanel_Paint(object sender, System.Windows.Forms.PaintEventArgs pea)
    {
      try
      {
        IntPtr hDC = pea.Graphics.GetHdc();
        IGraphics iGraph = m_sidebar.CreateGraphics((int)hDC);
        m_panelParent.DrawPanelBackground(iGraph, m_panelCookie);
        pea.Graphics.ReleaseHdc(hDC);
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::ClipboardPanel_Paint - "+e.Message);
      }
    }


    /// <summary>
    /// Arranges the panel's children.
    /// </summary>
    private void ArrangeChildren()
    {
      try
      {
        this.SuspendLayout();

        m_Clips.MoveWindow(0, 0, Size.Width, Size.Height);

        this.ResumeLayout(false);
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::ArrangeChildren - "+e.Message);
      }
    }


    /// <summary>
    /// Respond to a resize event.
    /// </summary>
    private void ClipboardPanel_Resize(object sender, System.EventArgs e)
    {
      ArrangeChildren();
    }


    /// <summary>
    /// Determines the height of the panel based on the given width.
    /// </summary> 
    /// <param name="width">The width of the panel in pixels.</param>
    /// <returns>The height of the panel in pixels.</returns>
    public int GetFitHeight(int width)
    {
      if (m_Clips.size() > m_MaxEntriesToDisplay)
      {
        return m_Clips.GetFitHeight(width) / m_Clips.size() * m_MaxEntriesToDisplay;
      }
      return m_Clips.GetFitHeight(width);
    }


    /// <summary>
    /// Close the panel, releasing all resources.
    /// </summary>
    public void Close()
    {
      m_ClipboardNotificationForm.Close();
      m_Clips.Close();
      m_Clips = null;
    }


    /// <summary>
    /// Process timer event.
    /// </summary>
    /// <param name="minute">This param is true if it's time to recalc the data.</param>
    /// <returns>Return true to redraw the panel</returns>
    public bool Tick(bool minute)
    {
      return false ;
    }

    #endregion

    #region local methods

    private void InitializeClips(IXmlNode root)
    {
      try
      {
        if (root != null)
        {
          IXmlNode maxentries = root.GetNode("maxentries/");
          m_MaxEntries = Convert.ToInt32(maxentries.GetAttribute("value"));
          if (m_MaxEntries < MIN_ENTRIES || m_MaxEntries > MAX_ENTRIES)
          {
            m_MaxEntries = DEFAULT_ENTRIES;
          }

          IXmlNode maxentriestodisplay = root.GetNode("maxentriestodisplay/");
          m_MaxEntriesToDisplay = Convert.ToInt32(maxentriestodisplay.GetAttribute("value"));
          if (m_MaxEntriesToDisplay < MIN_ENTRIES || m_MaxEntriesToDisplay > MAX_ENTRIES || m_MaxEntriesToDisplay > m_MaxEntries)
          {
            m_MaxEntriesToDisplay = m_MaxEntries;
          }

          IXmlNode clearwindowsclipboard = root.GetNode("clearwindowsclipboard/");
          m_bClearWindowsClipboard = clearwindowsclipboard.GetAttribute("value") == "yes" ? true : false;

          IXmlNode showsinglelinetext = root.GetNode("showsinglelinetext/");
          m_bShowSingleLineText = showsinglelinetext.GetAttribute("value") == "yes" || showsinglelinetext.GetAttribute("value") == string.Empty ? true : false;

          IXmlNode simplemode = root.GetNode("simplemode/");
          m_bSimpleMode = simplemode.GetAttribute("value") == "yes" || simplemode.GetAttribute("value") == string.Empty ? true : false;

          IXmlNode preventduplicates = root.GetNode("preventduplicates/");
          m_bPreventDuplicates = preventduplicates.GetAttribute("value") == "yes" || preventduplicates.GetAttribute("value") == string.Empty ? true : false;

          IXmlNode serializetofile = root.GetNode("serializetofile/");
          m_bSerializeToFile = serializetofile.GetAttribute("value") == "yes" || serializetofile.GetAttribute("value") == string.Empty ? true : false;
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::InitializeClips - "+e.Message);
      }

      LoadClipboardData();
    }


    public void Save(IXmlBuilder panelSettings, IXmlBuilder settingsRoot)
    {
      try
      {
        IXmlBuilder maxentries = panelSettings.AddChild("maxentries");
        maxentries.AddAttribute("value", m_MaxEntries.ToString());

        IXmlBuilder maxentriestodisplay = panelSettings.AddChild("maxentriestodisplay");
        maxentriestodisplay.AddAttribute("value", m_MaxEntriesToDisplay.ToString());

        IXmlBuilder clearwindowsclipboard = panelSettings.AddChild("clearwindowsclipboard");
        clearwindowsclipboard.AddAttribute("value", m_bClearWindowsClipboard ? "yes" : "no");

        IXmlBuilder showsinglelinetext = panelSettings.AddChild("showsinglelinetext");
        showsinglelinetext.AddAttribute("value", m_bShowSingleLineText ? "yes" : "no");

        IXmlBuilder simplemode = panelSettings.AddChild("simplemode");
        simplemode.AddAttribute("value", m_bSimpleMode ? "yes" : "no");

        IXmlBuilder preventduplicates = panelSettings.AddChild("preventduplicates");
        preventduplicates.AddAttribute("value", m_bPreventDuplicates ? "yes" : "no");

        IXmlBuilder serializetofile = panelSettings.AddChild("serializetofile");
        serializetofile.AddAttribute("value", m_bSerializeToFile ? "yes" : "no");
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::Save - "+e.Message);
      }
    }


    /// <summary>
    /// Save the clipboard store
    /// </summary>
    private void SaveClipboardData()
    {
      if (m_bSerializeToFile)
      {
        lock(m_ClipObjectStore)
        {
          StoreRestore storeRestore = new StoreRestore(ref m_ClipObjectStore, m_SerializeFile);
          ThreadStart ts = new ThreadStart(storeRestore.Serialize);
          Thread th = new Thread(ts);
          th.Priority = System.Threading.ThreadPriority.Lowest;
          th.Name = "ClipboardViewerStoreRestore";
          th.Start();
        }
      }
    }


    /// <summary>
    /// Restore the clipboard store
    /// </summary>
    private void LoadClipboardData()
    {
      if (m_bSerializeToFile)
      {
        if (File.Exists(m_SerializeFile))
        {
          try
          {
            m_ClipObjectStore = StoreRestore.Deserialize(m_SerializeFile);
          }
          catch (System.Exception e)
          {
            MessageBox.Show(e.Message);
            m_sidebar.Log("ClipboardViewer::InitializeClips - "+e.Message);
            m_ClipObjectStore = null;
          }
        }
      }

      if (m_ClipObjectStore == null)
      {
        m_ClipObjectStore = new ClipObjects.ClipObjectStore();
      }
    }


    /// <summary>
    /// Handle clipboard change notification
    /// </summary>
    public void ClipboardChanged()
    {
      try
      {
        GetClipboardData();
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::ClipboardChanged - "+e.Message);
      }
    }


    /// <summary>
    /// Retrieve current clipboard contents
    /// </summary>
    private void GetClipboardData()
    {
      try
      {
        if (m_bSimpleMode)
        {
          GetSimpleClipboardData();
        }
        else
        {
          GetExtendedClipboardData();
        }
        SaveClipboardData();
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::GetClipboardData - "+e.Message);
      }
    }


    /// <summary>
    /// Retrieve current clipboard contents the traditional way
    /// </summary>
    private void GetExtendedClipboardData()
    {
      try
      {
        IDataObject iData = Clipboard.GetDataObject();

        if (iData == null)
        {
          // System clipboard is empty.
          return;
        }

        object clipObject = null;
        object displayObject = null;
        string longName = "";
        string shortName = "";
        string[] ary = iData.GetFormats(false);
        string selectedClipFormat = "";
        DataObject dataObj = new DataObject();
        foreach (string clipFormat in ary)
        {
          if (iData.GetDataPresent(clipFormat))
          {
            dataObj.SetData(clipFormat, false, iData.GetData(clipFormat));
          }
        }

        foreach (string clipFormat in ary)
        {
          if (clipFormat.ToLower() == DataFormats.Bitmap.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Bitmap))
            {
              clipObject = iData.GetData(DataFormats.Bitmap);
              longName = "< bitmap >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.CommaSeparatedValue.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.CommaSeparatedValue))
            {
              clipObject = iData.GetData(DataFormats.CommaSeparatedValue);
              longName = iData.GetData(DataFormats.Text, true) as string;
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Dib.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Dib))
            {
              clipObject = iData.GetData(DataFormats.Dib);
              displayObject = iData.GetData(DataFormats.Bitmap, true);
              longName = "< bitmap >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Dif.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Dif))
            {
              clipObject = iData.GetData(DataFormats.Dif);
              longName = "< data interchange format >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.EnhancedMetafile.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.EnhancedMetafile))
            {
              clipObject = iData.GetData(DataFormats.EnhancedMetafile);
              displayObject = iData.GetData(DataFormats.Bitmap, true);
              longName = "< metafile >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.FileDrop.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.FileDrop))
            {
              string[] files = (string[])iData.GetData(DataFormats.FileDrop);
              clipObject = files;

              if (files.Length == 1)
              {
                shortName = Path.GetFileName(files[0]);
                longName = files[0];
              }
              else
              {
                shortName = "< " + files.Length.ToString() + " files >";
                foreach (string file in files)
                {
                  longName = longName + file + "\r\n";
                }
              }
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Html.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Html))
            {
              clipObject = iData.GetData(DataFormats.Html);
              longName = iData.GetData(DataFormats.Text, true) as string;
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Locale.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Locale))
            {
              clipObject = iData.GetData(DataFormats.Locale);
              longName = "< culture format >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.MetafilePict.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.MetafilePict))
            {
              clipObject = iData.GetData(DataFormats.MetafilePict);
              displayObject = iData.GetData(DataFormats.Bitmap, true);
              longName = "< metafile >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.OemText.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.OemText))
            {
              clipObject = iData.GetData(DataFormats.OemText);
              longName = iData.GetData(DataFormats.Text, true) as string;
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Palette.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Palette))
            {
              clipObject = iData.GetData(DataFormats.Palette);
              longName = "< palette >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.PenData.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.PenData))
            {
              clipObject = iData.GetData(DataFormats.PenData);
              displayObject = iData.GetData(DataFormats.Bitmap, true);
              longName = "< pen strokes >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Riff.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Riff))
            {
              clipObject = iData.GetData(DataFormats.Riff);
              longName = "< resource interchange file >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Rtf.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Rtf))
            {
              clipObject = iData.GetData(DataFormats.Rtf);
              longName = iData.GetData(DataFormats.Text, true) as string;
              if (longName == null || longName.Length <= 0)
              {
                longName = iData.GetData(DataFormats.Rtf, true) as string;
              }
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Serializable.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Serializable))
            {
              clipObject = iData.GetData(DataFormats.Serializable);
              longName = "< windows forms object >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.StringFormat.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.StringFormat))
            {
              clipObject = iData.GetData(DataFormats.StringFormat);
              longName = iData.GetData(DataFormats.Text, true) as string;
            }
          }
          else if (clipFormat.ToLower() == DataFormats.SymbolicLink.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.SymbolicLink))
            {
              clipObject = iData.GetData(DataFormats.SymbolicLink);
              longName = "< symbolic link >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Text.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Text))
            {
              clipObject = iData.GetData(DataFormats.Text);
              longName = iData.GetData(DataFormats.Text, true) as string;
            }
          }
          else if (clipFormat.ToLower() == DataFormats.Tiff.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.Tiff))
            {
              clipObject = iData.GetData(DataFormats.Tiff);
              longName = "< tagged image file >";
            }
          }
          else if (clipFormat.ToLower() == DataFormats.UnicodeText.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.UnicodeText))
            {
              clipObject = iData.GetData(DataFormats.UnicodeText);
              longName = iData.GetData(DataFormats.Text, true) as string;
            }
          }
          else if (clipFormat.ToLower() == DataFormats.WaveAudio.ToLower())
          {
            if (iData.GetDataPresent(DataFormats.WaveAudio))
            {
              clipObject = iData.GetData(DataFormats.WaveAudio);
              longName = "< wave audio >";
            }
          }

          if (clipObject != null)
          {
            selectedClipFormat = clipFormat;
            break;
          }
        }

        if (clipObject == null)
        {
          string type = iData.GetType().ToString();
					clipObject = iData.GetData(type);
          if (clipObject != null)
          {
            longName = clipObject.ToString();
					}
        }

        if (clipObject != null && longName.Length > 0)
        {
          int exists = FindObject(clipObject, displayObject, longName);
          if (exists == 0)
          {
            // the object already exists - do nothing
            return;
          }

          lock(m_ClipObjectStore)
          {
            if (exists > 0)
            {
              // the object exists somewhere in the list - remove it
              m_ClipObjectStore.m_ClipObjects.RemoveAt(exists);
            }
            else if (m_ClipObjectStore.m_ClipObjects.Count >= m_MaxEntries)
            {
              // remove last item
              m_ClipObjectStore.m_ClipObjects.RemoveAt(m_ClipObjectStore.m_ClipObjects.Count - 1);
            }
          }

          if (shortName.Length <= 0)
          {
            shortName = longName;
          }
          int i = shortName.IndexOf('\r');
          if (i > 0)
          {
            shortName = shortName.Substring(0, i);
          }
          else
          {
            i = shortName.IndexOf('\n');
            if (i > 0)
            {
              shortName = shortName.Substring(0, i);
            }
          }

          lock(m_ClipObjectStore)
          {
            m_ClipObjectStore.m_ClipObjects.Insert(0, new MyClipObject(ary, selectedClipFormat, longName, shortName, dataObj, displayObject));
          }

          AddClipsToOutput();
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::GetExtendedClipboardData - "+e.Message);
      }
    }


    /// <summary>
    /// Retrieve current clipboard contents the simple way
    /// </summary>
    private void GetSimpleClipboardData()
    {
      try
      {
        IDataObject iData = Clipboard.GetDataObject();
        if (iData == null)
        {
          // System clipboard is empty.
          return;
        }

        object clipObject = null;
        string longName = "";
        string shortName = "";
        string[] ary = iData.GetFormats(false);
        string selectedClipFormat = "";

        if (iData.GetDataPresent(DataFormats.Bitmap, true))
        {
          selectedClipFormat = DataFormats.Bitmap;
          clipObject = iData.GetData(DataFormats.Bitmap);
          longName = "< bitmap >";
        }
        else if (iData.GetDataPresent(DataFormats.FileDrop))
        {
          selectedClipFormat = DataFormats.FileDrop;
          string[] files = (string[])iData.GetData(DataFormats.FileDrop);
          clipObject = files;
          if (files.Length == 1)
          {
            shortName = Path.GetFileName(files[0]);
            longName = files[0];
          }
          else
          {
            shortName = "< " + files.Length.ToString() + " files >";
            foreach (string file in files)
            {
              longName = longName + file + "\r\n";
            }
          }
        }
        else if (iData.GetDataPresent(DataFormats.Rtf))
        {
          selectedClipFormat = DataFormats.Rtf;
          clipObject = iData.GetData(DataFormats.Rtf);
          longName = iData.GetData(DataFormats.Text, true) as string;
          if (longName == null || longName.Length <= 0)
          {
            longName = iData.GetData(DataFormats.Rtf, true) as string;
          }
        }
        else if (iData.GetDataPresent(DataFormats.Text, true))
        {
          selectedClipFormat = DataFormats.Text;
          clipObject = iData.GetData(DataFormats.Text, true);
          longName = clipObject as string;
        }
        else
        {
          // we don't handle this type of data yet
          return;
        }

        if (clipObject != null && longName.Length > 0)
        {
          int exists = FindObject(clipObject, null, longName);
          if (exists == 0)
          {
            // the object already exists - do nothing
            return;
          }

          lock(m_ClipObjectStore)
          {
            if (exists > 0)
            {
              // the object exists somewhere in the list - remove it
              m_ClipObjectStore.m_ClipObjects.RemoveAt(exists);
            }
            else if (m_ClipObjectStore.m_ClipObjects.Count >= m_MaxEntries)
            {
              // remove last item
              m_ClipObjectStore.m_ClipObjects.RemoveAt(m_ClipObjectStore.m_ClipObjects.Count - 1);
            }
          }

          if (shortName.Length <= 0)
          {
            shortName = longName;
          }
          int i = shortName.IndexOf('\r');
          if (i > 0)
          {
            shortName = shortName.Substring(0, i);
          }
          else
          {
            i = shortName.IndexOf('\n');
            if (i > 0)
            {
              shortName = shortName.Substring(0, i);
            }
          }

          lock(m_ClipObjectStore)
          {
            m_ClipObjectStore.m_ClipObjects.Insert(0, new MyClipObject(ary, selectedClipFormat, longName, shortName.Trim() /*truncate some white space*/, clipObject, null));
          }

          AddClipsToOutput();
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::GetSimpleClipboardData - "+e.Message);
      }
    }

    // search all entries trying to find a match
    private int FindObject(object clipObject, object displayObject, string longName)
    {
      int pos = -1;

      if (m_bPreventDuplicates)
      {
        try
        {
          MyClipObject storeObject;
          lock(m_ClipObjectStore)
          {
            for (int i = 0; i < m_ClipObjectStore.m_ClipObjects.Count; i++)
            {
              storeObject = m_ClipObjectStore.m_ClipObjects[i] as MyClipObject;
              if (storeObject.m_selectedClipFormat == DataFormats.Bitmap || storeObject.m_selectedClipFormat == DataFormats.Dib || storeObject.m_selectedClipFormat == DataFormats.MetafilePict || storeObject.m_selectedClipFormat == DataFormats.EnhancedMetafile)
              {
                Bitmap storeBitmap;
                if (storeObject.m_displayObject != null)
                {
                  storeBitmap = storeObject.m_displayObject as Bitmap;
                  if (storeBitmap == null)
                  {
                    IDataObject iStoreData = storeObject.m_displayObject as IDataObject;
                    if (iStoreData != null)
                    {
                      storeBitmap = iStoreData.GetData(DataFormats.Bitmap) as Bitmap;
                    }
                  }
                }
                else
                {
                  storeBitmap = storeObject.m_dataObject as Bitmap;
                  if (storeBitmap == null)
                  {
                    IDataObject iStoreData = storeObject.m_dataObject as IDataObject;
                    if (iStoreData != null)
                    {
                      storeBitmap = iStoreData.GetData(DataFormats.Bitmap) as Bitmap;
                    }
                  }
                }

                Bitmap testBitmap;

                testBitmap = clipObject as Bitmap;
                if (testBitmap == null)
                {
                  testBitmap = displayObject as Bitmap;
                  if (testBitmap == null)
                  {
                    IDataObject iTestData = clipObject as IDataObject;
                    if (iTestData != null)
                    {
                      testBitmap = iTestData.GetData(DataFormats.Bitmap) as Bitmap;
                    }
                  }
                }

                if (storeBitmap == null || testBitmap == null)
                {
                  continue;
                }

                uint storeBitmapHash = BitmapHasher.GetBitmapHashValue(storeBitmap);
                uint testBitmapHash = BitmapHasher.GetBitmapHashValue(testBitmap);

                if (storeBitmapHash != testBitmapHash)
                {
                  continue;
                }

                pos = i;
                break;
              }
              else if (storeObject.m_selectedClipFormat == DataFormats.CommaSeparatedValue || storeObject.m_selectedClipFormat == DataFormats.FileDrop || storeObject.m_selectedClipFormat == DataFormats.Html || storeObject.m_selectedClipFormat == DataFormats.OemText || storeObject.m_selectedClipFormat == DataFormats.StringFormat || storeObject.m_selectedClipFormat == DataFormats.SymbolicLink || storeObject.m_selectedClipFormat == DataFormats.Text || storeObject.m_selectedClipFormat == DataFormats.UnicodeText)
              {
                if (longName != storeObject.m_longName)
                {
                  continue;
                }

                pos = i;
                break;
              }
              else if (m_bSimpleMode)
              {
                if (longName != storeObject.m_longName)
                {
                  continue;
                }

                pos = i;
                break;
              }
              else
              {
                if (!storeObject.m_dataObject.Equals(clipObject))
                {
                  continue;
                }
                pos = i;
                break;
              }
            }
          }
        }
        catch (System.Exception e)
        {
          m_sidebar.Log("ClipboardViewer::FindObject - "+e.Message);
        }
      }

      return pos;
    }


    /// <summary>
    /// This method populates the list
    /// </summary>
    private void AddClipsToOutput()
    {
      try
      {
        m_Clips.Clear();

        IListRow rowAdd;

        lock(m_ClipObjectStore)
        {
          if (m_ClipObjectStore.m_ClipObjects.Count == 0)
          {
            // Empty List
            rowAdd = m_Clips.AddRow();
            rowAdd.SetText("<-- Empty -->");

            rowAdd.SetUserData(0, -1);
          }
          else
          {
            MyClipObject clipObj;
            for (int i = 0; i < m_ClipObjectStore.m_ClipObjects.Count; i++)
            {
              clipObj = m_ClipObjectStore.m_ClipObjects[i] as MyClipObject;

              if (clipObj != null)
              {
                rowAdd = m_Clips.AddRow();

                if (clipObj.m_selectedClipFormat == DataFormats.Text)
                {
                  if (m_bShowSingleLineText)
                  {
                    // Add the short name
                    rowAdd.SetText(clipObj.m_shortName);
                  }
                  else
                  {
                    // Add the long name
                    rowAdd.SetText(clipObj.m_longName);
                  }
                }
                else
                {
                  // Add the short name
                  rowAdd.SetText(clipObj.m_shortName);
                }

                rowAdd.SetUserData(0, i);
              }
            }
          }
        }

        m_Clips.Invalidate();
        m_panelParent.ArrangePanels();
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::AddClipsToOutput - "+e.Message);
      }
    }


    /// <summary>
    /// Delete the item from the list
    /// </summary>
    /// <param name="rownum">Index of the item to be deleted</param>
    private void DeleteRow(int rownum)
    {
      try
      {
        lock(m_ClipObjectStore)
        {
          if (rownum >= 0 && rownum < m_Clips.size())
          {
            m_ClipObjectStore.m_ClipObjects.RemoveAt(rownum);
            AddClipsToOutput();
            SaveClipboardData();
            if (rownum == 0 && m_ClipObjectStore.m_ClipObjects.Count > 0)
            {
              m_ClipboardNotificationForm.ClearClipboard();
              AddToClipboard(m_ClipObjectStore.m_ClipObjects[0] as MyClipObject);
            }
            else if (m_ClipObjectStore.m_ClipObjects.Count == 0)
            {
              m_ClipboardNotificationForm.ClearClipboard();
            }
          }
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::DeleteRow - "+e.Message);
      }
    }
    #endregion

    #region IListOutputParent interface methods

    #region OnClick 

    /// <summary>
    /// React to the user clicking on a list row
    /// </summary>
    /// <param name="list">List in which the user clicked.</param>
    /// <param name="row">Row on which the user clicked.</param>
    /// <param name="dbclk">True if the row was double-clicked, else false.</param>
    void IListOutputParent.OnClick(IListOutput list, IListRow row, bool dbclk)
    {
      try
      {
        m_sidebar.GetControlFactory().HideAllDetails();

        int i = row.GetUserData(0);
        if (i >= 0 && i < m_Clips.size())
        {
          MyClipObject clipObj = null;
          lock(m_ClipObjectStore)
          {
            clipObj = m_ClipObjectStore.m_ClipObjects[i] as MyClipObject;
            m_sidebar.GetControlFactory().HideAllDetails();

            m_ClipObjectStore.m_ClipObjects.RemoveAt(i);
            m_Clips.Invalidate();
            m_sidebar.GetControlFactory().HideAllDetails();
          }
          AddToClipboard(clipObj);
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::IListOutputParent.OnClick - "+e.Message);
      }
    }


    private void AddToClipboard(MyClipObject ClipObject)
    {
      if (m_bSimpleMode)
      {
        DataObject dataObj = new DataObject();
        if (ClipObject.m_selectedClipFormat == DataFormats.Rtf)
        {
          dataObj.SetData(DataFormats.Text, true, ClipObject.m_longName);
        }
        dataObj.SetData(ClipObject.m_selectedClipFormat, true, ClipObject.m_dataObject);
        Clipboard.SetDataObject(dataObj, true);
      }
      else
      {
        Clipboard.SetDataObject(ClipObject.m_dataObject, true);
      }
    }
    #endregion

    #region OnShowDetails 

    /// <summary>
    /// React to the user hovering over a list row long enough for a detail window to appear
    /// </summary>
    /// <param name="list">List over which the user hovered.</param>
    /// <param name="row">Row over which the user hovered.</param>
    void IListOutputParent.OnShowDetails(IListOutput list, IListRow row)
    {
      try
      {
        int i = row.GetUserData(0);
        if (i < 0 || i >= m_Clips.size())
        {
          return;
        }

        tagRECT rect = list.GetRowRect(row);

        tagPOINT pos;
        pos.x = 0;
        pos.y = 0;

        tagSIZE size;
        size.cx = 0;
        size.cy = 0;

        bool showText = true;

        MyClipObject clipObj = null;
        lock(m_ClipObjectStore)
        {
          clipObj = m_ClipObjectStore.m_ClipObjects[i] as MyClipObject;
        }

        if (clipObj.m_selectedClipFormat == DataFormats.Bitmap || clipObj.m_selectedClipFormat == DataFormats.Dib || clipObj.m_selectedClipFormat == DataFormats.MetafilePict || clipObj.m_selectedClipFormat == DataFormats.EnhancedMetafile)
        {
          try
          {
            Bitmap bitmap;
            if (clipObj.m_displayObject != null)
            {
              bitmap = clipObj.m_displayObject as Bitmap;
              if (bitmap == null)
              {
                IDataObject iData = clipObj.m_displayObject as IDataObject;
                if (iData != null)
                {
                  bitmap = iData.GetData(DataFormats.Bitmap) as Bitmap;
                }
              }
            }
            else
            {
              bitmap = clipObj.m_dataObject as Bitmap;
              if (bitmap == null)
              {
                IDataObject iData = clipObj.m_dataObject as IDataObject;
                if (iData != null)
                {
                  bitmap = iData.GetData(DataFormats.Bitmap) as Bitmap;
                }
              }
            }

            if (bitmap != null)
            {
              IHTMLDetailsWnd html = m_sidebar.GetControlFactory().CreateHTMLDetailsWnd();
              html.Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), m_panelConfig, this, "Clipboard Viewer");
              html.Create((int)this.Handle, (int)(DetailsWndFlags.DETAILS_WND_SHADOW | DetailsWndFlags.DETAILS_WND_CLOSE_ON_MOUSE_MOVE), ref pos, ref size);
              bitmap.Save(m_ClipFileName + ".bmp", System.Drawing.Imaging.ImageFormat.Bmp);
              string html_str = "<HEAD><BODY><img border=\"0\" src=\"" + m_ClipFileName + ".bmp\"></BODY></HEAD>";
              html.Set(html_str);
              list.TakeoverDetails(html, row);
              showText = false;
            }
          }
          catch (System.Exception e)
          {
            m_sidebar.Log("ClipboardViewer::IListOutputParent.OnShowDetails - "+e.Message);
          }
        }

        if (showText)
        {
          tagSIZE defSize = m_panelConfig.GetDetailsSize();
          ITextDetailsWnd text = m_sidebar.GetControlFactory().CreateTextDetailsWnd();
          text.Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), m_panelConfig, this, "Clipboard Viewer");
          text.Create((int)this.Handle, (int)(DetailsWndFlags.DETAILS_WND_SHADOW | DetailsWndFlags.DETAILS_WND_CLOSE_ON_MOUSE_MOVE), ref pos, ref size);
          text.Set(clipObj.m_longName);
          list.TakeoverDetails(text, row);
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::IListOutputParent.OnShowDetails - "+e.Message);
      }
    }


    #endregion

    #region OnLeave 

    /// <summary>
    /// React to the user ceasing to hover over the list.
    /// </summary>
    /// <param name="list">List over which the user was hovering.</param>
    /// <param name="row">Row over which the user was hovering.</param>
    public void OnLeave(IListOutput list, IListRow row)
    {
    }
    #endregion

    #region OnScrolled 

    /// <summary>
    /// React to the user scrolling through the list.
    /// </summary>
    /// <param name="list">List that was scrolled.</param>
    public void OnScrolled(IListOutput list)
    {
    }
    #endregion

    #region OnHover 
    public void OnHover(IListOutput list, IListRow row)
    {
    }
    #endregion

    #endregion

    #region ISkinButtonParent interface methods

    /// <summary>
    /// Clear the dropdown list
    /// </summary>
    private void ClearClipboard()
    {
      try
      {
        lock(m_ClipObjectStore)
        {
          m_ClipObjectStore.m_ClipObjects.Clear();
        }
        m_Clips.Clear();
        if (m_bClearWindowsClipboard)
        {
          m_ClipboardNotificationForm.ClearClipboard();
        }
        else
        {
          GetClipboardData();
        }
        AddClipsToOutput();
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::ClearClipboard - "+e.Message);
      }
    }


    /// <summary>
    /// Respond to a button click.
    /// </summary>
    /// <param name="button">The skin button that was clicked.</param>
    /// <param name="commandId">The Id of the associated command.</param>
    /// <remarks>This is only called if the button has been clicked AND the button callback cookie is set in your paneldef.xml</remarks>
    public void OnClick(ISkinButton button, int commandId)
    {
    }


    /// <summary>
    /// Handle drawing of button background
    /// </summary>
    /// <param name="button">The skin button being drawn.</param>
    /// <param name="graphics">The IGraphics interface with which the button should draw.</param>
    /// <remarks>If the button supports this, you will see a new parameter in the paneldef.xml where you can enable or disable this function.
    /// Ignore this function if it's not present.</remarks>
    public void OnDrawBackground(ISkinButton button, IGraphics graphics)
    {
    }

    #endregion

    #region IPanelContextMenu interface methods

    // IPanelContextMenu : common panel context menu.
    private enum ClipboardMenuItem
    {
      ClearClipboard = 1001,
      DeleteItem = 1002
    };


    /// <summary>
    /// Retrieve private context menu for a panel. System context menu items are added automatically.
    /// </summary>
    /// <param name="pt">Contains the point at which the context menu was launched in screen coordinates.</param>
    /// <returns>HMENU or native type</returns>
    IntPtr IPanelContextMenu.GetContextMenu(tagPOINT pt)
    {
      m_sidebar.GetControlFactory().HideAllDetails();
      IControlFactory iControlFactory = m_sidebar.GetControlFactory();
      
			IntPtr hMenu = iControlFactory.CreatePopupMenu();
      try
      {
        IListRow row = m_Clips.GetRowFromPoint(pt);
        if (row != null)
        {
          m_RowToDelete = row.GetUserData(0);
          if (m_RowToDelete >= 0 && m_RowToDelete < m_Clips.size())
          {
            iControlFactory.InsertMenuItem((int)hMenu, 0, "Delete Item", (int)ClipboardMenuItem.DeleteItem);
            iControlFactory.InsertMenuSeparator((int)hMenu, 1);
          }
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::IPanelContextMenu.GetContextMenu - "+e.Message);
      }

      iControlFactory.InsertMenuItem((int)hMenu, 0, "Clear Clipboard", (int)ClipboardMenuItem.ClearClipboard);
      iControlFactory.InsertMenuSeparator((int)hMenu, 1);

      return hMenu;
    }
    #endregion

    #region ICommandTarget interface methods

    /// <summary>
    /// Respond to the event that a command from paneldef.xml was invoked.
    /// </summary>
    /// <param name="cmdName">The command string from paneldef.xml. Only commands registered with the command manager from paneldef.xml will be passed.</param>
    public void OnCommand(string cmdName)
    {
    }


    /// <summary>
    /// Allows the command target to update the UI for a given command.
    /// </summary>
    /// <param name="cmdName">The command to update.</param>
    /// <param name="pAction">UI update manager.</param>
    public void OnUpdateCommand(string cmdName, IUpdateUI pAction)
    {
    }


    /// <summary>
    /// Allows the command target to update the UI for a given private command (see IPanelContextMenu).
    /// </summary>
    /// <param name="id">The command to update.</param>
    /// <param name="pAction">UI update manager.</param>
    public void OnUpdatePrivateCommand(int id, IUpdateUI pAction)
    {
    }


    /// <summary>
    /// Respond to the event that a command from GetContextMenu was invoked.
    /// </summary>
    /// <param name="id">The ID of the command identifier from GetContextMenu. Only commands
    /// added by the panel will be passed. System defined commands from m_pPrivateBase.
    /// will be passed to the command target that registered with m_pPrivateBase.
    /// </param>
    public void OnPrivateCommand(int id)
    {
      m_sidebar.GetControlFactory().HideAllDetails();
      try
      {
        switch ((ClipboardMenuItem)id)
        {
          case ClipboardMenuItem.ClearClipboard:
            ClearClipboard();
            break;
          case ClipboardMenuItem.DeleteItem:
            DeleteRow(m_RowToDelete);
            break;
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::OnPrivateCommand - "+e.Message);
      }
    }


    /// <summary>
    /// Gets the image index for a command that lives in a panel's private context menu.
    /// </summary>
    /// <param name="id">Private command called id.</param>
    /// <returns>The image index.</returns>
    public int GetPrivateCommandImage(int id)
    {
      int imageIndex = -1;
      try
      {
        switch ((ClipboardMenuItem)id)
        {
          case ClipboardMenuItem.ClearClipboard:
            imageIndex = -1;
            break;
          case ClipboardMenuItem.DeleteItem:
            imageIndex = 7;
            break;
        }
      }
      catch (System.Exception e)
      {
        m_sidebar.Log("ClipboardViewer::GetPrivateCommandImage - "+e.Message);
      }
      return imageIndex;
    }

    #endregion

    #region "constants"

    private static int MIN_ENTRIES = 1;
    private static int MAX_ENTRIES = 99;
    private static int DEFAULT_ENTRIES = 10;

    public class MyToolbar : ToolBar
    {
      public MyToolbar()
      {
        SetStyle(ControlStyles.UserPaint, true);
        SetStyle(ControlStyles.SupportsTransparentBackColor, true);
        this.BackColor = Color.Transparent;
      }
    };

    #endregion
  }
}
