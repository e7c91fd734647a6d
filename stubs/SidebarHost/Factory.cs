// Stand-in host (see Host.cs): the control factory. Each output is a plain WinForms control made a
// child of the control whose window handle the panel passes to Create.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DesktopSidebar;

namespace SidebarHost
{
    public class ControlFactory : IControlFactory
    {
        public readonly Dictionary<int, List<KeyValuePair<int, string>>> Menus = new Dictionary<int, List<KeyValuePair<int, string>>>();
        public readonly List<DetailsWnd> OpenDetails = new List<DetailsWnd>();
        internal readonly Host host;
        int lastMenu = 0x1000;

        public ControlFactory(Host host) { this.host = host; }

        public ITextOutput CreateTextOutput() { return new TextOutput(); }
        public IListOutput CreateListOutput() { return new ListOutput(host); }
        public IBarChart CreateBarChart() { return new BarChart(); }
        public ISkinButton CreateSkinButton() { return new SkinButton(); }
        public IDetailsWnd CreateDetailsWnd() { return new DetailsWnd(this); }
        public ITextDetailsWnd CreateTextDetailsWnd() { return new TextDetailsWnd(this); }
        public IHTMLDetailsWnd CreateHTMLDetailsWnd() { return new HTMLDetailsWnd(this); }

        public void HideAllDetails()
        {
            foreach (DetailsWnd details in OpenDetails.ToArray()) ((IDetailsWnd)details).Hide();
        }

        /// <summary>A popup menu is a list of (command id, text) pairs; a separator has id 0 and no text.</summary>
        public IntPtr CreatePopupMenu()
        {
            // The returned handle is only a key into Menus, counted up from 0x1001. It is not a
            // Win32 popup menu handle, as a real CreatePopupMenu gives, so user32 calls such as
            // TrackPopupMenu or DestroyMenu cannot use it.
            Menus[++lastMenu] = new List<KeyValuePair<int, string>>();
            return (IntPtr)lastMenu;
        }

        public void InsertMenuItem(int hMenu, int position, string text, int commandId)
        {
            List<KeyValuePair<int, string>> menu = Menus[hMenu];
            menu.Insert(Math.Min(Math.Max(position, 0), menu.Count), new KeyValuePair<int, string>(commandId, text));
        }

        public void InsertMenuSeparator(int hMenu, int position) { InsertMenuItem(hMenu, position, null, 0); }

        /// <summary>Makes control a child of the control whose window is hwndParent.</summary>
        internal static void Attach(Control control, int hwndParent, bool visible)
        {
            control.Visible = visible;
            Control parent = Control.FromHandle((IntPtr)hwndParent);
            if (parent != null) parent.Controls.Add(control);
            control.CreateControl();
        }

        internal static Font SkinFont(ISkinManager skins, int id)
        {
            return skins == null ? Control.DefaultFont : ((SkinElement)skins.Get(id, ESkinState.normal)).Font();
        }
    }

    public class TextOutput : Label, ITextOutput
    {
        ITextOutputParent parent;
        ISkinManager skins;

        public void Init(IGlobalSettings settings, ISkinManager skins, ITextOutputParent parent, bool flag)
        {
            this.skins = skins;
            this.parent = parent;
            Click += delegate { parent.OnClick(this, false); };
            DoubleClick += delegate { parent.OnClick(this, true); };
            MouseHover += delegate { parent.OnMouseHover(this); parent.OnShowDetails(this); };
            MouseLeave += delegate { parent.OnMouseLeave(this); };
        }

        public void Create(int hwndParent, bool visible) { ControlFactory.Attach(this, hwndParent, visible); }
        public void Close() { Dispose(); }
        public void SetText(string text) { Text = text; }

        public void SetSkinElement(int skinId)
        {
            SkinElement element = (SkinElement)skins.Get(skinId, ESkinState.normal);
            ForeColor = element.Text;
            Font = element.Font();
        }

