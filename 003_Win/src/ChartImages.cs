/*
 * Loads and caches the designer's preview and toolbar pictures, which are embedded PNG resources
 * in the executing assembly. Each public property loads its array on first access and keeps it in
 * a static field. Numbered sets go through LoadImages, which reads one resource per index. The
 * toolbar set is cut from a single strip image instead. A failed load leaves the field null, so
 * the next access tries again.
 */
using System;
using System.IO;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

internal class ChartImages
{
	private static Assembly assemblyInstance;
	private static Image[] barTypeImages32;
	private static Image[] barTypeImages16;
	private static Image[] barImages64;
	private static Image[] barImages32;
	private static Image[] scatterImages32;
	private static Image[] scatterImages64;
	private static Image[] surfaceImages32;
	private static Image[] surfaceImages64;
	private static Image[] toolbarImages;
	private static Image[] toolbarButton;

	/// <summary>
	/// Builds each resource name from the fixed prefix, imageName, a dash and the index. For
	/// example, imageName "Bar64x64" with index 2 ends in "Bar64x64-2.png". Any failure, including
	/// a missing resource (GetManifestResourceStream gives null, so the Bitmap constructor throws),
	/// makes the whole call return null instead of a partial array.
	/// </summary>
	private static Image[] LoadImages(Assembly assembly, string imageName, int arrayLength)
	{
		try
		{
			Image[] imgs = new Image[arrayLength];
			string sPath = String.Concat("C1.Win", ".C1Chart3D", ".Designer.Images.", imageName, "-");
			for (int n = 0; n < arrayLength; n++)
			{
				Stream stream = assembly.GetManifestResourceStream(sPath + n.ToString() + ".png");
				// A Bitmap made from a stream needs that stream for its whole life, so the pixels
				// are copied into a new Bitmap before the stream is closed.
				using (Bitmap source = new Bitmap(stream)) imgs[n] = new Bitmap(source);
				stream.Close();
			}
			return imgs;
		}
		catch
		{
			return null;
		}
	}
	/// <summary>
	/// Gets the executing assembly once and reuses it for every resource lookup below.
	/// </summary>
	private static Assembly Assembly
	{
		get
		{
			if (assemblyInstance == null)
			{
				assemblyInstance = Assembly.GetExecutingAssembly();
			}
			return assemblyInstance;
		}
	}
	/// <summary>
	/// The counts passed to LoadImages must match the number of embedded files for each name, since
	/// one missing index makes the whole set null.
	/// </summary>
	public static Image[] ChartType32x32Images
	{
		get
		{
			if (barTypeImages32 == null)
			{
				barTypeImages32 = LoadImages(Assembly, "ChartType32x32", 3);
			}
			return barTypeImages32;
		}
	}
	public static Image[] ChartTypeImages
	{
		get
		{
			if (barTypeImages16 == null)
			{
				barTypeImages16 = LoadImages(Assembly, "ChartType", 3);
			}
			return barTypeImages16;
		}
	}
	public static Image[] Bar64x64Images
	{
		get
		{
			if (barImages64 == null)
			{
				barImages64 = LoadImages(Assembly, "Bar64x64", 6);
			}
			return barImages64;
		}
	}
	public static Image[] Bar32x32Images
	{
		get
		{
			if (barImages32 == null)
			{
				barImages32 = LoadImages(Assembly, "Bar32x32", 6);
			}
			return barImages32;
		}
	}
	public static Image[] Scatter32x32Images
	{
		get
		{
			if (scatterImages32 == null)
			{
				scatterImages32 = LoadImages(Assembly, "Scatter32x32", 4);
			}
			return scatterImages32;
		}
	}
	public static Image[] Scatter64x64Images
	{
		get
		{
			if (scatterImages64 == null)
			{
				scatterImages64 = LoadImages(Assembly, "Scatter64x64", 4);
			}
			return scatterImages64;
		}
	}
	public static Image[] Surface32x32Images
	{
		get
		{
			if (surfaceImages32 == null)
			{
				surfaceImages32 = LoadImages(Assembly, "Surface32x32", 9);
			}
			return surfaceImages32;
		}
	}
	public static Image[] Surface64x64Images
	{
		get
		{
			if (surfaceImages64 == null)
			{
				surfaceImages64 = LoadImages(Assembly, "Surface64x64", 9);
			}
			return surfaceImages64;
		}
	}
	public static Image[] ToolbarImages
	{
		get
		{
			if (toolbarImages == null)
			{
				// The ImageList only serves to split the strip; its ImageSize keeps the default,
				// so the strip is cut into squares of that width.
				ImageList imageList = new ImageList();
				Stream stream = Assembly.GetManifestResourceStream("C1.Win.C1Chart3D.Designer.Images.toolbar.png");
				Bitmap imgStrip = new Bitmap(new Bitmap(stream));
				stream.Close();
				imageList.ColorDepth = ColorDepth.Depth32Bit;
				// The top-left pixel of the strip is taken as the transparent colour for every
				// image cut from it.
				imageList.TransparentColor = imgStrip.GetPixel(0, 0);
				if (imgStrip != null)
				{
					imageList.Images.AddStrip(imgStrip);
					toolbarImages = new Image[imageList.Images.Count];
					for (int i = 0; i < toolbarImages.Length; i++)
						toolbarImages[i] = imageList.Images[i];
				}
			}
			return toolbarImages;
		}
	}
	public static Image[] ToolbarButtonImages
	{
		get
		{
			if (toolbarButton == null)
			{
				toolbarButton = LoadImages(Assembly, "ToolbarButton", 2);
			}
			return toolbarButton;
		}
	}
}
