// Stand-in for the outside theme controller: it keeps the theme name set on each control; no theme palette ships with it, so controls keep their own colours.
using System.Collections.Generic;
using System.ComponentModel;

namespace C1.Win.Themes
{
    public class C1ThemeController : Component, ISupportInitialize
    {
        private readonly Dictionary<object, string> _themes = new Dictionary<object, string>();

        public void SetTheme(object target, string theme) { _themes[target] = theme ?? ""; }

        public string GetTheme(object target)
        {
            string theme;
            return _themes.TryGetValue(target, out theme) ? theme : "";
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
