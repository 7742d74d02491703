/*
 * Gives serializable types a shared read loop: Deserialize passes each property to the subclass's
 * ReadProp until reader.ReadProp returns false.
 */
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.Windows.Forms.Layout;
using C1.Win.Document.Serialization;

internal abstract class PropertySerializableBase : IC1Serializable
{
	/// <summary>
	/// Called once for each property the reader has moved to.
	/// </summary>
	public abstract void ReadProp(C1ReaderBase reader);
	public abstract void Serialize(C1WriterBase writer);

	public virtual void Deserialize(C1ReaderBase reader)
	{
		while (reader.ReadProp())
			ReadProp(reader);
	}
}