        /// <summary>
        /// Always one line's height, the font height plus 4 pixels, whatever the text. Unlike the
        /// list's GetFitHeight, it takes no width and measures no wrapping.
        /// </summary>
        public int GetFitHeight() { return Font.Height + 4; }
        public void MoveWindow(int x, int y, int width, int height) { SetBounds(x, y, width, height); }
        public void ShowWindow(bool show) { Visible = show; }
        public int GetHwnd() { return (int)Handle; }
    }

    public class ListRow : IListRow
    {
        public string Text = "";
        public int Skin;
        readonly Dictionary<int, int> data = new Dictionary<int, int>();
        public void SetText(string text) { Text = text; }
        public string GetText() { return Text; }
        public void SetUserData(int slot, int value) { data[slot] = value; }
        public int GetUserData(int slot) { int value; data.TryGetValue(slot, out value); return value; }
        public void SetTextSkin(int skinId) { Skin = skinId; }
    }

    /// <summary>Rows of text, each in its skin's colour; click and hover go to the parent.</summary>
    public class ListOutput : Control, IListOutput
    {
        public readonly List<ListRow> Rows = new List<ListRow>();
        IListOutputParent parent;
        ISkinManager skins;
        bool separators, wrap;
        ListRow hovered;
        IDetailsWnd details;
        readonly Timer showDetails = new Timer();
        readonly Host host;

        public ListOutput(Host host) { this.host = host; }

        public void Init(IGlobalSettings settings, ISkinManager skins, IListOutputParent parent, bool flag)
        {
            this.skins = skins;
            this.parent = parent;
            showDetails.Interval = settings.GetInt(EGlobalParam.DETAILS_SHOW_DELAY);
            showDetails.Tick += delegate { showDetails.Stop(); if (hovered != null) parent.OnShowDetails(this, hovered); };
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
        }

        public void Create(int hwndParent, bool visible) { ControlFactory.Attach(this, hwndParent, visible); }
        public void Close() { showDetails.Dispose(); Dispose(); }
        public void ShowRowSeparator(bool show) { separators = show; }
        public void WrapText(bool wrap) { this.wrap = wrap; }
        public void MoveWindow(int x, int y, int width, int height) { SetBounds(x, y, width, height); }
        public int size() { return Rows.Count; }
        public void Clear() { Rows.Clear(); hovered = null; }
        public IListRow AddRow() { ListRow row = new ListRow(); Rows.Add(row); return row; }
        public IListRow GetRow(int index) { return Rows[index]; }
        public void Delete(IListRow row) { Rows.Remove((ListRow)row); if (hovered == row) hovered = null; }
        public int GetHwnd() { return (int)Handle; }

        int RowHeight(ListRow row, int width)
        {
            Font font = ControlFactory.SkinFont(skins, row.Skin);
            Size text = TextRenderer.MeasureText(row.Text, font, new Size(Math.Max(width, 1), 0),
                wrap ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine);
            return text.Height + 2;
        }

        public int GetFitHeight(int width)
        {
            int height = 0;
            foreach (ListRow row in Rows) height += RowHeight(row, width);
            return height;
        }

        Rectangle RowBounds(ListRow row)
        {
            int top = 0;
            foreach (ListRow r in Rows)
            {
                int height = RowHeight(r, Width);
                if (r == row) return new Rectangle(0, top, Width, height);
                top += height;
            }
            return Rectangle.Empty;
        }

        public tagRECT GetRowRect(IListRow row)
        {
            Rectangle r = RowBounds((ListRow)row);
            return new tagRECT { left = r.Left, top = r.Top, right = r.Right, bottom = r.Bottom };
        }

        /// <summary>The row at a point in screen coordinates.</summary>
        public IListRow GetRowFromPoint(tagPOINT pt)
        {
            Point client = PointToClient(new Point(pt.x, pt.y));
            foreach (ListRow row in Rows)
                if (RowBounds(row).Contains(client)) return row;
            return null;
        }

        ListRow RowAt(Point client)
        {
            Point screen = PointToScreen(client);
            return (ListRow)GetRowFromPoint(new tagPOINT { x = screen.X, y = screen.Y });
        }

        /// <summary>
        /// The row argument is ignored. The window is only remembered so that the next change of
        /// hovered row, or leaving the list, hides it through CloseDetails.
        /// </summary>
        public void TakeoverDetails(IDetailsWnd details, IListRow row) { this.details = details; }

