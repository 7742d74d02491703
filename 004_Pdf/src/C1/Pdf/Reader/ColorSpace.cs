using System;
using System.Collections.Generic;
using System.Drawing;

namespace C1.Pdf.Reader
{
	/// <summary>
	/// A Separation or DeviceN colour space whose tint transform is an exponential function (type 2)
	/// into DeviceGray, DeviceRGB or DeviceCMYK (or an ICC space of 1, 3 or 4 components).
	/// </summary>
	internal class ColorSpace
	{
		public int ComponentCount;
		private int outputs;
		private double[] c0;
		private double[] c1;
		private double exponent;

		/// <summary>
		/// Reads [/Separation name alternate tint] or [/DeviceN names alternate tint ...]; null when not supported.
		/// </summary>
		public static ColorSpace Create(object value)
		{
			var array = PdfDictionary.Resolve(value) as List<object>;
			if (array == null || array.Count < 4)
				return null;
			int count = Equals(array[0], "/DeviceN") ? (PdfDictionary.Resolve(array[1]) as List<object>)?.Count ?? 0 : 1;
			int outputs = Components(PdfDictionary.Resolve(array[2]));
			var function = PdfDictionary.Resolve(array[3]) as PdfDictionary;
			if (count == 0 || outputs == 0 || function == null || !function.TryGetInt("/FunctionType", out var type) || type != 2)
				return null;
			var space = new ColorSpace { ComponentCount = count, outputs = outputs };
			space.c0 = Numbers(function.GetArray("/C0"), outputs, 0);
			space.c1 = Numbers(function.GetArray("/C1"), outputs, 1);
			space.exponent = ObjectConverter.ToDouble(function.GetValue("/N"));
			return space;
		}

		private static int Components(object space)
		{
			if (space is List<object> list && list.Count > 1 && Equals(list[0], "/ICCBased"))
				return (PdfDictionary.Resolve(list[1]) as PdfDictionary)?.GetName("/N") is string n ? int.Parse(n) : 0;
			switch (space as string)
			{
				case "/DeviceGray":
					return 1;
				case "/DeviceRGB":
					return 3;
				case "/DeviceCMYK":
					return 4;
			}
			return 0;
		}

		private static double[] Numbers(List<object> list, int count, double fallback)
		{
			var numbers = new double[count];
			for (int i = 0; i < count; i++)
				numbers[i] = list != null && i < list.Count ? ObjectConverter.ToDouble(list[i]) : fallback;
			return numbers;
		}

		/// <summary>
		/// The colour of the tint values (the first one drives the function).
		/// </summary>
		public Color GetColor(double[] components)
		{
			double t = Math.Pow(Math.Max(0, Math.Min(1, components[0])), exponent);
			var v = new double[outputs];
			for (int i = 0; i < outputs; i++)
				v[i] = c0[i] + t * (c1[i] - c0[i]);
			switch (outputs)
			{
				case 1:
					return Color.FromArgb(Byte(v[0]), Byte(v[0]), Byte(v[0]));
				case 3:
					return Color.FromArgb(Byte(v[0]), Byte(v[1]), Byte(v[2]));
				default:
					return Color.FromArgb(Byte((1 - v[0]) * (1 - v[3])), Byte((1 - v[1]) * (1 - v[3])), Byte((1 - v[2]) * (1 - v[3])));
			}
		}

		private static int Byte(double value)
		{
			return (int)Math.Round(Math.Max(0, Math.Min(1, value)) * 255);
		}
	}
}
