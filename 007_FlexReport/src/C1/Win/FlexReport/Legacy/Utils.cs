/*
 * Reads typed values from child nodes of an XML node wrapper. Each reader looks up one child by
 * name and returns the caller's default when that child is missing or its text does not parse.
 * Numbers are parsed with the invariant culture and NumberStyles.Any. The bool and enum readers
 * try an integer first and then a name. The composite readers are built on the primitive ones:
 * ReadFlag and ReadAutoHeight use ReadBool, ReadColor uses TryReadColor, and ReadFont combines
 * ReadString, ReadFloat and ReadBool.
 */
using System;
using System.Drawing;
using System.Globalization;
using C1.Win.Document.Serialization;
using C1.Win.Interop;

namespace C1.Win.FlexReport.Legacy
{
    /// <summary>Structure of static methods to work with XML serialization.</summary>
    public static class Utils
    {
        /// <summary>
        /// A single converter instance shared by every call to TryReadColor, used only for text
        /// that is not an integer.
        /// </summary>
        private static readonly ColorConverter s_colorConverter = new ColorConverter();

        //------------------------------------------------------------------------
        #region ** reading

        /// <summary>Reading string content from node</summary>
        public static string ReadString(XmlNodeWrapperBase node, string name, string defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }
            else
            {
                // An element that is present but empty yields an empty string, not defValue.
                return childNode.GetInnerText();
            }
        }

