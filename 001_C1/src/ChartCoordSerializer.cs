using System;
using System.Data.Common;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Resources;
using System.Drawing.Design;
using System.Security.Cryptography;
using System.Drawing.Imaging;

[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
internal class ChartCoordSerializer
{
    /// <summary>
    /// Both value lists and the type list use semicolons as separators.
    /// </summary>
    private const string constSeperator = ";";
    private const char constSeperatorChar = ';';
    private const string constNamespace = "System.";
    private string ChartCoordType = string.Empty;
    private string ChartXData = string.Empty;
    private string ChartYData = string.Empty;

    public ChartCoordSerializer() : base()
    {
    }

    public ChartCoordSerializer(ChartCoordBase holder) :
        base()
    {
       if(holder==null)
            return;

         CoordStore locdata = (CoordStore)holder.CoordData;
        if(locdata != null)
        {
             // Values are turned into text at once, so the serializer holds a snapshot rather than
             // live references.
             XValues = locdata.XValues;
            YValues = locdata.YValues;
            init(locdata);
        }
    }

    public void ApplyTo(ChartCoordBase holder)
    {
       if(holder==null)
            return;

        CoordStore locdata = (CoordStore)holder.CoordData;

        if(locdata != null)
        {
            // Assigning parses the text into new arrays, replacing the store's series.
            locdata.XValues = XValues;
            locdata.YValues = this.YValues;
            setpropfromstring(locdata);
        }
   }

    private string convertTypeToString(Type t)
    {
        // Get string...
        string str = t.ToString();

        // Remove the namespace...
        if (str.StartsWith(constNamespace))
            str = str.Substring(constNamespace.Length);

        return str;
    }
    private Type convertStringToType(string s)
    {
        // Set the appropriate namespace...
        string str = s;
        // A name with no dot is taken to be a System type, the reverse of the stripping step.
        if (str.IndexOf('.') < 0)
            str = constNamespace + s;

        // Set the actual type...
        return Type.GetType(str);
    }

    private void setpropfromstring(CoordStore o)
    {
        if(ChartCoordType != null && !ChartCoordType.Equals(string.Empty))
        {
            string[] astr = ChartCoordType.Split(constSeperatorChar);

            // Types beyond the known entries are left undefined.
            for (int i=0; i<astr.Length; i++)
            {
                // Entries beyond the type table are ignored; an unresolvable name stores null.
                if(i < (o.DataTypes.Length))
                {
                    o.DataTypes[i] = convertStringToType(astr[i]);
                }
            }
        }
    }
    private void init(CoordStore o)
    {
        Type[] atype = o.DataTypes;
        // Only the X and Y types are written, since Point is always PointF.
        ChartCoordType = convertTypeToString(atype[0])+ constSeperator + convertTypeToString(atype[1]);
    }


    [DefaultValue("")]
    public string XValueText
    {
        get
        {
            return ChartXData;
        }
        set
        {
            ChartXData = value;
        }
    }

    [DefaultValue("")]
    public string YValueText
    {
        get
        {
            return ChartYData;
        }
        set
        {
            ChartYData = value;
        }
    }


    private string toString(double[] vec)
    {
        return ChartMath.JoinDoubles(vec, constSeperatorChar);
    }

    private double[] toVector(string s)
    {
        return ChartMath.ParseDoubles(s, constSeperatorChar);
    }


    internal double[] XValues
    {
        get
        {
            return toVector(ChartXData);
        }
        set
        {
            ChartXData = toString(value);
        }
    }

    internal double[] YValues
    {
        get
        {
            return toVector(ChartYData);
        }
        set
        {
            ChartYData = toString(value);
        }
    }
}
