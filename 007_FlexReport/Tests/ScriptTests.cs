/*
 * Evaluates expressions on a bare BraneLia and runs scripts attached to the sample report's
 * events, then checks the results through the rendered texts. The theory cases pin down operator
 * precedence. The fact tests cover built-in functions, the OnFormat, OnOpen and GlobalScripts
 * scripts, and aggregates over each group. The last test follows a script error either to Log or
 * to the ReportError event.
 */
using System;
using System.Linq;
using C1.Win.FlexReport;
using Xunit;

namespace C1.Win.FlexReport.Tests
{
    /// <summary>Expressions and the VB-like scripts of report and section events.</summary>
    public class ScriptTests
    {
        /// <summary>
        /// 2 ^ 3 ^ 2 = 64 means ^ groups from the left, as (2^3)^2. 7 \ 2 + 7 Mod 4 = 3 + 3 = 6, so
        /// integer division and Mod bind tighter than +. -2 ^ 2 = -4 means ^ binds tighter than
        /// unary minus.
        /// </summary>
        [Theory]
        [InlineData("1 + 2 * 3", 7.0)]
        [InlineData("(1 + 2) * 3", 9.0)]
        [InlineData("2 ^ 3 ^ 2", 64.0)]
        [InlineData("7 \\ 2 + 7 Mod 4", 6.0)]
        [InlineData("-2 ^ 2", -4.0)]
        public void ArithmeticFollowsVbPrecedence(string expression, double expected)
        {
            var rep = new BraneLia();
            Assert.Equal(expected, Convert.ToDouble(rep.Evaluate(expression)));
        }

        [Fact]
        public void FunctionsAndStringsEvaluate()
        {
            var rep = new BraneLia();
            Assert.Equal("b", rep.Evaluate("IIf(1 > 2, \"a\", \"b\")"));
            Assert.Equal("ABC3", rep.Evaluate("UCase(\"abc\") & Len(\"xyz\")"));
            Assert.Equal("1,234.50", rep.Evaluate("Format(1234.5, \"#,##0.00\")"));
            Assert.Equal(true, rep.Evaluate("\"abc\" < \"abd\" And Not (3 = 4)"));
            // Mid counts from 1: four characters from the 4th character of "Hello World" give "lo
            // W".
            Assert.Equal("lo W", rep.Evaluate("Mid(\"Hello World\", 4, 4)"));
            // The test expects a non-null result for the incomplete "1 + " and null for a
            // well-formed call.
            Assert.NotNull(rep.ParseExpression("1 + "));
            Assert.Null(rep.ParseExpression("Left(\"abc\", 2)"));
        }

        [Fact]
        public void SettingTheSameExpressionAfterAConstantMakesItAnExpressionAgain()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            var name = (TextField)rep.Sections.Detail.Fields["NameField"];
            // A constant is set first and then the Name expression; the render must show record
            // names, not "fixed".
            name.Text.Value = "fixed";
            name.Text.Expression = "Name";
            rep.Render();
            Assert.Contains("Cherry", TestReports.AllTexts(rep));
        }

        [Fact]
        public void SectionScriptHidesFieldsForSomeRecords()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // Price < 2 hides both fields for Banana (2.0) and Cherry (4.0), because PriceField
            // copies the visibility just set on NameField for that record.
            rep.Sections.Detail.OnFormat = "NameField.Visible = Price < 2\r\nPriceField.Visible = NameField.Visible";
            rep.Render();
            var texts = TestReports.AllTexts(rep);
            Assert.Contains("Apple", texts);
            Assert.DoesNotContain("Banana", texts);
            Assert.DoesNotContain("4.00", texts);
        }

        [Fact]
        public void GlobalScriptsDefineFunctionsAndReportEventsKeepVariables()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            rep.GlobalScripts = "Function Twice(x)\r\n  Twice = x * 2\r\nEnd Function";
            // OnOpen sets counter once, and each detail format adds one, so the field shows the
            // record's position.
            rep.OnOpen = "counter = 0";
            rep.Sections.Detail.OnFormat = "counter = counter + 1";
            rep.Sections.Detail.Fields.Add(TestReports.Text("Double", "Twice(Price) & \"/\" & counter", 5000, 0, 2000, 300));
            rep.Render();
            var texts = TestReports.AllTexts(rep);
            // Apple gives Twice(1.5) = 3 with counter 1; Cherry gives Twice(4) = 8 with counter 5.
            Assert.Contains("3/1", texts);
            Assert.Contains("8/5", texts);
        }

        [Fact]
        public void AggregatesRunOverTheGroupRecords()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            Group g = rep.Groups.Add("G", "Category", SortEnum.Ascending);
            g.SectionFooter.Visible = true;
            g.SectionFooter.Fields.Add(TestReports.Text("Stats", "Count(Name) & \" \" & Sum(Price) & \" \" & Max(Price) & \" \" & Avg(Price)", 0, 0, 6000, 300));
            rep.Sections.Footer.Visible = true;
            rep.Sections.Footer.Fields.Add(TestReports.Text("All", "\"all \" & Count(Name) & \" \" & Min(Price)", 0, 0, 6000, 300));
            rep.Render();
            var texts = TestReports.AllTexts(rep);
            // Fruit has 3 records: 1.5 + 2 + 4 = 7.5, maximum 4, average 2.5. Vegetable has 2: 0.8
            // + 1.2 = 2, maximum 1.2, average 1. The report footer covers all 5, minimum 0.8.
            Assert.Contains("3 7.5 4 2.5", texts);
            Assert.Contains("2 2 1.2 1", texts);
            Assert.Contains("all 5 0.8", texts);
        }

        [Fact]
        public void ScriptErrorIsReportedThroughTheErrorEvent()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // The script ends in a dangling operator, so it cannot run for any detail section.
            rep.Sections.Detail.OnFormat = "x = 1 / \"a\" +";
            // Ignored by default: the error only goes to the log.
            rep.Render();
            Assert.Contains(rep.Log, e => e.Message.Contains("OnFormat"));
            rep.IgnoreScriptErrors = false;
            Exception seen = null;
            // Setting Handled to true lets the render go on, so the detail texts still appear.
            rep.ReportError += (s, e) => { seen = e.Exception; e.Handled = true; };
            rep.Render();
            Assert.NotNull(seen);
            Assert.Contains("Apple", TestReports.AllTexts(rep));
        }
    }
}
