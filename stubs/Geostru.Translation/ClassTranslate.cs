// Stand-in for the outside translation class: no translation table ships, so each lookup answers as a lookup with no entry (the given default text, else the number).
using System.Globalization;
using System.Windows.Forms;
using C1.Win.Command;

namespace Geostru.Translation
{
    public class ClassTranslate
    {
        private static ClassTranslate _instance;

        /// <summary>The one translator of the program.</summary>
        public static ClassTranslate Translate()
        {
            return _instance ?? (_instance = new ClassTranslate());
        }

        /// <summary>The language code of the texts ("Eng", "Ita", ...).</summary>
        public string CurrentLanguage { get; set; } = "Eng";

        /// <summary>The text of entry <paramref name="id"/>; with no entry, the default text, or the number when that is empty.</summary>
        public string Lr(int id, string defaultText = "")
        {
            return string.IsNullOrEmpty(defaultText) ? id.ToString(CultureInfo.InvariantCulture) : defaultText;
        }

        /// <summary>Gives each control whose Tag holds an entry number the text of that entry.</summary>
        public void translateForm(Control form)
        {
            if (form == null) return;
            TranslateOne(form);
            translateControls(form.Controls);
        }

        public void translateControls(Control.ControlCollection controls)
        {
            foreach (Control c in controls)
            {
                TranslateOne(c);
                translateControls(c.Controls);
            }
        }

        /// <summary>Gives each link whose text is an entry number the text of that entry.</summary>
        public void translateContextMenu(C1ContextMenu menu)
        {
            if (menu == null) return;
            foreach (C1CommandLink link in menu.CommandLinks)
            {
                int id;
                if (int.TryParse(link.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, out id)) link.Text = Lr(id, "");
            }
        }

        /// <summary>Lets the user choose the language among those with a table; with none, there is nothing to choose.</summary>
        public void showFormSelectLanguage()
        {
            MessageBox.Show(CurrentLanguage, Lr(0, "Language"), MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void TranslateOne(Control c)
        {
            int id;
            if (c.Tag is string && int.TryParse((string)c.Tag, NumberStyles.Integer, CultureInfo.InvariantCulture, out id)) c.Text = Lr(id, c.Text);
        }
    }
}
