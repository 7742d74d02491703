using System;
using System.IO;
using System.Xml;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

// XML functions for serialization of images
internal class ImageSerializer
{
    private const string xmlHeader = "<?xml version";
    private const string emptyImageName = "Chart-BackgroundImage";

    #region DllImports
    [DllImport("gdi32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
    private static extern uint GetEnhMetaFileBits(IntPtr hemf, uint cbBuffer, byte[] lpbBuffer);

    [DllImport("gdi32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
    private static extern uint DeleteEnhMetaFile(IntPtr hemf);
    #endregion DllImports

    #region image to Base64 string
    // convert an image to Base64 string, this function use GetEnhMetaFileBits to get the raw data of image,
    // then convert the data to Base64 string. If the image is not a Metafile, we
    // use memory stream to save the image, and convert the stream to Base64 string.
    private static string ImageToBase64(Image image)
    {
        byte[] rawData = null;

        if (image is System.Drawing.Imaging.Metafile)
        {

            try
            {
                // get enhance metafile handle
                IntPtr henh = ((System.Drawing.Imaging.Metafile)image).GetHenhmetafile();

                // use GetEnhMetaFileBits to get raw data of the metafile
                uint rawDataSize = GetEnhMetaFileBits(henh, 0, null);
                rawData = new byte[rawDataSize];
                rawDataSize = GetEnhMetaFileBits(henh, rawDataSize, rawData);

                // release the metafile handle
                DeleteEnhMetaFile(henh);
            }
            catch
            {
                rawData = null;
            }

        }
        else
        {
            try
            {
                // not metafile, save to memory, then convert to bytes
                MemoryStream stream = new MemoryStream();
                image.Save(stream, image.RawFormat.Equals(ImageFormat.MemoryBmp) ? ImageFormat.Png : image.RawFormat);
                rawData = new byte[stream.Length];
                stream.Seek(0, SeekOrigin.Begin);
                stream.Read(rawData, 0, (int)stream.Length);
                stream.Close();
            }
            catch
            {
                rawData = null;
            }
        }

        if (rawData == null || rawData.Length == 0)
        {
            return null;
        }

        // convert to Base64 string
        return Convert.ToBase64String(rawData);
    }
    #endregion

    #region Base64 string to image
    // convert a Base64 string to Image, the Image is loaded from raw data of the string.
    private static Image Base64ToImage(string s)
    {
        byte[] rawData = null;
        Image ret = null;

        try
        {
            rawData = Convert.FromBase64String(s);

            if (rawData != null)
            {
                MemoryStream ms = new MemoryStream();
                ms.Write(rawData, 0, rawData.Length);
                rawData = null;

                // reset stream
                ms.Seek(0, SeekOrigin.Begin);
                // the image is created from stream
                ret = Image.FromStream(ms);
            }
        }
        catch
        {
            rawData = null;
        }
        return ret;
    }
    #endregion

    // Split the long string to much smaller pieces.
    // This function is used when an image is converted to string, the string is too large, 
    // when this string is written to XML directly, it cannot be correctly loaded in IE.
    // Split the string to smaller pieces, and add a line feed after each piece, this makes 
    // it more friendly to be loaded in IE.
    static private string SplitString(string s)
    {
        const int splitLength = 80;
        System.Text.StringBuilder sb = new System.Text.StringBuilder();

        for (int i = 0; i < s.Length; i += splitLength)
        {
            // Take care when (i + splitLength) exceeds the length of the string,
            // in this case we get the reminder.
            int thisLength = (i + splitLength < s.Length) ? splitLength : s.Length - i;
            // The four-space indent and line breaks are removed again by JoinString before
            // decoding; e.g. a 200-char string gives lines of 80, 80 and 40.
            sb.AppendLine("    " + s.Substring(i, thisLength));	// intent each line of string
        }

        return sb.ToString();
    }

    // Remove the format characters in the string to make it suitable for loading as a whole.
    static private string JoinString(string s)
    {
        System.Text.StringBuilder sb = new System.Text.StringBuilder(s);
        // Base64 holds none of these characters, so stripping them restores the original encoded
        // string.
        s = sb.Replace(" ", "").Replace("\t", "").Replace("\r", "").Replace("\n", "").Replace("\f", "").ToString();
        return s;
    }

    // Serialize backgroundImage, bulletImages, to a string in XML format.
    static public string WriteImagesXml(Image backgroundImage, string[] imageNames, Image[] bulletImages, bool prettyString)
    {
        // Nothing is written only when there is no background image and the name and image arrays
        // are missing, empty or of unequal lengths.
        if ((imageNames == null || imageNames.Length == 0 || bulletImages == null || imageNames.Length != bulletImages.Length) && backgroundImage == null)
        {
            return null;
        }

        int moreImagesCount = (backgroundImage != null) ? 1 : 0;

        // When bulletImages or imageNames is null, or their lengths differ, but a background is
        // given, only the background entry is written.
        string[] images = new string[(bulletImages == null || imageNames == null || imageNames.Length != bulletImages.Length ? 0 : bulletImages.Length) + moreImagesCount];
        for (int i = 0; i < images.Length; i++)
        {
            // Index 0 holds the background image when one is given; the bullet images follow,
            // offset by moreImagesCount.
            string image = ImageToBase64((i < moreImagesCount) ? backgroundImage : bulletImages[i - moreImagesCount]);
            if (image != null && prettyString)
            {
                image = SplitString(image);
            }

            images[i] = image;
        }

        // Serialize to XML string using XMLWriter
        System.Text.StringBuilder sb_xml = new System.Text.StringBuilder();
        XmlWriter writer = XmlWriter.Create(sb_xml);

        if (prettyString)
            writer.WriteWhitespace("\r\n");
        writer.WriteStartElement("images");

        for (int i = 0; i < images.Length; i++)
        {
            if (prettyString)
                writer.WriteWhitespace("\r\n  ");
            writer.WriteStartElement("image");
            // The background entry is saved under the reserved name so that ReadImagesXml can tell
            // it apart from the bullets.
            string name = (i < moreImagesCount) ? emptyImageName : imageNames[i - moreImagesCount];
            writer.WriteAttributeString("imagename", name);
            if (prettyString)
                writer.WriteWhitespace("\r\n");
            // An image that fails to encode leaves an empty element, so names and images keep the
            // same positions.
            if (images[i] != null)
            {
                writer.WriteString(images[i]);
            }
            if (prettyString)
                writer.WriteWhitespace("  ");
            writer.WriteEndElement();
        }

        if (prettyString)
            writer.WriteWhitespace("\r\n");
        writer.WriteEndElement();

        if (prettyString)
            writer.WriteWhitespace("\r\n");
        writer.Close();

        return sb_xml.ToString();
    }

    // Deserialize XMLString to an image and a list of images
    // - XMLString: source string, should be an image list in XML format
    // - backgroundImage: 
    //		The image in this string is identified by <image imagename="Chart-BackgroundImage">.
    // - imageNames, bulletImages:
    //		New arrays are created for imageNames and bulletImages.

    static public bool ReadImagesXml(string XMLString, ref Image backgroundImage, ref string[] imageNames, ref Image[] bulletImages)
    {
        backgroundImage = null;

        if (XMLString == null || XMLString.Length == 0)
        {
            imageNames = null;			// Set imageNames and bullets to null
            bulletImages = null;
            return true;
        }

        // Create an stream
        MemoryStream ms = new MemoryStream(System.Text.Encoding.Unicode.GetBytes(XMLString));

        // Create an Xml reader from stream
        XmlReader reader = XmlReader.Create(ms);

        // Read XML string and retrieve image name and image
        System.Collections.Generic.List<string> name_list = new System.Collections.Generic.List<string>();
        System.Collections.Generic.List<string> image_list = new System.Collections.Generic.List<string>();
        reader.ReadStartElement("images");
        do
        {
            // The element name is read before ReadInnerXml, which moves the reader past the
            // element.
            if (reader.IsStartElement() && reader.Name == "image")
            {
                string name = reader.GetAttribute("imagename");
                string image = reader.ReadInnerXml();
                name_list.Add(name);
                image_list.Add(image);
                reader.MoveToElement();
            }
        } while (reader.IsStartElement());
        reader.Close();
        ms.Close();

        // The first image may be the background image.
        int backgroundImageStartIndex = 0;
        // The background entry counts only when it comes first; its name is dropped so imageNames
        // matches bulletImages one to one.
        if (name_list[0] == emptyImageName)
        {
            backgroundImageStartIndex = 1;
            name_list.RemoveAt(0);
        }

        // Build imageNames array
        imageNames = name_list.ToArray();

        // Build bulletImages array
        bulletImages = new Image[image_list.Count - backgroundImageStartIndex];
        for (int index = 0; index < image_list.Count; index++)
        {
            string image = image_list[index];
            // Only text holding a space is joined, which covers the indented output of
            // SplitString.
            if (image != null && image.Length > 0 && image.IndexOf(' ') >= 0)
            {
                // Before convert to image, we need to remove the format characters in the string.
                image = JoinString(image_list[index]);
            }
            // An empty element decodes to a null image in its slot, and text that does not decode
            // also gives null.
            Image image_ = (image == null || image.Length == 0) ? null : Base64ToImage(image);

            if (index < backgroundImageStartIndex)
            {
                backgroundImage = image_;
            }
            else
            {
                bulletImages[index - backgroundImageStartIndex] = image_;
            }
        }

        return true;
    }

    // Retrieve xml information with specified tag from a string
    // Returns null if nothing is retrieved.
    static public string FindXmlDocumentByRoot(string Data, string TagName)
    {
        string tag = null;		// tag is null

        if (Data != null && Data.Length > 0)
        {
            int startIndex = 0;
            do
            {
                // Find declaration
                startIndex = Data.IndexOf(ImageSerializer.xmlHeader, startIndex, 
                    System.StringComparison.OrdinalIgnoreCase);
                if (startIndex < 0)
                    break;
                int nextHeaderIndex = Data.IndexOf( ImageSerializer.xmlHeader, startIndex + ImageSerializer.xmlHeader.Length, 
                    System.StringComparison.OrdinalIgnoreCase);

                // Declaration found, check tag
                if (nextHeaderIndex < 0)
                {
                    nextHeaderIndex = Data.Length;
                }
                int endDeclarationIndex = Data.IndexOf("?>", startIndex + ImageSerializer.xmlHeader.Length);
                if (endDeclarationIndex >= 0)
                {
                    // The tag is supposed to follow right after the declaration
                    endDeclarationIndex = Data.IndexOf("<", endDeclarationIndex);
                    if (endDeclarationIndex >= 0 && endDeclarationIndex + 1 + TagName.Length < Data.Length)
                    {
                        // Compare the element we're looking for with this one
                        if (string.Compare(Data.Substring(endDeclarationIndex + 1, TagName.Length), TagName, true) == 0)
                        {
                            char c_after_tag = Data[endDeclarationIndex + 1 + TagName.Length];
                            if (char.IsWhiteSpace(c_after_tag) || c_after_tag == '>')
                            {
                                // get the entire substring
                                tag = Data.Substring(startIndex, nextHeaderIndex - startIndex);
                            }
                        }
                    }
                }
                // Moving to the next declaration always moves forward, since it is searched for
                // after the current one, so the loop ends.
                startIndex = nextHeaderIndex;		// For next search
            } while (tag == null && startIndex < Data.Length);
        }

        return tag;
    }
}
