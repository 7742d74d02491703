using System;
using System.Collections;

// The C1.C1Word namespaces that the model's files import: the content interface, the fill kind of
// a shape, the error texts and the description attribute. C1.C1Word.Shared and C1.Win.DX are
// imported by one file each and nothing of them is used; they are declared empty.

namespace C1.C1Word
{
	internal static class Strings
	{
		internal static class Errors
		{
			internal const string NoSelectedShape = "No shape is selected.";
			internal const string BeziersRequires = "Beziers require 3n+1 points.";
			internal const string IncorrectRtf = "The RTF is not valid.";
			internal const string IncorrectXml = "The XML is not valid.";
			internal const string IncorrectDocx = "The DOCX is not valid.";
			internal const string ExistShape = "The shape already exists.";
		}
	}

	/// <summary>Description of a property for a designer: the resource key and its text.</summary>
	[AttributeUsage(AttributeTargets.All)]
	internal sealed class C1DescriptionAttribute : System.ComponentModel.DescriptionAttribute
	{
		public C1DescriptionAttribute(string key, string description) : base(description)
		{
		}
	}
}

namespace C1.C1Word.Objects
{
	/// <summary>A node that holds other nodes: paragraphs, runs, cells, shapes.</summary>
	internal interface IRtfContent : IEnumerable
	{
		RtfNode Current { get; }
		int Count { get; }
		void Add(RtfNode node);
	}
}

namespace C1.C1Word.Canvas
{
	/// <summary>How a shape is filled; the values are the fillType shape property numbers.</summary>
	internal enum FillType
	{
		Solid = 0, Picture = 3, ShadeScale = 7, Background = 9
	}
}

namespace C1.C1Word.Shared
{
}

namespace C1.Win.DX
{
}