        void CloseDetails()
        {
            if (details != null) details.Hide();
            details = null;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            foreach (ListRow row in Rows)
            {
                Rectangle r = RowBounds(row);
                SkinElement skin = (SkinElement)skins.Get(row.Skin, ESkinState.normal);
                TextRenderer.DrawText(e.Graphics, row.Text, skin.Font(), r, skin.Text,
                    TextFormatFlags.Left | (wrap ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis));
                if (separators) e.Graphics.DrawLine(SystemPens.ControlLight, r.Left, r.Bottom - 1, r.Right, r.Bottom - 1);
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            ListRow row = RowAt(e.Location);
            if (e.Button == MouseButtons.Left && row != null) parent.OnClick(this, row, false);
            PanelSite site = host.Panels.Find(p => p.Window != null && p.Window.Contains(this));
            if (e.Button == MouseButtons.Right && site != null) site.Menu(PointToScreen(e.Location)).Show(this, e.Location);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            ListRow row = RowAt(e.Location);
            if (row != null) parent.OnClick(this, row, true);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            Hover(RowAt(e.Location));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            Hover(null);
        }

        /// <summary>The row under the cursor; its details are asked for after the show delay.</summary>
        public void Hover(ListRow row)
        {
            if (row == hovered) return;
            CloseDetails();
            if (hovered != null) parent.OnLeave(this, hovered);
            hovered = row;
            showDetails.Stop();
            if (row == null) return;
            parent.OnHover(this, row);
            showDetails.Start();
        }
    }

    /// <summary>A horizontal bar: the value against the range, with the label at its left.</summary>
    public class BarChart : Control, IBarChart
    {
        public double Min, Max = 100;
        public int Value;
        public string Label = "";
        IBarChartParent parent;

        public void Init(IGlobalSettings settings, ISkinManager skins, IBarChartParent parent, string label)
        {
            this.parent = parent;
            Label = label ?? "";
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
            Click += delegate { parent.OnClick(this, false); };
            DoubleClick += delegate { parent.OnClick(this, true); };
            MouseHover += delegate { parent.OnMouseHover(this); parent.OnShowDetails(this); };
            MouseLeave += delegate { parent.OnMouseLeave(this); };
        }

        public void Create(int hwndParent, bool visible) { ControlFactory.Attach(this, hwndParent, visible); }
        public void Close() { Dispose(); }
        public void SetRangeD(double min, double max) { Min = min; Max = max; Invalidate(); }
        public void SetValue(int value) { Value = value; Invalidate(); }
        public void SetLabel(string label) { Label = label ?? ""; Invalidate(); }

        public void GetFitSize(string text, ref tagSIZE size)
        {
            Size label = TextRenderer.MeasureText(Label + " " + text + "%", Font);
            size.cx = label.Width + 40;
            size.cy = label.Height + 6;
        }

        public tagRECT GetControlRect() { return new tagRECT { left = Left, top = Top, right = Right, bottom = Bottom }; }
        public int GetHwnd() { return (int)Handle; }

        /// <summary>The share of the range the value fills, 0..1.</summary>
        public double Fill { get { return Max > Min ? Math.Min(Math.Max((Value - Min) / (Max - Min), 0), 1) : 0; } }

