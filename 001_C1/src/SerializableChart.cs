using System;
using System.IO;
using System.Xml;

/// <summary>
/// Base class for handling chart XML persistence.
/// </summary>
[System.ComponentModel.Browsable(false)]
class SerializableChart
{
	#region Fields
	String currentFileName = String.Empty;
	#endregion
			
	#region Ctor
	/// <summary>
	/// Default constructor.
	/// </summary>
	public SerializableChart() {}
	#endregion
	
	#region Properties
	/// <summary>
	/// XML document used by Reload.
	/// </summary>
	public string XmlSource { set { this.currentFileName = value; } }
	#endregion
	/// <summary>
	/// Can be overriden in developer derived classes to customize XML serialization.
	/// </summary>
	/// <param name="ser">Serializer being used.</param>
	public virtual void adjustSerializer(ObjectXmlSerializer ser) { }

	/// <summary>
	/// Serializes chart to string.
	/// </summary>
	/// <param name="indent">Indents elements if set to true. Default value is false.</param>
	/// <returns>XML document as string.</returns>
	public virtual String ToXml(bool indent)
	{
		// The writer gets the stream and is closed only after the text has been read, since
		// closing it would also close the stream.
		MemoryStream mstr = new MemoryStream();
		ObjectXmlSerializer ser = new ObjectXmlSerializer();
		if (indent) 
		{
			ser.OutputFormatting = Formatting.Indented;
			ser.Indentation = 2;
		}
		// Called after the indent settings, so an override can change them.
		adjustSerializer(ser);
		XmlTextWriter xmltw;
		String result = "";
		ser.WriteToStreamWithWriter(mstr, this, null, out xmltw);
		// The stream is rewound because the writer leaves it positioned at the end.
		mstr.Seek(0, SeekOrigin.Begin);
		StreamReader sr = new StreamReader(mstr);
		result = sr.ReadToEnd();
		sr.Close();
		xmltw.Close();
		return result;
	}

	/// <summary>
	/// Serializes chart to string with no indentation.
	/// </summary>
	/// <returns>XML document as string.</returns>
	public virtual String ToXml() { return ToXml(false); }

	/// <summary>
	/// Deserializes chart given XML document string.
	/// </summary>
	/// <param name="xmlstr">XML string.</param>
	public virtual void LoadFromXml(String xmlstr)
	{
		// Null or empty input returns before the try block, so endLoad is not called for it.
		if ((xmlstr == null) || (xmlstr.Length == 0)) return;
		try
		{
			MemoryStream mstr = new MemoryStream();
			StreamWriter stw = new StreamWriter(mstr);
			stw.Write(xmlstr);
			stw.Flush();
			mstr.Seek(0, SeekOrigin.Begin);
			ObjectXmlSerializer ser = new ObjectXmlSerializer();
			adjustSerializer(ser);
			// Deserializes into a fresh instance of the runtime type; initChart then copies values
			// from it into this object.
			SerializableChart temp = (SerializableChart)ser.ReadFromStream(mstr, this.GetType());
			stw.Close();
			mstr.Close();
			initChart(temp);
		}
		finally { endLoad(); }
	}

	/// <summary>
	/// Deserializes chart from the XML document set through XmlSource.
	/// </summary>
	public virtual void Reload() { this.LoadFromXml(this.currentFileName); }

	/// <summary>
	/// Initializes the object.
	/// </summary>
	/// <param name="temp">Is expected to hold an instance of the same type from which
	/// the values will be taken to initialize the new object.</param>
	protected virtual void initChart(SerializableChart temp) { }

	/// <summary>
	/// Can be overridden in derived classes to manipulate other aspects of LoadFromXml.
	/// Called from inside a finally block, so this method is always called even if LoadFromXml
	/// fails.
	/// </summary>
	protected virtual void endLoad() { }

	/// <summary>
	/// Loads a chart from a saved XML document.
	/// </summary>
	/// <param name="fileName">Name of file from which to load the XML document.</param>
	public virtual void LoadFromFile(String fileName)
	{
		// The whole file is read and closed before parsing, so it is not held open during the
		// load.
		StreamReader sr = System.IO.File.OpenText(fileName);
		String xmlstr = sr.ReadToEnd();
		sr.Close();
		this.LoadFromXml(xmlstr);
	}

	/// <summary>
	/// Saves a chart to a file containing XML document.
	/// </summary>
	/// <param name="fileName">File name to be used.</param>
	public virtual void SaveToFile(String fileName)
	{
		StreamWriter sw = System.IO.File.CreateText(fileName);
		// Files are always written indented.
		sw.Write(this.ToXml(true));
		sw.Close();
	}
}
