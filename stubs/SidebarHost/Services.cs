// Stand-in host (see Host.cs): the host's plain services — skins, translator, global settings,
// and the XML settings nodes — as the plug-ins call them.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;
using DesktopSidebar;

namespace SidebarHost
{
    /// <summary>Numbers skin element names as they come; every element is plain colours and one font.</summary>
    public class SkinManager : ISkinManager
    {
        readonly Dictionary<string, int> ids = new Dictionary<string, int>();
        readonly List<string> names = new List<string> { "" };

        public int Name2Id(string name)
        {
            if (string.IsNullOrEmpty(name)) return 0;
            int id;
            if (!ids.TryGetValue(name, out id))
            {
                id = names.Count;
                ids[name] = id;
                names.Add(name);
            }
            return id;
        }

        public string Name(int id) { return id > 0 && id < names.Count ? names[id] : ""; }

        public ISkinElement Get(int id, ESkinState state) { return new SkinElement(Name(id)); }

        public ISkinElement GetCustom(string name, ESkinState state) { return new SkinElement(name); }
    }

    /// <summary>White fill (light grey for a title, so a title's text on it shows apart from a white body), a text colour taken from the name's last part when it names a colour ("red"), else black.</summary>
    public class SkinElement : ISkinElement
    {
        public readonly Color Text = Color.Black;
        readonly bool title;
        public SkinElement(string name)
        {
            title = name.EndsWith("Title");
            Color named = Color.FromName(name.Substring(name.LastIndexOf('.') + 1));
            if (named.IsKnownColor && !named.IsSystemColor) Text = named;
        }
        public tagSIZE GetImageSize() { return new tagSIZE { cx = 24, cy = 24 }; }
        public uint GetFillColor() { return title ? 0xFFD3D3D3 : 0xFFFFFFFF; }
        public uint GetTextColor() { return (uint)Text.ToArgb() | 0xFF000000; }
        public string GetFontFamily() { return SystemFonts.DefaultFont.FontFamily.Name; }
        public int GetFontSize() { return 8; }
        public int GetFontStyle() { return (int)FontStyle.Regular; }
        public Font Font() { return new Font(GetFontFamily(), GetFontSize()); }
    }

    /// <summary>No translations: every id is returned as given.</summary>
    public class Translator : ITranslator
    {
        public string TranslateCommand(string id) { return id; }
        public string GetDialogCaption(string id) { return id; }
        public string Msg(string id) { return id; }
        public void TranslateDialog2(IDialogTranslator dialog, string dialogId) { }
    }

    /// <summary>The bar on the right, small details delays (ms).</summary>
    public class GlobalSettings : IGlobalSettings
    {
        public int GetInt(EGlobalParam param)
        {
            switch (param)
            {
                case EGlobalParam.DETAILS_SHOW_DELAY: return 500;
                case EGlobalParam.DETAILS_HIDE_DELAY: return 1000;
                case EGlobalParam.eGlobalBarPosition: return 1; // the host docks at the right edge
                default: return 0;
            }
        }
    }

    /// <summary>Nothing to paint: the panels' backgrounds are plain.</summary>
    public class Graphics : IGraphics { }

    public class XmlNodeWrapper : IXmlNode
    {
        public readonly XmlElement Element;
        public XmlNodeWrapper(XmlElement element) { Element = element; }

        public IXmlNode GetNode(string path)
        {
            XmlElement found = Element.SelectSingleNode(path.TrimEnd('/')) as XmlElement;
            return found == null ? null : new XmlNodeWrapper(found);
        }

        public string GetAttribute(string name)
        {
            XmlAttribute attribute = Element.Attributes[name];
            return attribute == null ? null : attribute.Value;
        }

        public int GetChildCount() { return Element.SelectNodes("*").Count; }

        public IXmlNode GetChild(int index) { return new XmlNodeWrapper((XmlElement)Element.SelectNodes("*")[index]); }
    }

    public class XmlBuilder : IXmlBuilder
    {
        public readonly XmlElement Element;
        public XmlBuilder(XmlElement element) { Element = element; }

        public IXmlBuilder AddChild(string name)
        {
            return new XmlBuilder((XmlElement)Element.AppendChild(Element.OwnerDocument.CreateElement(name)));
        }

        public void AddAttribute(string name, string value)
        {
            if (value != null) Element.SetAttribute(name, value);
        }
    }
}
