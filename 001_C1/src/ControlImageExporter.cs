using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.IO;

#if !ANALYSES_ONLY
using IStreamWrapper=C1.Util.Win.IStreamWrapper;
#endif

/// <summary>
/// Renders custom drawing of a control to metafile and bitmap images.
/// </summary>
internal class ControlImageExporter
{
    #region Class members and delegate definitions
    /// <summary>
    /// Draw callback declaration
    /// </summary>
    public delegate void DrawDelegate(Graphics g, Rectangle boundsDevice);

    /// <summary>
    /// The control used to generate Metafiles against
    /// </summary>
    private Control m_control;

    /// <summary>
    /// EMF export used to store the EMF type
    /// </summary>
    private EmfType m_emfTyp = EmfType.EmfPlusDual;

    /// <summary>
    /// The size of the graphic
    /// </summary>
    private Size m_size = Size.Empty;

    /// <summary>
    /// Image attributes used when rendered on-screen
    /// </summary>
    private ImageAttributes m_imgAttr;

    /// <summary>
    /// This image large renders to the bounds
    /// </summary>
    private Image m_imgToBounds;
    #endregion

    #region Constructors
    /// <summary>
    /// Constructs the object with some parameters
    /// </summary>
    /// <param name="c">Control used for Metafile creation</param>
    public ControlImageExporter(Control c)
    {
        m_control = c;
    }

    /// <summary>
    /// Constructs the object with some parameters
    /// </summary>
    /// <param name="c">Control used for Metafile creation</param>
    /// <param name="size">Size of the graphic</param>
    public ControlImageExporter(Control c, Size size)
    {
        m_control = c;
        m_size = size;
    }

    /// <summary>
    /// Constructs the object with some parameters
    /// </summary>
    /// <param name="c">Control used for Metafile creation</param>
    /// <param name="size">Size of the graphic</param>
    /// <param name="emfType">Type of EMF graphic</param>
    public ControlImageExporter(Control c, Size size, EmfType emfType)
    {
        m_control = c;
        m_size = size;
        m_emfTyp = emfType;
    }
    #endregion

    #region Public property accessors
    /// <summary>
    /// Property accessor for the size of the graphic
    /// </summary>
    public Size ImageSize
    {
        get { return m_size; }
        set { m_size = value; }
    }

    /// <summary>
    /// Property accessor for the EmfType
    /// </summary>
    public EmfType EmfFormat
    {
        get { return m_emfTyp; }
        set { m_emfTyp = value; }
    }

    /// <summary>
    /// Property accessor for the ImageAttributes
    /// </summary>
    public ImageAttributes RenderAttributes
    {
        get { return m_imgAttr; }
        set { m_imgAttr = value; }
    }
    #endregion

    #region Metafile creation methods
    /// <summary>
    /// Creates a Metafile based on the current valid control referenced
    /// </summary>
    /// <param name="strm">
    /// Stream used to record metafile, or null to record the metafile in memory
    /// </param>
    /// <param name="rc">The bounds that the graph should be rendered to</param>
    /// <returns>
    /// Returns the metafile.  If this is Null, then there was no metafile 
    /// created and the operation couldn't be performed.
    /// </returns>
    private Metafile CreateMetafile(Stream strm, Rectangle rc)
    {
        // create a metaFile
        Metafile metaFile = null;
        Graphics graphics = null;
        IntPtr hdc = new IntPtr(0);

        // create a graphics object from the control
        try
        {
            graphics = m_control.CreateGraphics();
        }
        catch
        {
            return metaFile;
        }

        // get the handle to the device context used for drawing
        try
        {
            hdc = graphics.GetHdc();
        }
        catch
        {
            // clean up on failure
            try { if (graphics != null) graphics.Dispose(); } catch { }
            return metaFile;
        }

        try
        {
            // here we create the Metafile.
            if (strm != null)
                metaFile = new Metafile(strm, hdc, rc, MetafileFrameUnit.Pixel, m_emfTyp);
            else
                metaFile = new Metafile(hdc, rc, MetafileFrameUnit.Pixel, m_emfTyp);
        }
        catch { }
        finally
        {
            try { graphics.ReleaseHdc(hdc); }
            catch { }
            try { graphics.Dispose(); }
            catch { }
        }

        return metaFile;
    }
    #endregion

