/*
 * Exercises the NotesEditor plug-in through the test host, using the panel's counter line (a
 * TextOutput) and its list of notes (a ListOutput). Notes are added by answering the AddNote
 * dialog, opened either by clicking the counter or by choosing "Add a note", and edited by
 * clicking a row, which opens EditNote. Every dialog helper registers a WhenShown timer before the
 * action that opens the dialog, so the dialog is answered while it is shown. A note's colour is
 * checked through its skin name, which is the lower-case form of the colour picked in the combo
 * box.
 */
using System;
using System.IO;
using System.Windows.Forms;
using SidebarHost;
using Xunit;

namespace PluginTests
{
    public class NotesEditorTests
    {
        static TextOutput Counter(Host host) { return Sidebar.Find<TextOutput>(host.Panels[0].Window); }
        static ListOutput Notes(Host host) { return Sidebar.Find<ListOutput>(host.Panels[0].Window); }
        /// <summary>
        /// Maps the row's skin through host.Skins to its name, such as "red" for a note added as
        /// "Red".
        /// </summary>
        static string Skin(Host host, int row) { return host.Skins.Name(Notes(host).Rows[row].Skin); }

        /// <summary>Answers the AddNote dialog with text and colour, after the action that opens it.</summary>
        static void Add(Action open, string text, string color, Action<string> defaultColor = null)
        {
            // The wait must be registered before open(), since the dialog is shown modally by
            // open; defaultColor sees the combo's preset before any change, and a null color keeps
            // that preset.
            Sidebar.WhenShown<NotesEditor.AddNote>(dialog =>
            {
                ComboBox colors = Sidebar.Find<ComboBox>(dialog);
                if (defaultColor != null) defaultColor((string)colors.SelectedItem);
                Sidebar.Find<TextBox>(dialog).Text = text;
                if (color != null) colors.SelectedItem = color;
                Sidebar.Click(dialog, "OK");
            });
            open();
        }

        static void ClickRow(Host host, int row)
        {
            // The click lands 2 pixels inside the row's rectangle, raised through OnMouseClick.
            DesktopSidebar.tagRECT rect = Notes(host).GetRowRect(Notes(host).Rows[row]);
            Sidebar.Raise(Notes(host), "OnMouseClick", new MouseEventArgs(MouseButtons.Left, 1, rect.left + 2, rect.top + 2, 0));
        }

        /// <summary>
        /// Registers the answer for the EditNote dialog, then clicks the row that opens it.
        /// </summary>
        static void Edit(Host host, int row, Action<NotesEditor.EditNote> answer)
        {
            Sidebar.WhenShown(answer);
            ClickRow(host, row);
        }

