using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Holds a picture of a report: an image given directly (kept as its bytes), a file name (loaded when the image is
	/// needed, relative to the report's folder), or the name of an image in the document's dictionary.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class PictureHolder : IC1Serializable
	{
		private byte[] data;
		private string fileName;
		private string basePath;
		private Image image;

		public PictureHolder()
		{
		}

		/// <summary>
		/// Creates a holder from an image, its bytes, a file name or another holder; null gives an empty holder.
		/// </summary>
		public static PictureHolder FromObject(object value, string basePath)
		{
			var holder = new PictureHolder { basePath = basePath };
			switch (value)
			{
				case null:
					break;
				case PictureHolder other:
					holder.CopyFrom(other);
					break;
				case Image img:
					using (var ms = new MemoryStream())
					{
						img.Save(ms, img.RawFormat.Guid == Guid.Empty || img is System.Drawing.Imaging.Metafile ? System.Drawing.Imaging.ImageFormat.Png : img.RawFormat);
						holder.data = ms.ToArray();
					}
					break;
				case byte[] bytes:
					holder.data = bytes;
					break;
				case string s:
					holder.fileName = s;
					break;
				default:
					throw new ArgumentException(value.GetType().Name);
			}
			return holder;
		}

		/// <summary>
		/// The name the picture was given: its file name.
		/// </summary>
		public string Name => fileName;

		/// <summary>
		/// The name of an image of the document's dictionary the picture shows, set when the picture was resolved.
		/// </summary>
		public string ImageName { get; private set; }

		/// <summary>
		/// The image, loaded on first use.
		/// </summary>
		public Image Image
		{
			get
			{
				if (image == null)
					LoadImage();
				return image;
			}
		}

		private void CopyFrom(PictureHolder other)
		{
			data = other.data;
			fileName = other.fileName;
			basePath = other.basePath ?? basePath;
			image = null;
		}

		/// <summary>
		/// Loads the image from the bytes or the file; a file that cannot be read leaves no image.
		/// </summary>
		internal void LoadImage()
		{
			if (image != null)
				return;
			try
			{
				if (data != null)
				{
					image = Image.FromStream(new MemoryStream(data));
				}
				else if (!string.IsNullOrEmpty(fileName))
				{
					string path = fileName;
					if (!Path.IsPathRooted(path) && !string.IsNullOrEmpty(basePath))
						path = Path.Combine(basePath, path);
					if (File.Exists(path))
						image = Image.FromStream(new MemoryStream(File.ReadAllBytes(path)));
				}
			}
			catch (Exception)
			{
				image = null;
			}
		}

		/// <summary>
		/// Releases the loaded image; it is loaded again when needed.
		/// </summary>
		internal void UnloadImage()
		{
			image?.Dispose();
			image = null;
		}

		/// <summary>
		/// Makes the image available for a run: loaded from the report's folder, and registered in the document's
		/// dictionary under its name when it has one.
		/// </summary>
		internal void Resolve(BraneLia report, C1.Win.Document.Dictionary dictionary)
		{
			if (report != null && basePath == null)
				basePath = BraneLia.GetActualBasePath(report);
			LoadImage();
			if (image != null && dictionary != null && !string.IsNullOrEmpty(fileName))
			{
				ImageName = fileName;
				if (dictionary.Find(fileName) == null)
					dictionary.Add(new DictionaryImage(fileName) { Image = new C1Image(image) });
			}
		}

		/// <summary>
		/// Forgets the dictionary image of the last run.
		/// </summary>
		internal void ClearCache()
		{
			ImageName = null;
		}

		/// <summary>
		/// True when the holder has a picture.
		/// </summary>
		public bool ShouldSerialize()
		{
			return data != null || !string.IsNullOrEmpty(fileName);
		}

		/// <summary>
		/// True when <paramref name="value"/> gives the same picture as <paramref name="holder"/>.
		/// </summary>
		internal static bool AreSame(PictureHolder holder, object value)
		{
			if (ReferenceEquals(holder, value))
				return true;
			if (holder == null || value == null)
				return (holder == null || !holder.ShouldSerialize()) && value == null;
			if (value is string s)
				return holder.data == null && holder.fileName == s;
			if (value is PictureHolder other)
				return holder.fileName == other.fileName && holder.data == other.data;
			return false;
		}

		/// <summary>
		/// Makes <paramref name="target"/> a copy of <paramref name="source"/> (null when the source is null).
		/// </summary>
		internal static void Assign(ref PictureHolder target, PictureHolder source)
		{
			if (source == null)
			{
				target = null;
				return;
			}
			if (target == null)
				target = new PictureHolder();
			target.CopyFrom(source);
		}

		void IC1Serializable.Serialize(C1WriterBase writer)
		{
			writer.WriteIfNotNullOrEmpty("FileName", fileName);
			writer.WriteBytesIfNotEmpty("Data", data);
		}

		void IC1Serializable.Deserialize(C1ReaderBase reader)
		{
			while (reader.ReadProp())
			{
				switch (reader.PropName)
				{
					case "FileName": fileName = reader.ReadString(); break;
					case "Data": data = reader.ReadBytes(); break;
				}
			}
			image = null;
		}

		void IC1Serializable.ReadProp(C1ReaderBase reader)
		{
		}

		public override string ToString()
		{
			return fileName ?? (data != null ? "(image)" : Strings.GetNoneInBrackets());
		}
	}
}