    #region Image by callback/handler methods
    /// <summary>
    /// Returns an image with custom drawing in the bounds of m_size
    /// </summary>
    /// <param name="callback">Class delegate to do custom drawing as specified by client method</param>
    /// <returns>Returns the drawing in the bounds of m_size as well as custom drawing</returns>
    public Image CreateImage(DrawDelegate callback)
    {
        // do not call callback when the size is empty
        if (m_size.Width == 0 || m_size.Height == 0) return null;
        Rectangle rcDevice = new Rectangle(Point.Empty, m_size);

        // Pass 1) Render everything EXCEPT custom drawn to the bounds (to fit rendering)
        Image img = CreateMetafile(null, rcDevice);
        if (null != img)
        {
            // get graphics and get out if we don't get it
            Graphics g = null;
            try
            {
                g = Graphics.FromImage(img);
                callback(g, rcDevice);
            }
            catch
            {
            }
            finally
            {
                try { if (g != null) g.Dispose(); }
                catch { }
            }
        }

        // Pass 2) render to the image with our new image attributes
        if (null != img && null != m_imgAttr)
        {
            // Render
            Image imgToBounds = CreateMetafile(null, rcDevice);
            if (null != imgToBounds)
            {
                // get graphics and get out if we don't get it
                Graphics g = null;
                try
                {
                    g = Graphics.FromImage(imgToBounds);
                    g.DrawImage(img, rcDevice,
                        rcDevice.X, rcDevice.Y, rcDevice.Width, rcDevice.Height,
                        GraphicsUnit.Pixel, m_imgAttr);
                }
                catch
                {
                }
                finally
                {
                    if (g != null) g.Dispose();
                    // switch bounds image to final image
                    img.Dispose();
                    img = imgToBounds;
                }
            }
        }

        return img;
    }

    /// <summary>
    /// Generates an image from the control given the following parameters
    /// </summary>
    /// <param name="callback">The callback delegate clients must supply to do custom drawing</param>
    /// <param name="format">The image format as defined/supported in ImageFormat</param>
    /// <returns>
    /// Returns the newly created image given the control passed in at construction
    /// </returns>
    /// <remarks>
    /// Note that this method will do custom drawing on a typed screen control in two passes.
    /// </remarks>
    public Image CreateImageWithFormat(DrawDelegate callback, ImageFormat format)
    {
        // do not call callback when the size is empty
        if (m_size.Width == 0 || m_size.Height == 0) return null;

        Rectangle rc = new System.Drawing.Rectangle(Point.Empty, m_size);
        Image img = null;

        // create the image using the graphics device context for raster/metafile
        if (format.Equals(ImageFormat.Emf) || format.Equals(ImageFormat.Wmf))
        {
            img = CreateMetafile(null, rc);
        }
        else
        {
            img = new Bitmap(m_size.Width, m_size.Height);
        }

        // Pass 1) Render everything EXCEPT custom drawn to the img by using the callback
        if (null != img)
        {
            // get graphics and get out if we don't get it
            Graphics g = null;
            try
            {
                g = Graphics.FromImage(img);
                callback(g, rc);
            }
            catch
            {
            }
            finally
            {
                try { if (g != null) g.Dispose(); }
                catch { }
            }
        }

        // Pass 2) Then with this image, render to the image with our new image attributes.
        if (null != img && null != m_imgAttr)
        {
            // create the image using the graphics device context for raster/metafile
            Image imgToBounds = null;
            if (img is Metafile)
            {
                imgToBounds = CreateMetafile(null, rc);
            }
            else
            {
                imgToBounds = new Bitmap(m_size.Width, m_size.Height);
            }

            // Render
            if (null != imgToBounds)
            {
                // get graphics and get out if we don't get it
                Graphics g = null;
                try
                {
                    g = Graphics.FromImage(imgToBounds);
                    g.DrawImage(img, rc,
                        rc.X, rc.Y, rc.Width, rc.Height,
                        GraphicsUnit.Pixel, m_imgAttr);
                }
                catch
                {
                }
                finally
                {
                    if (g != null) g.Dispose();
                    // switch bounds image to final image
                    img.Dispose();
                    img = imgToBounds;
                }
            }
        }

        return img;
    }
    #endregion

