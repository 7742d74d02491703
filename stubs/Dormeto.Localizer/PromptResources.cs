// Stand-in for the outside prompt resources: no resource table ships, so each entry answers its own name.
using System.Runtime.CompilerServices;

namespace Dormeto.Localizer
{
    public static class PromptResources
    {
        /// <summary>
        /// CallerMemberName fills in the calling property's name, so Lingua returns "Lingua" rather
        /// than a translated text.
        /// </summary>
        private static string Entry([CallerMemberName] string name = "") { return name; }

        public static string Annulla1 { get { return Entry(); } }
        public static string Disattivarenotifiche { get { return Entry(); } }
        public static string Formsuggeriemtofinestra { get { return Entry(); } }
        public static string GetFrancese { get { return Entry(); } }
        public static string Invia1 { get { return Entry(); } }
        public static string Inviaunasegnalazione { get { return Entry(); } }
        public static string Lingua { get { return Entry(); } }
        public static string Tedesco { get { return Entry(); } }
        public static string avvisoInviaSegnalazioneE { get { return Entry(); } }
        public static string inglese { get { return Entry(); } }
        public static string portoghese { get { return Entry(); } }
        public static string russo { get { return Entry(); } }
        public static string spagnolo { get { return Entry(); } }
        public static string suggerimenti { get { return Entry(); } }
    }
}
