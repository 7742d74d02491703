using System;

/// <summary>
/// Bundles what a data editor needs: a name, the data array, the hole marker and the hole test.
/// </summary>
internal class DataEditorParameters
{
	#region Private Member Variables

	// Array typed object with actual data
	private object theData;
	private object theHoles;
	private Type theDataElementType;
	// indicator of whether a data element is Null
	private HoleCheck IsHole;
	// String identifying what the editor is editing (e.g. "X", "Y", "Range")
	private string theName = "";
	#endregion

	#region Constructors

	/// <summary>
	/// data must be an array, and its element type is taken from it. Anything else throws.
	/// </summary>
	internal DataEditorParameters(string name, object data, object holes, HoleCheck isHole)
	{
		theName = name;
		theData = data;
		theDataElementType = theData.GetType();
		if( theDataElementType.IsArray )
		{
			theDataElementType = theDataElementType.GetElementType();
		}
		else
		{
			throw new Exception(LocalizationManager.GetString("DataEditor:  dataArray is not an array"));
		}
		IsHole = isHole;
		theHoles = holes;
	}

	/// <summary>
	/// Accepts either an element type or an array type. For example, typeof(double[]) starts Data
	/// as an empty double array.
	/// </summary>
	internal DataEditorParameters(string name, Type dataElementType, object holes, HoleCheck isHole)
	{
		theName = name;
		// be sure to guarantee an array of correct type
		theDataElementType = dataElementType;
		if( theDataElementType.IsArray )
		{
			theDataElementType = theDataElementType.GetElementType();
		}
		theData = Array.CreateInstance(theDataElementType, 0);
		IsHole = isHole;
		theHoles = holes;
	}
	#endregion

	#region Properties

	internal string Name
	{
		get{return theName;}
	}

	internal Type ElementType
	{
		get{return theDataElementType;}
	}

	internal object Hole
	{ 
		get{ return theHoles; } 
		set{ theHoles = value; }
	}
	#endregion

	#region Methods

	/// <summary>
	/// Check to see if the element has a default non-value or not.
	/// </summary>
	/// <param name="data"> element data </param>
	/// <returns> true if it is default, false otherwise. </returns>
	internal bool TestHole(object data)
	{
		// The hole test comes from the owning data array.
		return IsHole(data);
	}

	#endregion

	/// <summary>
	/// The setter does not update ElementType, so assign arrays of the same element type.
	/// </summary>
	internal Array Data 
	{
		get { return (Array)theData;}
		set { theData = value;}
	}
	
	// delegate declaration for IsHole indicator
	internal delegate bool HoleCheck(object value);
}
