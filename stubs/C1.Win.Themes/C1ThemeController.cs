// Stand-in for the outside theme controller: no theme palette ships with it, so a theme set on a control changes nothing and controls keep their own colours.
using System.ComponentModel;

namespace C1.Win.Themes
{
    public class C1ThemeController : Component, ISupportInitialize
    {
        public void SetTheme(object target, string theme) { }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
