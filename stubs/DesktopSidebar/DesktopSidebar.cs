// Stand-in for the sidebar host's interop assembly: the host's types exactly as the plug-ins use them
// (../shared/host-api.md). The host program itself is stubs/SidebarHost.
using System;

namespace DesktopSidebar
{
    // ---------------- structs ----------------
    public struct tagPOINT { public int x; public int y; }            // 003 009 010 014 015; exactly 2 fields (definite assignment)
    public struct tagSIZE  { public int cx; public int cy; }          // 001 003 006 008 009 010 012 014 015; exactly 2 fields
    public struct tagRECT  { public int left; public int top; public int right; public int bottom; } // 001 003 008 (top unused)

    // ---------------- enums (values not visible in code) ----------------
    [Flags] public enum DetailsWndFlags { DETAILS_WND_SHADOW = 1, DETAILS_WND_CLOSE_ON_MOUSE_MOVE = 2 } // 003
    public enum EGlobalParam { eGlobalBarPosition, DETAILS_SHOW_DELAY, DETAILS_HIDE_DELAY } // 012; 014; 014
    public enum ESkinState { normal = 0 }                             // 006 (011 passes 0 in the same slot of Get)

    // ---------------- opaque ----------------
    public interface IGraphics { }        // all panels: passed back to IPanelParent.Draw*Background
    public interface ICanvas { }          // IPanel.Create parameter
    public interface ICommandManager { }  // 003
    public interface IUpdateUI { }        // 003 009 010 (ICommandTarget parameter)

    // ---------------- host-implemented ----------------
    public interface ISidebar
    {
        void RegisterPanel(string panelClass, string caption, string description, int imageList,
                           string arg5, string group, string arg7, string arg8, string arg9, int pluginCookie); // all 13 plugins
        IControlFactory GetControlFactory();     // 001 002 003 006 007 008 009 010 012 013 014 015
        ISkinManager GetSkinManager();           // 001 002 003 006 007 008 009 010 011 012 013 014 015
        IGlobalSettings GetGlobalSettings();     // 001 002 003 007 009 010 012 013 014 015
        ITranslator GetTranslator();             // 006 007 009 010
        ICommandManager GetCommandManager();     // 003
        IGraphics CreateGraphics(int hdc);       // 002 003 006 007 008 010 011 012 013 014
        void Log(string message);                // 003
    }
    /// <summary>
    /// Unlike the coclass interface a type library import produces, this one has no ComImport, Guid
    /// or CoClass attribute. It cannot be created with new, and it cannot be cast from a COM
    /// object, so a managed class must supply the host object.
    /// </summary>
    public interface Sidebar : ISidebar { }      // parameter type of Load/Create; must convert implicitly to ISidebar (003 009 010 015 006 007 014)

    public interface IGlobalSettings { int GetInt(EGlobalParam param); } // 012 014 (name invented)

    public interface IControlFactory
    {
        ITextOutput CreateTextOutput();            // 002 007 010 013
        IListOutput CreateListOutput();            // 003 009 010
        IBarChart CreateBarChart();                // 001 015
        ISkinButton CreateSkinButton();            // 006 008 012
        IDetailsWnd CreateDetailsWnd();            // 014
        ITextDetailsWnd CreateTextDetailsWnd();    // 003 009 010 014 015
        IHTMLDetailsWnd CreateHTMLDetailsWnd();    // 003
        void HideAllDetails();                     // 003 010 014
        IntPtr CreatePopupMenu();                  // 003 009 010
        void InsertMenuItem(int hMenu, int position, string text, int commandId); // 003 009 010
        void InsertMenuSeparator(int hMenu, int position);                        // 003 009 010
    }

    public interface ISkinManager
    {
        int Name2Id(string name);                               // 006 008 010 011 012 013 (0 = unknown)
        ISkinElement Get(int id, ESkinState state);             // 011
        ISkinElement GetCustom(string name, ESkinState state);  // 006
    }
    public interface ISkinElement
    {
        tagSIZE GetImageSize();    // 006
        uint GetFillColor();       // 011 (cast to int; any numeric type works)
        uint GetTextColor();       // 011 (cast to int)
        string GetFontFamily();    // 011
        int GetFontSize();         // 011 (cast to float)
        int GetFontStyle();        // 011 (cast to FontStyle)
    }

    public interface ITranslator
    {
        string TranslateCommand(string id);                             // 006 007 009 010
        string GetDialogCaption(string id);                             // 006 007
        string Msg(string id);                                          // 009 010
        void TranslateDialog2(IDialogTranslator dialog, string dialogId); // 009 010
    }

