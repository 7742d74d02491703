using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Reflection;

/// <summary>
/// Reads the settings of a theme by key, such as "C1Chart\Chart2D\Styles\Chart\BackColor". The
/// theme is a dictionary of keys and values, or an object with a string indexer or a
/// GetValue(string) method. Values may be given typed or as text, which is converted in the
/// invariant culture.
/// </summary>
internal class ThemeReader
{
	readonly object _theme;

	public ThemeReader(object theme)
	{
		_theme = theme;
	}

	object GetRaw(string key)
	{
		if (_theme == null || key == null)
			return null;
		IDictionary dict = _theme as IDictionary;
		if (dict != null)
			return dict.Contains(key) ? dict[key] : null;
		Type type = _theme.GetType();
		PropertyInfo indexer = type.GetProperty("Item", new Type[] { typeof(string) });
		if (indexer != null && indexer.CanRead)
			return indexer.GetValue(_theme, new object[] { key });
		MethodInfo getValue = type.GetMethod("GetValue", new Type[] { typeof(string) });
		if (getValue != null)
			return getValue.Invoke(_theme, new object[] { key });
		return null;
	}

	object Convert(object value, Type type)
	{
		if (value == null)
			return null;
		if (type.IsInstanceOfType(value))
			return value;
		string text = value as string;
		if (text != null)
		{
			if (type.IsEnum)
				return Enum.Parse(type, text.Trim(), true);
			return TypeDescriptor.GetConverter(type).ConvertFromInvariantString(text.Trim());
		}
		if (type.IsEnum)
			return Enum.ToObject(type, value);
		return System.Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
	}

	/// <summary>Whether the theme has a value for the key.</summary>
	public bool HasValue(string key)
	{
		return GetRaw(key) != null;
	}

	public Color GetColor(string key)
	{
		return GetColor(key, Color.Empty);
	}

	public Color GetColor(string key, Color defaultValue)
	{
		object value = Convert(GetRaw(key), typeof(Color));
		return value != null ? (Color)value : defaultValue;
	}

	public T GetEnum<T>(string key, T defaultValue)
	{
		object value = Convert(GetRaw(key), typeof(T));
		return value != null ? (T)value : defaultValue;
	}

	public bool GetBool(string key)
	{
		object value = Convert(GetRaw(key), typeof(bool));
		return value != null && (bool)value;
	}

	public int GetInt(string key)
	{
		object value = Convert(GetRaw(key), typeof(int));
		return value != null ? (int)value : 0;
	}

	public Font GetFont(string key)
	{
		return (Font)Convert(GetRaw(key), typeof(Font));
	}
}