        protected override void OnPaint(PaintEventArgs e)
        {
            Size label = TextRenderer.MeasureText(Label, Font);
            Rectangle bar = new Rectangle(label.Width + 4, 2, Math.Max(Width - label.Width - 6, 1), Height - 5);
            TextRenderer.DrawText(e.Graphics, Label, Font, new Point(2, (Height - label.Height) / 2), ForeColor);
            e.Graphics.FillRectangle(Brushes.SteelBlue, bar.X, bar.Y, (int)(bar.Width * Fill), bar.Height);
            e.Graphics.DrawRectangle(SystemPens.ControlDark, bar);
            TextRenderer.DrawText(e.Graphics, Value.ToString(), Font, bar, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }

    /// <summary>A flat button showing its skin's name; a click hands its command id to the parent.</summary>
    public class SkinButton : Control, ISkinButton
    {
        public int NormalSkin, CheckedSkin, CommandId;
        SkinManager skins;

        public void Init(ISkinManager skins, ISkinButtonParent parent, int normalSkin, int checkedSkin, int commandId)
        {
            this.skins = (SkinManager)skins;
            NormalSkin = normalSkin;
            CheckedSkin = checkedSkin;
            CommandId = commandId;
            Size = new Size(24, 24);
            SetStyle(ControlStyles.ResizeRedraw, true);
            Click += delegate { parent.OnClick(this, CommandId); };
        }

        public void Create(int hwndParent, bool visible) { ControlFactory.Attach(this, hwndParent, visible); }
        public void Close() { Dispose(); }
        public void MoveWindow(int x, int y, int width, int height) { SetBounds(x, y, width, height); }
        public void ShowWindow(bool show) { Visible = show; }
        public int GetHwnd() { return (int)Handle; }
        public tagRECT GetControlRect() { return new tagRECT { left = Left, top = Top, right = Right, bottom = Bottom }; }
        /// <summary>
        /// Always 24 by 24 pixels, whatever the skin. A skinned button takes its look from the
        /// skin's images, whose size ISkinElement.GetImageSize reports, but this stub never reads
        /// them. OnPaint draws a standard button face bearing the skin's name instead.
        /// </summary>
        public tagSIZE GetSize() { return new tagSIZE { cx = 24, cy = 24 }; }
        public void SetNormalSkin(int skinId) { NormalSkin = skinId; Invalidate(); }
        public void SetCheckedSkin(int skinId) { CheckedSkin = skinId; Invalidate(); }
        public int GetCommandId() { return CommandId; }

        /// <summary>The skin name's last part, e.g. "Up" for "FileBrowser.Up".</summary>
        public string SkinName { get { string name = skins.Name(NormalSkin); return name.Substring(name.LastIndexOf('.') + 1); } }

        /// <summary>The face has the skin's natural size, top left, whatever size the button is moved to; a skin named "…Disabled" is drawn inactive.</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            Rectangle face = new Rectangle(0, 0, GetSize().cx, GetSize().cy);
            bool disabled = SkinName.EndsWith("Disabled");
            ControlPaint.DrawButton(e.Graphics, face, disabled ? ButtonState.Inactive : ButtonState.Normal);
            TextRenderer.DrawText(e.Graphics, SkinName, Font, face, disabled ? SystemColors.GrayText : ForeColor,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
        }
    }

    /// <summary>A small borderless window beside the sidebar with a caption and an interior.</summary>
    public class DetailsWnd : Form, IDetailsWnd
    {
        public readonly Label Caption = new Label();
        protected IDetailsWndParent parent;
        readonly ControlFactory factory;
        readonly Timer fade = new Timer();
        bool closed;

        public DetailsWnd(ControlFactory factory)
        {
            this.factory = factory;
            FormBorderStyle = FormBorderStyle.FixedSingle;
            ControlBox = false;
            ShowInTaskbar = false;
            TopMost = true;
            StartPosition = FormStartPosition.Manual;
            Caption.Dock = DockStyle.Top;
            Caption.Font = new Font(Font, FontStyle.Bold);
            Controls.Add(Caption);
            fade.Tick += delegate { ((IDetailsWnd)this).Hide(); };
        }

        public void Init(IGlobalSettings settings, ISkinManager skins, IPanelConfig config, IDetailsWndParent parent, string caption)
        {
            this.parent = parent;
            Caption.Text = caption;
            fade.Interval = settings.GetInt(EGlobalParam.DETAILS_HIDE_DELAY);
        }

        /// <summary>Opens left of the sidebar's window (the bar is on the right), at the cursor's height on the screen, and tells the parent.</summary>
        public void Create(int hwndParent, int flags, ref tagPOINT pos, ref tagSIZE size)
        {
            // The flags and pos arguments are ignored, so no shadow or close-on-mouse-move option
            // takes effect. A size of 0 or less falls back to 300 by 150. The window is placed at
            // the cursor's height, clamped to the working area, with its right edge at the host
            // window's left edge.
            Size = new Size(size.cx > 0 ? size.cx : 300, size.cy > 0 ? size.cy : 150);
            Point cursor = Cursor.Position;
            Rectangle screen = Screen.FromPoint(cursor).WorkingArea;
            Location = new Point(Math.Max(factory.host.Window.Left - Width, screen.Left), Math.Max(Math.Min(cursor.Y - 8, screen.Bottom - Height), screen.Top));
            factory.OpenDetails.Add(this);
            Show();
            parent.OnCreateDetailsWnd(this);
        }

        public int GetHwnd() { return (int)Handle; }

        public void SetInterior(int hwnd)
        {
            Control interior = Control.FromHandle((IntPtr)hwnd);
            if (interior == null) return;
            if (interior is Form) ((Form)interior).TopLevel = false;
            interior.Parent = this;
            interior.Dock = DockStyle.Fill;
            interior.BringToFront();
        }

        public void SetCaption(string caption) { Caption.Text = caption; }
        void IDetailsWnd.Show() { Show(); }

        /// <summary>Closes the window and tells the parent, once.</summary>
        void IDetailsWnd.Hide()
        {
            fade.Stop();
            if (closed) return;
            closed = true;
            factory.OpenDetails.Remove(this);
            Hide();
            parent.OnCloseDetailsWnd(this);
            Dispose();
        }

        /// <summary>Closes the window after the hide delay.</summary>
        public void Fade() { fade.Start(); }
    }

    public class TextDetailsWnd : DetailsWnd, ITextDetailsWnd
    {
        public readonly Label Body = new Label { Dock = DockStyle.Fill };
        public TextDetailsWnd(ControlFactory factory) : base(factory) { Controls.Add(Body); Body.BringToFront(); }
        public void Set(string text) { Body.Text = text; }
    }

    /// <summary>Shows the HTML's text, and its first image.</summary>
    public class HTMLDetailsWnd : DetailsWnd, IHTMLDetailsWnd
    {
        public readonly Label Body = new Label { Dock = DockStyle.Top, AutoSize = true };
        public readonly PictureBox Picture = new PictureBox { Dock = DockStyle.Fill, SizeMode = PictureBoxSizeMode.Zoom };
        public HTMLDetailsWnd(ControlFactory factory) : base(factory)
        {
            Controls.Add(Picture);
            Controls.Add(Body);
            Picture.BringToFront();
        }

        public void Set(string html)
        {
            // The HTML is not rendered. Only the first img src is read, and it is opened as a
            // local file path, so a URL there throws FileNotFoundException from ReadLiteral. Every
            // tag is stripped, and the remaining text is shown in a label.
            Match image = Regex.Match(html, "<img[^>]*src=\"([^\"]*)\"", RegexOptions.IgnoreCase);
            if (image.Success)
                using (Stream file = new MemoryStream(ReadLiteral(image.Groups[1].Value)))
                using (Image picture = Image.FromStream(file)) Picture.Image = new Bitmap(picture);
            Body.Text = Regex.Replace(html, "<[^>]*>", "").Trim();
        }

        [System.Runtime.InteropServices.DllImport("libc", EntryPoint = "open")]
        static extern int Open(string path, int flags);
        [System.Runtime.InteropServices.DllImport("libc", EntryPoint = "read")]
        static extern IntPtr Read(int fd, byte[] buffer, IntPtr count);
        [System.Runtime.InteropServices.DllImport("libc", EntryPoint = "close")]
        static extern int CloseFile(int fd);

        /// <summary>
        /// The file at exactly this path: a plug-in saves images through GDI+, which takes the path
        /// as written, while managed IO under MONO_IOMAP would turn its backslashes into folders.
        /// </summary>
        static byte[] ReadLiteral(string path)
        {
            int fd = Open(path, 0);
            if (fd < 0) throw new FileNotFoundException(path);
            MemoryStream bytes = new MemoryStream();
            byte[] buffer = new byte[65536];
            long n;
            while ((n = (long)Read(fd, buffer, (IntPtr)buffer.Length)) > 0) bytes.Write(buffer, 0, (int)n);
            CloseFile(fd);
            return bytes.ToArray();
        }
    }
}