    public interface IPanelParent
    {
        void SetCaption(int cookie, string caption);                           // all 13 panels
        void DrawPanelBackground(IGraphics graphics, int cookie);              // 002 003 006 007 008 010 011 012 013 014
        void DrawControlBackground(IGraphics graphics, int cookie, int hwnd);  // 001 002 003 006 008 009 010 012 013 014 015
        void ArrangePanels();                                                  // 003 010 011
    }
    public interface IPanelConfig
    {
        tagSIZE GetDetailsSize();     // 003
        int GetHeight();              // 014
        void SetHeight(int height);   // 014
    }

    public interface IXmlNode
    {
        IXmlNode GetNode(string path);       // all settings readers ("name/" and "name")
        string GetAttribute(string name);    // all settings readers
        int GetChildCount();                 // 002 008 009 010
        IXmlNode GetChild(int index);        // 002 008 009 010
    }
    public interface IXmlBuilder
    {
        IXmlBuilder AddChild(string name);               // all settings writers
        void AddAttribute(string name, string value);    // all settings writers (value may be null)
    }

    public interface ITextOutput
    {
        void Init(IGlobalSettings settings, ISkinManager skins, ITextOutputParent parent, bool flag); // 002 007 010 013
        void Create(int hwndParent, bool visible);              // 002 007 010 013
        void Close();                                           // 002 007 010
        void SetText(string text);                              // 002 007 010 013
        void SetSkinElement(int skinId);                        // 013
        int GetFitHeight();                                     // 002 007 010 013  (no argument)
        void MoveWindow(int x, int y, int width, int height);   // 002 007 010 013
        void ShowWindow(bool show);                             // 002 007
        int GetHwnd();                                          // 002 010 013 014
    }
    public interface IListOutput
    {
        void Init(IGlobalSettings settings, ISkinManager skins, IListOutputParent parent, bool flag); // 003 009 010
        void Create(int hwndParent, bool visible);              // 003 009 010
        void Close();                                           // 003 009 010
        void ShowRowSeparator(bool show);                       // 003 010
        void WrapText(bool wrap);                               // 010
        void MoveWindow(int x, int y, int width, int height);   // 003 009 010
        int GetFitHeight(int width);                            // 003 009 010  (one argument)
        int size();                                             // 003 010  (lower case)
        void Clear();                                           // 003 009 010
        IListRow AddRow();                                      // 003 009 010
        IListRow GetRow(int index);                             // 010
        void Delete(IListRow row);                              // 010
        void Invalidate();                                      // 003 009 010
        int GetHwnd();                                          // 003 009 010 014
        tagRECT GetRowRect(IListRow row);                       // 003
        IListRow GetRowFromPoint(tagPOINT pt);                  // 003
        void TakeoverDetails(IDetailsWnd details, IListRow row); // 003 009 010 014 (gets ITextDetailsWnd and IHTMLDetailsWnd)
    }
    public interface IListRow
    {
        void SetText(string text);               // 003 009 010
        string GetText();                        // 009 010 014
        void SetUserData(int slot, int value);   // 003 009 010
        int GetUserData(int slot);               // 003 009 010
        void SetTextSkin(int skinId);            // 010
    }
    public interface IBarChart
    {
        void Init(IGlobalSettings settings, ISkinManager skins, IBarChartParent parent, string label); // 001 015
        void Create(int hwndParent, bool visible);   // 001 015
        void Close();                                // 001 015
        void SetRangeD(double min, double max);      // 001 015
        void SetValue(int value);                    // 001 015 (both pass int; double would also compile)
        void SetLabel(string label);                 // 015
        void GetFitSize(string text, ref tagSIZE size); // 001 015
        tagRECT GetControlRect();                    // 001 (result discarded)
        int GetHwnd();                               // 001 015
    }
    public interface ISkinButton
    {
        void Init(ISkinManager skins, ISkinButtonParent parent, int normalSkin, int checkedSkin, int commandId); // 006 008 012
        void Create(int hwndParent, bool visible);              // 006 008 012
        void Close();                                           // 006 008 012
        void MoveWindow(int x, int y, int width, int height);   // 006 008 012
        void ShowWindow(bool show);                             // 006
        int GetHwnd();                                          // 006 008 012
        tagRECT GetControlRect();                               // 008
        tagSIZE GetSize();                                      // 008 012
        void SetNormalSkin(int skinId);                         // 008
        void SetCheckedSkin(int skinId);                        // 008
        int GetCommandId();                                     // 008 (must be int: boxed dictionary key)
    }
    public interface IDetailsWnd
    {
        void Init(IGlobalSettings settings, ISkinManager skins, IPanelConfig config, IDetailsWndParent parent, string caption); // 003 009 010 014 015
        void Create(int hwndParent, int flags, ref tagPOINT pos, ref tagSIZE size); // 003 009 010 014 015 (flags is int)
        int GetHwnd();                    // 014
        void SetInterior(int hwnd);       // 014
        void SetCaption(string caption);  // 014
        void Show();                      // 014 ("show")
        void Hide();                      // 014
        void Fade();                      // 014 015
    }
    public interface ITextDetailsWnd : IDetailsWnd { void Set(string text); } // 003 009 010 014 015
    public interface IHTMLDetailsWnd : IDetailsWnd { void Set(string html); } // 003

