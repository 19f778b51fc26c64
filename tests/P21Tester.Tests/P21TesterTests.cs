using System;
using System.IO;
using System.Text;
using Xunit;
namespace P21Tester.Tests;

public class P21TesterTests
{
    // Definitions every drawing starts with: colours 1 white, 2 red, 3 yellow; line types 1 continuous,
    // 2 dashed, 3 long dashed dotted; layers 1 D-TTL, 2 D-STR, 3 D-STR-CL.
    private static readonly string[] Head =
    {
        "pre_defined_colour_feature('white')", "pre_defined_colour_feature('red')", "pre_defined_colour_feature('yellow')",
        "pre_defined_font_feature('continuous')", "pre_defined_font_feature('dashed')", "pre_defined_font_feature('long dashed dotted')",
        "layer_feature('D-TTL','1')", "layer_feature('D-STR','1')", "layer_feature('D-STR-CL','1')",
        "line_feature('1','3','1','1','0.0','0.0','420.0','0.0')",
        "line_feature('2','1','2','1','0.0','0.0','10.0','10.0')",
        "text_string_feature('1','3','1','表題','10.0','10.0','3.5','3.0','0.0','0.0','0.0','1','1')",
    };

    /// <summary>Writes a P21 drawing (SXF feature comments) with the head and the given features, checks it as 土木 PL.</summary>
    private static string Check(params string[] features)
    {
        var text = new StringBuilder("ISO-10303-21;\nHEADER;\nFILE_DESCRIPTION(('SCADEC level2 feature_mode'),'2;1');\nFILE_SCHEMA(('ASSOCIATIVE_DRAUGHTING'));\nENDSEC;\nDATA;\n");
        int n = 10;
        foreach (string feature in Head)
            text.Append("/*SXF\n#" + (n += 10) + " = " + feature + "\nSXF*/\n");
        foreach (string feature in features)
            text.Append("/*SXF\n#" + (n += 10) + " = " + feature + "\nSXF*/\n");
        text.Append("ENDSEC;\nEND-ISO-10303-21;\n");
        string path = Path.Combine(Path.GetTempPath(), "p21test_" + Guid.NewGuid().ToString("N") + ".P21");
        File.WriteAllText(path, text.ToString(), Encoding.GetEncoding("shift_jis"));
        try
        {
            var tester = new CTestP21Tester();
            Assert.True(tester.Execute(path, RulePath, "土木", "PL"));
            return tester.GetCheckResult();
        }
        finally
        {
            File.Delete(path);
        }
    }

    private static string RulePath => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "P21_RULE.csv");

    [Fact]
    public void DrawingGivesExactlyItsFindings()
    {
        string result = Check(
            "layer_feature('D-XYZ','1')",                       // 4: not in the rule
            "layer_feature('D-STR-\\X2\\92447B4B\\X0\\','1')",   // 5: D-STR-鉄筋, a valid user-defined layer
            "line_feature('2','2','1','1','0.0','0.0','10.0','10.0')",   // red on D-STR: forbidden
            "line_feature('4','2','1','1','0.0','0.0','1.0','1.0')",
            "polyline_feature('5','2','1','1','3',('0.0','5.0','9.0'),('0.0','5.0','1.0'))");
        Assert.Equal("LAYER\tD-XYZ" + Environment.NewLine + "FIGURE\tD-STR\tLINE\tred\tcontinuous", result);
    }

    [Fact]
    public void CleanDrawingGivesNone()
    {
        Assert.Equal("", Check("layer_feature('D-STR-\\X2\\92447B4B\\X0\\','1')",
            "line_feature('3','3','3','1','0.0','0.0','5.0','0.0')"));
    }

    [Theory]
    [InlineData("D-STR-ＡＢＣ", true)]     // full-width Latin in the user-defined part
    [InlineData("D-STR-ｱ", true)]         // every half-width kana, ｱ too
    [InlineData("D-STR-CL-", true)]       // empty user-defined part
    [InlineData("X-STR-A1", true)]        // no such responsibility
    [InlineData("D-MEC-A1", true)]        // object of another work kind
    [InlineData("D-STR-CL-A1", false)]    // standard layer with a user-defined suffix
    [InlineData("D－STR", false)]          // full-width hyphen is rounded
    public void LayerNameRules(string layer_name, bool is_finding)
    {
        string result = Check("layer_feature('" + layer_name + "','1')");
        Assert.Equal(is_finding ? "LAYER\t" + layer_name : "", result);
    }

    [Theory]
    [InlineData("line_feature('3','3','1','1','0','0','1','0')", "FIGURE\tD-STR-CL\tLINE\tyellow\tcontinuous")]   // line type forbidden
    [InlineData("text_string_feature('2','2','2','A','0','0','1','1','0','0','0','1','1')", "FIGURE\tD-STR\tTEXT\tred\t")]   // text: colour only
    [InlineData("text_string_feature('2','1','3','A','0','0','1','1','0','0','0','1','1')", "")]
    [InlineData("circle_feature('2','1','20','1','0','0','3')", "FIGURE\tD-STR\tCIRCLE\twhite\t20")]   // undefined line type keeps its code
    [InlineData("externally_defined_symbol_feature('2','1','1','mark','0','0','0','1')", "")]
    public void FigureRules(string feature, string expected)
    {
        Assert.Equal(expected, Check(feature));
    }

    [Fact]
    public void HalfWidthKanaCountsOneByteAndIsRefused()
    {
        Assert.Equal(4, new CSxfInfo().CheckUserdefinitionByte("ｱ｡ﾃA"));
        Assert.False(new CSxfInfo().CheckUserdefinitionString("Aｱ"));
    }

    [Fact]
    public void UnknownWorkKindHasNoRule()
    {
        Assert.False(new CTestP21Tester().Execute("none.P21", RulePath, "", "PL"));
    }
}