        [Fact]
        public void RegistersAndCountsTheNotes()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(NotesEditor.Plugin));
            Assert.Equal("NotesEditor", host.Registered[0].PanelClass);
            // The counter wording follows the count: 0 gives "No Notes", 1 gives "1 Note", 2 gives
            // "2 Notes".
            Assert.Equal("No Notes", Counter(host).Text);
            Assert.True(host.Panels[0].Holder.Height >= Counter(host).Bottom); // the whole counter line shows
            Add(() => Sidebar.ClickOn(Counter(host)), "one", "Red");
            Assert.Equal("1 Note", Counter(host).Text);
            Assert.Equal("red", Skin(host, 0));
            Add(() => Sidebar.ClickOn(Counter(host)), "two", "Turquoise");
            Assert.Equal("2 Notes", Counter(host).Text);
            Assert.Equal("turquoise", Skin(host, 1));
            // The list's Top plus the bottom of row 1 must fit within the holder, so the second
            // note is not cut off below the counter.
            Assert.True(Notes(host).Top + Notes(host).GetRowRect(Notes(host).Rows[1]).bottom <= host.Panels[0].Holder.Height); // below the counter, the last note shows
            host.Close();
        }

        [Fact]
        public void AddingFromTheMenuTakesTheDefaultColourAndStoresEmptyAsSpace()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(NotesEditor.Plugin));
            string preset = null;
            // Empty text with no colour chosen reads the preset, expected "White", and the note is
            // stored as a single space with skin "white".
            Add(() => Sidebar.Choose(host.Panels[0], "Add a note"), "", null, color => preset = color);
            Assert.Equal("White", preset);
            Assert.Equal(" ", Notes(host).Rows[0].Text);
            Assert.Equal("white", Skin(host, 0));
            host.Close();
        }

        [Fact]
        public void EditingAppliesTextAndColourAndAbortDeletes()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(NotesEditor.Plugin));
            Add(() => Sidebar.ClickOn(Counter(host)), "first", "Red");
            Add(() => Sidebar.ClickOn(Counter(host)), "second", "Green");
            string shown = null;
            // shown records the dialog's existing text and colour, "first/Red", before they are
            // changed to "changed" and "Blue".
            Edit(host, 0, dialog =>
            {
                shown = Sidebar.Find<TextBox>(dialog).Text + "/" + Sidebar.Find<ComboBox>(dialog).SelectedItem;
                Sidebar.Find<TextBox>(dialog).Text = "changed";
                Sidebar.Find<ComboBox>(dialog).SelectedItem = "Blue";
                Sidebar.Click(dialog, "OK");
            });
            Assert.Equal("first/Red", shown);
            Assert.Equal("changed", Notes(host).Rows[0].Text);
            Assert.Equal("blue", Skin(host, 0));
            // Delete on the second note leaves one row, and the counter follows.
            Edit(host, 1, dialog => Sidebar.Click(dialog, "Delete"));
            Assert.Single(Notes(host).Rows);
            Assert.Equal("1 Note", Counter(host).Text);
            host.Close();
        }

        [Fact]
        public void EmptyAsksFirstAndClearsOnYes()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(NotesEditor.Plugin));
            Add(() => Sidebar.ClickOn(Counter(host)), "keep", null);
            // Each answer is registered before "Empty" is chosen: "No" keeps the note, and "Yes"
            // empties the list and resets the counter.
            Sidebar.AnswerMessage("e", "No");
            Sidebar.Choose(host.Panels[0], "Empty");
            Assert.Single(Notes(host).Rows);
            Sidebar.AnswerMessage("e", "Yes");
            Sidebar.Choose(host.Panels[0], "Empty");
            Assert.Empty(Notes(host).Rows);
            Assert.Equal("No Notes", Counter(host).Text);
            host.Close();
        }

        [Fact]
        public void HoveringARowShowsItsText()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(NotesEditor.Plugin));
            Add(() => Sidebar.ClickOn(Counter(host)), "details here", null);
            Notes(host).Hover(Notes(host).Rows[0]);
            Sidebar.Pump(800);
            TextDetailsWnd details = (TextDetailsWnd)Assert.Single(host.Factory.OpenDetails);
            Assert.Equal("details here", details.Body.Text);
            // Hovering nothing closes the details window at once, with no pumping needed.
            Notes(host).Hover(null);
            Assert.Empty(host.Factory.OpenDetails);
            host.Close();
        }

        /// <summary>
        /// Sets the counter, delete and wrap check boxes by name and the default colour in the
        /// dialog's combo box, then confirms with OK.
        /// </summary>
        static void Properties(Host host, bool counter, bool delete, string color, bool wrap)
        {
            Sidebar.Properties<NotesEditor.CPropertiesDlg>(host, "OK", dialog =>
            {
                Sidebar.Find<CheckBox>(dialog, c => c.Name == "m_chkShowNotesCounter").Checked = counter;
                Sidebar.Find<CheckBox>(dialog, c => c.Name == "m_chkDeleteNote").Checked = delete;
                Sidebar.Find<CheckBox>(dialog, c => c.Name == "m_chkWrapText").Checked = wrap;
                Sidebar.Find<ComboBox>(dialog).SelectedItem = color;
            });
        }

        [Fact]
        public void PropertiesApplyToCounterDeleteAndDefaultColour()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(NotesEditor.Plugin));
            // With the counter off its height is 0; the menu-added note takes Orange as its
            // default; deleteOffered starts true, so the assertion also fails if EditNote never
            // shows.
            Properties(host, false, false, "Orange", false);
            Assert.Equal(0, Counter(host).Height);
            Add(() => Sidebar.Choose(host.Panels[0], "Add a note"), "n", null);
            Assert.Equal("orange", Skin(host, 0));
            bool deleteOffered = true;
            Edit(host, 0, dialog => { deleteOffered = Sidebar.Find<Button>(dialog, b => b.Text == "Delete").Visible; Sidebar.Click(dialog, "Cancel"); });
            Assert.False(deleteOffered);
            host.Close();
        }

        [Fact]
        public void NotesColoursAndSettingsAreSavedAndReadBack()
        {
            // Restart saves and reloads; the file must hold the note element and sDICL, both notes
            // must come back in order with their colours, and the next add must preset Green.
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(NotesEditor.Plugin));
            Add(() => Sidebar.ClickOn(Counter(host)), "alpha", "Purple");
            Add(() => Sidebar.ClickOn(Counter(host)), "beta", "Yellow");
            Properties(host, true, false, "Green", false);
            host = Sidebar.Restart(host, typeof(NotesEditor.Plugin));
            string saved = File.ReadAllText(host.SettingsPath);
            Assert.Contains("<note text=\"alpha\" />", saved);
            Assert.Contains("sDICL=\"Green\"", saved);
            Assert.Equal(2, Notes(host).Rows.Count);
            Assert.Equal("beta", Notes(host).Rows[1].Text);
            Assert.Equal("purple", Skin(host, 0));
            Assert.Equal("yellow", Skin(host, 1));
            string preset = null;
            Add(() => Sidebar.ClickOn(Counter(host)), "gamma", null, color => preset = color);
            Assert.Equal("Green", preset);
            host.Close();
        }
    }
}
