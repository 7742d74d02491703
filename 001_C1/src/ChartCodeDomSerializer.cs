/*
 * Serializes chart controls in the designer by running the serializer registered for Control and
 * adjusting its output. Deserialize passes straight through to that serializer. For a baseChart
 * value, Serialize turns a lone statement or expression into a one-item statement collection.
 * Other values, and other kinds of result, pass through unchanged.
 */
using System;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.CodeDom;
using C1.Win.C1ChartBase;

internal class ChartDesignerMarkerAttribute : Attribute
{
}
internal class ChartCodeDomSerializer : CodeDomSerializer
{
	public override object Deserialize(IDesignerSerializationManager manager, object codeObject)
	{
		return this.GetControlSerializer(manager).Deserialize(manager, codeObject);
	}
	private CodeDomSerializer GetControlSerializer(IDesignerSerializationManager manager)
	{
		return (CodeDomSerializer)manager.GetSerializer(typeof(Control), typeof(CodeDomSerializer));
	}
	public override object Serialize(IDesignerSerializationManager manager, object value)
	{
		baseChart chart = null;
		if (value is baseChart)
		{
			chart = (baseChart)value;
		}
		// For example, if the control serializer returns a CodeExpression e for a chart, the
		// result is a collection holding one CodeExpressionStatement that wraps e.
		object obj = this.GetControlSerializer(manager).Serialize(manager, value);
		if (chart != null)
		{
			CodeStatementCollection codeStatementCollection = null;
			if (obj is CodeStatementCollection)
			{
				codeStatementCollection = (CodeStatementCollection)obj;
			}
			if (codeStatementCollection == null)
			{
				if (obj is CodeExpression || obj is CodeStatement)
				{
					codeStatementCollection = new CodeStatementCollection();
					CodeStatement codeStatement = null;
					if (obj is CodeStatement)
					{
						codeStatement = (CodeStatement)obj;
					}
					if (codeStatement == null)
					{
						codeStatement = new CodeExpressionStatement((CodeExpression)obj);
					}
					codeStatementCollection.Add(codeStatement);
					obj = codeStatementCollection;
				}
			}
		}
		return obj;
	}
}