        /// <summary>Reading picture content from node</summary>
        public static PictureHolder ReadPictureHolder(XmlNodeWrapperBase node, string name, BraneLia report, PictureHolder defValue)
        {
            // The lookup uses the node name given by the name argument.
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }
            // The attribute must equal "base64" exactly, because the comparison is case-sensitive,
            // and the text must be non-empty. Otherwise the raw text is handed to PictureHolder
            // together with the report's actual base path.
            if ((childNode.GetAttr("encoding") == "base64") && !string.IsNullOrEmpty(childNode.GetInnerText()))
            {
                // base64 encoded content: create the PictureHolder from the decoded bytes
                try
                {
                    return PictureHolder.FromObject(Convert.FromBase64String(childNode.GetInnerText()), null);
                }
                catch
                {
                    // On a decoding or creation failure this returns null rather than defValue, so
                    // callers must handle a null picture.
                    return null;
                }
            }
            else
            {
                return PictureHolder.FromObject(childNode.GetInnerText(), BraneLia.GetActualBasePath(report));
            }
        }

        /// <summary>Reading enum content from node</summary>
        public static T ReadEnum<T>(XmlNodeWrapperBase node, string name, T defValue) where T : struct
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }

            string sValue = childNode.GetInnerText();
            int iResult;
            // An integer is converted directly, so "2" yields the underlying value 2 even when T
            // defines no member with that value. With NumberStyles.Any, text such as " 1,000 " or
            // "(3)" also counts as an integer.
            if (int.TryParse(sValue, NumberStyles.Any, CultureInfo.InvariantCulture, out iResult))
            {
                return (T)Enum.ToObject(typeof(T), iResult);
            }
            
            T result;
            // Names are matched ignoring case, so "center" matches a member named Center. An
            // unknown name falls back to defValue.
            return Enum.TryParse(sValue, true, out result) ? result : defValue;
        }

        /// <summary>Reading tag content from node</summary>
        public static object ReadTag(XmlNodeWrapperBase node, string name, object defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }
            else
            {
                // This returns the same string that ReadString would, typed as object; the default
                // is used only when the child is absent.
                return childNode.GetInnerText();
            }
        }

        /// <summary>Reading bool content from node</summary>
        public static bool ReadBool(XmlNodeWrapperBase node, string name, bool defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }

            string sValue = childNode.GetInnerText();
            int iResult;
            // "0" gives false and any other integer gives true, for example "-1" or "2". After
            // that, "True" or "false" are accepted in any case, and anything else, such as "yes",
            // gives defValue.
            if (int.TryParse(sValue, NumberStyles.Any, CultureInfo.InvariantCulture, out iResult))
            {
                return iResult != 0;
            }

            bool result;
            return bool.TryParse(sValue, out result) ? result : defValue;
        }

        /// <summary>Reading bool? content from node</summary>
        public static bool? ReadNullableBool(XmlNodeWrapperBase node, string name, bool? defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }

            string sValue = childNode.GetInnerText();
            int iResult;
            if (int.TryParse(sValue, NumberStyles.Any, CultureInfo.InvariantCulture, out iResult))
            {
                // The result is null only when the child is missing or unparsable and defValue
                // itself is null.
                return iResult != 0;
            }

            bool result;
            return bool.TryParse(sValue, out result) ? result : defValue;
        }

        /// <summary>Read bool and set mask to flags</summary>
        public static void ReadFlag(ref int flags, int mask, XmlNodeWrapperBase node, string name, bool defValue)
        {
            bool value = ReadBool(node, name, defValue);
            // The bit update is delegated: the mask bits in flags are set or cleared according to
            // the value read, with defValue used when the child is absent.
            Document.Utils.SetFlag(ref flags, mask, value);
        }

        /// <summary>Reading double content from node</summary>
        public static double ReadDouble(XmlNodeWrapperBase node, string name, double defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }
            double result;
            // Because NumberStyles.Any allows the invariant thousands separator, a comma-decimal
            // text like "1,5" parses as 15, not 1.5.
            if (!double.TryParse(childNode.GetInnerText(), NumberStyles.Any, CultureInfo.InvariantCulture, out result))
            {
                return defValue;
            }
            return result;
        }

        /// <summary>Reading float content from node</summary>
        public static float ReadFloat(XmlNodeWrapperBase node, string name, float defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }
            float result;
            if (!float.TryParse(childNode.GetInnerText(), NumberStyles.Any, CultureInfo.InvariantCulture, out result))
            {
                return defValue;
            }
            return result;
        }

        /// <summary>Reading int content from node</summary>
        public static int ReadInt(XmlNodeWrapperBase node, string name, int defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }
            int result;
            if (!int.TryParse(childNode.GetInnerText(), NumberStyles.Any, CultureInfo.InvariantCulture, out result))
            {
                return defValue;
            }
            return result;
        }

        /// <summary>Reading byte content from node</summary>
        public static byte ReadByte(XmlNodeWrapperBase node, string name, byte defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }
            byte result;
            // Values outside 0–255, such as "300", fail to parse and return defValue.
            if (!byte.TryParse(childNode.GetInnerText(), NumberStyles.Any, CultureInfo.InvariantCulture, out result))
            {
                return defValue;
            }
            return result;
        }

        /// <summary>Try read color</summary>
        public static bool TryReadColor(string s, out Color value)
        {
            int iValue;
            // first try simple int value
            if (int.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out iValue))
            {
                // The integer is read as an OLE color in BGR order, so 255 (0x0000FF) becomes pure
                // red.
                value = ColorTranslator.FromOle(iValue);
                return true;
            }
            // then try as color name
            try
            {
                // Text that the converter cannot interpret throws, and that case is handled by the
                // catch below.
                value = (Color)s_colorConverter.ConvertFromString(s);
                return true;
            }
            catch
            {
                // error - default to transparent
                value = C1Colors.Transparent;
                // ReadColor discards this Transparent value on failure and returns its own default
                // instead.
                return false;
            }
        }

        /// <summary>Reading color content from node</summary>
        public static Color ReadColor(XmlNodeWrapperBase node, string name, Color defValue)
        {
            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return defValue;
            }
            Color result;
            if (!TryReadColor(childNode.GetInnerText(), out result))
            {
                return defValue;
            }
            return result;
        }

        /// <summary>Reading auto height behavior</summary>
        public static AutoSizeBehavior ReadAutoHeight(XmlNodeWrapperBase node, AutoSizeBehavior defValue)
        {
            // Each flag falls back to its own bit of defValue, so the flags are overridden
            // independently. For example, a default of CanGrow with only CanShrink=1 present gives
            // CanGrow|CanShrink.
            bool canGrow = ReadBool(node, "CanGrow", (defValue & AutoSizeBehavior.CanGrow) != 0);
            bool canShrink = ReadBool(node, "CanShrink", (defValue & AutoSizeBehavior.CanShrink) != 0);
            // The integer literal 0 converts implicitly to the enum, so the expression yields
            // None-like zero when neither flag is set.
            return (canGrow ? AutoSizeBehavior.CanGrow : 0) | (canShrink ? AutoSizeBehavior.CanShrink : 0);
        }

        /// <summary>Reading font</summary>
        public static void ReadFont(FontHolder fontHolder, XmlNodeWrapperBase node, string name)
        {

            XmlNodeWrapperBase childNode = node.SelectSingleNode(name);
            if (childNode == null)
            {
                return;
            }
            string fontName = ReadString(childNode, "Name", null);
            // A missing or empty name, or a bad size below, returns early and leaves fontHolder
            // completely unchanged, so no partial font is applied.
            if (string.IsNullOrEmpty(fontName))
            {
                return;
            }
            // The sentinel -1 makes a missing or unparsable size fail the check below, in the same
            // way as an explicit 0 or a negative size.
            float fontSize = ReadFloat(childNode, "Size", -1f);

            if (fontSize <= 0f)
            {
                return;
            }

            FontStyle fontStyle = 0;
            if (ReadBool(childNode, "Bold", false))
            {
                fontStyle |= FontStyle.Bold;
            }
            if (ReadBool(childNode, "Italic", false))
            {
                fontStyle |= FontStyle.Italic;
            }
            if (ReadBool(childNode, "Underline", false))
            {
                fontStyle |= FontStyle.Underline;
            }
            if (ReadBool(childNode, "Strikethrough", false))
            {
                fontStyle |= FontStyle.Strikeout;
            }
            // This is the only place the holder is modified; it replaces any font already held.
            fontHolder.InternalFont = new Font(fontName, fontSize, fontStyle);
        }

        /// <summary>Removes enclosing double quotes, single quotes or '#' signs from a string</summary>
        public static string Unquote(string s)
        {
            // The length check keeps a lone quote character from producing a negative Substring
            // length. The quotes must match, so "'abc\"" stays as it is, and only one layer is
            // removed: "\"'x'\"" becomes "'x'".
            if (s != null && s.Length >= 2 &&
                ((s.StartsWith("\"") && s.EndsWith("\"")) ||
                 (s.StartsWith("'") && s.EndsWith("'")) ||
                 (s.StartsWith("#") && s.EndsWith("#"))))
            {
                return s.Substring(1, s.Length - 2);
            }
            return s;
        }
        #endregion
    }
}