    #region Stream support
    /// <summary>
    /// Renders to the specified stream
    /// </summary>
    /// <param name="strm">stream for the output to be rendered</param>
    /// <param name="format">The image format to save to</param>
    /// <param name="callback">The callback to do custom drawing given the bounds</param>
    public void SaveToStream(Stream strm, ImageFormat format, DrawDelegate callback)
    {
        if (m_size.Width == 0 || m_size.Height == 0) return;

        // For EMF types, use metafile to callback/handle
        if (format.Equals(ImageFormat.Emf) || format.Equals(ImageFormat.Wmf))
        {
            // Create a pre-render to cached image to stream on first pass
            // if we have an ImageAttributes to pass
            if (null != m_imgAttr)
            {
                m_imgToBounds = CreateImage(callback);
                if (m_imgToBounds != null)
                    callback = new DrawDelegate(this.DrawCallbackToCachedImage);
            }

            Rectangle rc = new System.Drawing.Rectangle(Point.Empty, m_size);

            // create a metaFile device context to stream with
            Metafile metaFile = CreateMetafile(strm, rc);
            if (null != metaFile)
            {
                // get graphics and get out if we don't get it
                Graphics g = null;
                try
                {
                    g = Graphics.FromImage(metaFile);
                    callback(g, rc);
                    metaFile.Dispose();
                    g.Dispose();
                    g = null;
                    strm.Flush();
                }
                catch (Exception)
                {
                    // clean up on failure
                    try { if (metaFile != null) metaFile.Dispose(); }
                    catch { }
                    try { if (g != null) g.Dispose(); }
                    catch { }
                    throw;
                }
            }
        }
        else
        {
            // get the image as a bitmap (a metafile saved as a raster format fails on libgdiplus)
            Image img = CreateImageWithFormat(callback, format);
            if (null != img)
            {
                // render to the stream
                try { img.Save(strm, format); }
                // clean up
                finally { img.Dispose(); }
            }
        }
    }

    /// <summary>
    /// This is a smart/intelligent callback to allow cached images to become the
    /// source of a callback and drawn to ensure three passes are not required and
    /// still also render exactly as seen on screen, in the bounds, with custom
    /// Image attributes.
    /// </summary>
    /// <param name="g">The device context to render to</param>
    /// <param name="boundsDevice">The device bounds to draw to</param>
    private void DrawCallbackToCachedImage(Graphics g, Rectangle boundsDevice)
    {
        if (null != m_imgToBounds)
        {
            try
            {
                g.DrawImageUnscaled(m_imgToBounds, 0, 0);
            }
            finally
            {
                m_imgToBounds.Dispose();
                m_imgToBounds = null;
            }
        }
    }
    #endregion

    #region File support
    /// <summary>
    /// Saves the image output to the filename specified
    /// </summary>
    /// <param name="file">The output filename for the image</param>
    /// <param name="format">The graphics format/type of image to save to</param>
    /// <param name="callback">A callback to be called by this function to do custom drawing</param>
    public void SaveToFile(string file, ImageFormat format, DrawDelegate callback)
    {
        FileStream file_stream = null;
        try
        {
            file_stream = File.Create(file);
            SaveToStream(file_stream, format, callback);
        }
        finally
        {
            if (null != file_stream) file_stream.Close();
        }
    }

    /// <summary>
    /// Gets the image as an array of bytes
    /// </summary>
    /// <param name="bytes">the return value for an array of bytes</param>
    /// <param name="format">The image format to render</param>
    /// <param name="callback">The delegate callback used to call drawing by the client</param>
    public void SaveToBytes(ref byte[] bytes, ImageFormat format, DrawDelegate callback)
    {
        bytes = null;
        if (m_size.Width == 0 || m_size.Height == 0) return;

        MemoryStream memory_stream = null;
        try
        {
            // save to a stream
            memory_stream = new MemoryStream();

            // save to the stream
            SaveToStream(memory_stream, format, callback);

            // move to the beginning 
            memory_stream.Seek(0, SeekOrigin.Begin);

            // create the array and set the values in the return
            int length = (int)memory_stream.Length;
            byte[] m_byte_array = new byte[length];
            memory_stream.Read(m_byte_array, 0, length);
            memory_stream.Close();
            memory_stream = null;
            bytes = m_byte_array;
        }
        // force cleanup on success of failure
        finally
        {
            if (null != memory_stream) memory_stream.Close();
        }
    }
    #endregion
}   // ControlImageExporter