    // ---------------- plugin-implemented ----------------
    public interface IPlugin
    {
        void Load(out string author, out string authorEMail, out string description, out string homepage,
                  int sidebarBuild, Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie); // all 13 plugins
        void Unload();                          // all
        void OnPluginLoaded(string plugin);     // all
    }
    public interface IPanelCreator { void CreatePanel(ref IPanel panel, string panelClass); } // all

    public interface IPanelWindow
    {
        IntPtr GetHwnd();              // all 13 panels
        int GetFitHeight(int width);   // all 13 panels (006/007 bind here; 014 binds via IPanel, conflict C2)
    }
    public interface IPanel : IPanelWindow   // inheritance resolves C2
    {
        void Create(int hwndParent, Sidebar Sidebar, IPanelParent parent, IPanelConfig config, ICanvas canvas,
                    IXmlNode configRoot, IXmlNode panelConfig, IXmlNode settingsRoot, IXmlNode panelSettings, int cookie); // all
        void Close();                                                    // all
        bool Tick(bool minute);                                          // all (006/007 call it too)
        void Save(IXmlBuilder panelSettings, IXmlBuilder settingsRoot);  // all
    }
    public interface IPanelProperties { void ShowProperties(int hwnd); }      // 001 002 003 006 007 009 010 011 014 015
    public interface IPanelNotification { void SettingsChanged(int flags); }  // 011
    /// <summary>
    /// A plain managed interface: it has no ComImport or Guid, unlike an imported COM interface, so
    /// the host can only call plug-ins that implement it in managed code.
    /// </summary>
    public interface IPanelContextMenu { IntPtr GetContextMenu(tagPOINT pt); } // 003 009 010 (explicit impls)
    public interface ICommandTarget                                            // 003 009 010
    {
        void OnCommand(string cmdName);
        void OnUpdateCommand(string cmdName, IUpdateUI pAction);
        void OnPrivateCommand(int id);
        void OnUpdatePrivateCommand(int id, IUpdateUI pAction);
        int GetPrivateCommandImage(int id);
    }
    public interface IPerfmonTicket { tagSIZE GetMinimalSize(); }             // 001 015

    public interface ITextOutputParent                                         // 002 007 010 013 014
    {
        void OnClick(ITextOutput textOutput, bool dblclk);
        void OnDrawBackground(ITextOutput textOutput, IGraphics graphics);
        void OnMouseLeave(ITextOutput textOutput);
        void OnShowDetails(ITextOutput textOutput);
        void OnMouseHover(ITextOutput textOutput);
    }
    public interface IListOutputParent                                         // 003 009 010 014
    {
        void OnClick(IListOutput list, IListRow row, bool dbclk);
        void OnDrawBackground(IListOutput list, IGraphics graphics);
        void OnShowDetails(IListOutput list, IListRow row);
        void OnLeave(IListOutput list, IListRow row);
        void OnHover(IListOutput list, IListRow row);
        void OnScrolled(IListOutput list);
    }
    public interface IBarChartParent                                           // 001 015
    {
        void OnClick(IBarChart barchart, bool dbclk);
        void OnDrawBackground(IBarChart barchart, IGraphics graphics);
        void OnMouseLeave(IBarChart barchart);
        void OnShowDetails(IBarChart barchart);
        void OnMouseHover(IBarChart barchart);
    }
    public interface ISkinButtonParent                                         // 003 006 008 012
    {
        void OnClick(ISkinButton button, int commandId);
        void OnDrawBackground(ISkinButton button, IGraphics graphics);
    }
    public interface IDetailsWndParent                                         // 003 008 009 010 014 015
    {
        void OnCreateDetailsWnd(object details);   // the host passes the IDetailsWnd (014 casts it)
        void OnCloseDetailsWnd(object details);
    }
    public interface IDialogTranslator                                         // implemented by 009's DialogTranslator
    {
        void SetCaption(string caption);
        void SetControl(string control, string caption);
    }
}
