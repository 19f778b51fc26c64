/*
 * Reads the SXF feature comments of a P21 file and checks its layers and figures against a
 * CRuleInfo for one work kind. Read must come before Check: it numbers layers from 1 in definition
 * order, folding full-width ASCII to half-width, and stores figures under those numbers with
 * colour and type codes translated through the rule by their predefined names. LoadLayerObjectList
 * must also run before Check so that new layers can be matched against the work kind's drawing
 * objects. Check sets CFigureInfo's static comparison modes for each figure and joins
 * tab-separated LAYER and FIGURE findings into CheckResult.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
namespace P21Tester;

/// <summary>
/// SXF情報を管理するクラス（テスト版）
/// </summary>
public class CTestSxfInfo
{
    /// <summary>
    /// レイヤー名が登録されている辞書（Key=レイヤー名、Value=数値訳したレイヤー番号）
    /// </summary>
    private Dictionary<string, int> m_LayerIndexMap;

    /// <summary>
    /// レイヤー名が登録されている辞書（Key=数値訳したレイヤー番号、Value=レイヤー名）
    /// </summary>
    private Dictionary<int, string> m_IndexLayerMap;

    /// <summary>
    /// レイヤー名が登録されているリスト
    /// </summary>
    private List<string> m_LayerNames;

    /// <summary>
    /// レイヤー名が登録されている辞書（Key=検証ツール版で丸め込まれたレイヤー名、Value=元のレイヤー名）
    /// </summary>
    private Dictionary<string, string> m_LayerOriginalNameMap;

    /// <summary>
    /// レイヤー情報が登録されている辞書
    /// </summary>
    private Dictionary<int, List<CFigureInfo>> m_FigureMap;

    /// <summary>
    /// タイプチェックを行わないFeature名
    /// </summary>
    private List<string> m_DisableTypeCheckFeatureList;

    /// <summary>
    /// P21ファイルのパス
    /// </summary>
    private string m_P21FilePath;

    /// <summary>
    /// チェック結果
    /// </summary>
    private string m_CheckResult;

    /// <summary>
    /// レイヤーの対象リスト（港湾）
    /// </summary>
    private List<string> m_Layer_Object_List_KOWAN;

    /// <summary>
    /// レイヤーの対象リスト（土木）
    /// </summary>
    private List<string> m_Layer_Object_List_DOBOKU;

    /// <summary>
    /// レイヤーの対象リスト（機械）
    /// </summary>
    private List<string> m_Layer_Object_List_KIKAI;

    /// <summary>
    /// レイヤーの対象リスト（電通）
    /// </summary>
    private List<string> m_Layer_Object_List_DENTU;

    /// <summary>
    /// レイヤーの要素リスト（港湾）
    /// </summary>
    private List<string> m_Layer_Element_List_KOWAN;

    /// <summary>
    /// レイヤーの要素リスト（土木）
    /// </summary>
    private List<string> m_Layer_Element_List_DOBOKU;

    /// <summary>
    /// レイヤーの要素リスト（機械）
    /// </summary>
    private List<string> m_Layer_Element_List_KIKAI;

    /// <summary>
    /// レイヤーの要素リスト（電通）
    /// </summary>
    private List<string> m_Layer_Element_List_DENTU;


    /// <summary>
    /// コンストラクタ
    /// </summary>
    public CTestSxfInfo()
    {
        m_LayerIndexMap = new Dictionary<string, int>();
        m_IndexLayerMap = new Dictionary<int, string>();
        m_LayerNames = new List<string>();
        m_LayerOriginalNameMap = new Dictionary<string, string>();
        m_FigureMap = new Dictionary<int, List<CFigureInfo>>();
        m_P21FilePath = "";
        m_CheckResult = "";

        // タイプチェックを行わないFeature名
        m_DisableTypeCheckFeatureList = new List<string>();
        m_DisableTypeCheckFeatureList.Add("TEXT");
        m_DisableTypeCheckFeatureList.Add("POINT_MARKER");
        m_DisableTypeCheckFeatureList.Add("FILL_AREA_STYLE_HATCHING");
        m_DisableTypeCheckFeatureList.Add("EXTERNALLY_DEFINED_HATCH");
        m_DisableTypeCheckFeatureList.Add("FILL_AREA_STYLE_COLOUR");
        m_DisableTypeCheckFeatureList.Add("FILL_AREA_STYLE_TILES");
    }


    /// <summary>
    /// 丸め込まれたレイヤー名から元のレイヤー名を取得する
    /// </summary>
    /// <returns>元のレイヤー名</returns>
    public String GetOriginalLayerName(string layer_name)
    {
        return m_LayerOriginalNameMap[layer_name];
    }

    /// <summary>
    /// 処理結果を取得する
    /// </summary>
    /// <returns>処理結果</returns>
    public String CheckResult
    {
        get { return m_CheckResult; }
    }

    /// <summary>
    /// レイヤー名のユーザー定義を文字数にて検証を行う
    /// </summary>
    /// <param name="user_definition">レイヤー名</param>
    /// <returns>バイト数</returns>
    public int CheckUserdefinitionByte(string user_definition)
    {
        // Returns a byte length using the same rule as the main class: 1 for each listed character
        // and 2 for any other, so "A-ア" gives 4.
        int byte_count = 0;

        // 1バイトとして数える文字
        string single_byte_letters = " !#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\\]^_abcdefghijklmnopqrstuvwxyz{|}~｡｢｣､･ｦｧｨｩｪｫｬｭｮｯｰｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾖﾗﾘﾙﾚﾛﾜﾝﾞﾟ";

        // 1文字ずつ調べる
        for (int pos = 0; pos < user_definition.Length; pos++)
        {
            // Characters are taken one UTF-16 unit at a time, so a surrogate pair counts as two
            // unlisted units, 4 in all.
            string target = user_definition.Substring(pos, 1);
            bool is_single = false;
            for (int k = 0; k < single_byte_letters.Length; k++)
            {
                if (target == single_byte_letters.Substring(k, 1))
                {
                    is_single = true;
                    break;
                }
            }

            // 1バイト文字は1、それ以外は2を加算
            byte_count += is_single ? 1 : 2;
        }

        return byte_count;
    }

    /// <summary>
    /// レイヤー名のユーザー定義を文字列にて検証を行う
    /// </summary>
    /// <param name="user_definition">レイヤー名</param>
    /// <returns>true:チェックOK false：エラー</returns>
    public bool CheckUserdefinitionString(string user_definition)
    {
        // The scan continues after a forbidden character, but the flag stays false, giving the
        // same result as the CSxfInfo version; a hyphen anywhere fails because '-' is listed.
        bool is_valid = true;
        string invalid_letters = " !#$%&'()*+,-./:;<=>?@[\\]^_{|}~｡｢｣､･ｦｧｨｩｪｫｬｭｮｯｰｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾖﾗﾘﾙﾚﾛﾜﾝﾞﾟ０１２３４５６７８９ＡＢＣＤＥＦＧＨＩＪＫＬＭＮＯＰＱＲＳＴＵＶＷＸＹＺａｂｃｄｅｆｇｈｉｊｋｌｍｎｏｐｑｒｓｔｕｖｗｘｙｚ";

        // An empty name never enters the loop and returns true; IsValidUserdefinition rejects
        // empty names separately.
        for (int pos = 0; pos < user_definition.Length; pos++)
        {
            // 先頭が"-"の場合はエラー
            if (pos == 0 && user_definition.Substring(0, 1) == "-")
            {
                is_valid = false;
                break;
            }

            // 使用できない文字が含まれていればエラー
            string target = user_definition.Substring(pos, 1);
            if (invalid_letters.IndexOf(target, StringComparison.Ordinal) >= 0)
            {
                is_valid = false;
            }
        }

        return is_valid;
    }

    /// <summary>
    /// ユーザー定義のバイト数の上限（SXFのレイヤー名の長さ）
    /// </summary>
    private const int USERDEFINITION_MAX_BYTE = 256;

    /// <summary>
    /// チェック結果の種類（ルールにないレイヤー）
    /// </summary>
    public const string RESULT_LAYER = "LAYER";

    /// <summary>
    /// チェック結果の種類（レイヤーに許されない線色・種線の図形）
    /// </summary>
    public const string RESULT_FIGURE = "FIGURE";

    /// <summary>
    /// P21ファイル（SXFレベル2のフィーチャコメント）を読み込み、レイヤーと図形を登録する
    /// </summary>
    /// <param name="p21_path">P21ファイルのパス</param>
    /// <param name="rule">線色名・種線名をコードに変えるルール</param>
    public void Read(string p21_path, CRuleInfo rule)
    {
        m_P21FilePath = p21_path;
        // Colour and font definitions are numbered by position, so the n-th definition is code n;
        // user-defined entries add "" to keep the later positions aligned.
        List<string> color_names = new List<string>();      // 線色の定義順の名前（ユーザー定義は""）
        List<string> type_names = new List<string>();       // 種線の定義順の名前（ユーザー定義は""）
        // The whole file is read into memory as Shift_JIS.
        string text = File.ReadAllText(p21_path, Encoding.GetEncoding("shift_jis"));

        // "/*SXF"～"SXF*/"のフィーチャコメントを1つずつ読む（例：#10 = line_feature('1','2','1','1','0.0','0.0','10.0','0.0')）
        for (int start = text.IndexOf("/*SXF", StringComparison.Ordinal); start >= 0; start = text.IndexOf("/*SXF", start, StringComparison.Ordinal))
        {
            // An opening marker with no closing marker after it ends the scan.
            int end = text.IndexOf("SXF*/", start, StringComparison.Ordinal);
            if (end < 0)
            {
                break;
            }
            string body = text.Substring(start + 5, end - start - 5);
            start = end + 5;
            int open = body.IndexOf('(');
            int close = body.LastIndexOf(')');
            // Bodies without an '=' followed by '(' and a later ')' are skipped; an open of -1 is
            // caught by the comparison with the '=' position.
            if (body.IndexOf('=') < 0 || open < body.IndexOf('=') || close < open)
            {
                continue;
            }
            // The text between '=' and '(' is trimmed and upper-cased, so "#10 = line_feature("
            // gives "LINE_FEATURE".
            string feature = body.Substring(body.IndexOf('=') + 1, open - body.IndexOf('=') - 1).Trim().ToUpperInvariant();
            // The arguments run from the first '(' to the last ')', so nested point lists stay
            // inside.
            List<string> args = SplitArgs(body.Substring(open + 1, close - open - 1));

            switch (feature)
            {
                // Colour and font definitions must come before the figures that cite them, because
                // figure codes are resolved against the lists built so far.
                case "LAYER_FEATURE":
                    AddLayer(args[0]);
                    break;
                case "PRE_DEFINED_COLOUR_FEATURE":
                    color_names.Add(args[0]);
                    break;
                case "USER_DEFINED_COLOUR_FEATURE":
                    color_names.Add("");
                    break;
                case "PRE_DEFINED_FONT_FEATURE":
                    type_names.Add(args[0]);
                    break;
                case "USER_DEFINED_FONT_FEATURE":
                    type_names.Add("");
                    break;
                case "DRAWING_SHEET_FEATURE":
                // These features carry no figure to check and are ignored.
                case "DRAWING_ATTRIBUTE_FEATURE":
                case "SFIG_ORG_FEATURE":
                case "SFIG_LOCATE_FEATURE":
                case "COMPOSITE_CURVE_ORG_FEATURE":
                    break;
                default:
                    // Other names lose "_FEATURE" and "_STRING", so "TEXT_STRING_FEATURE" becomes
                    // "TEXT"; AddFigure drops those that lack a numeric layer and colour.
                    AddFigure(feature.Replace("_FEATURE", "").Replace("_STRING", ""), args, color_names, type_names, rule);
                    break;
            }
        }
    }

    /// <summary>
    /// レイヤーを登録する（レイヤー番号は定義順に1から）
    /// </summary>
    /// <param name="original_name">元のレイヤー名</param>
    private void AddLayer(string original_name)
    {
        // Numbers are counted over every definition, duplicates included, so they stay aligned
        // with the layer numbers that figures cite.
        int index = m_IndexLayerMap.Count + 1;
        // 全角の英数字・記号（"－"など）を半角に丸め込む
        StringBuilder rounded = new StringBuilder();
        foreach (char letter in original_name.Trim())
        {
            // Characters from '！' to '～' shift down to '!'..'~', one for one, so "Ｓ－ＳＴＲ" becomes
            // "S-STR" and indexes in the folded and original names still match.
            rounded.Append((letter >= '！' && letter <= '～') ? (char)(letter - '！' + '!') : letter);
        }
        string layer_name = rounded.ToString();

        m_IndexLayerMap.Add(index, layer_name);
        // A folded name seen before still takes a number, but it keeps the first original spelling
        // and appears only once in the name list.
        if (!m_LayerIndexMap.ContainsKey(layer_name))
        {
            m_LayerIndexMap.Add(layer_name, index);
            m_LayerNames.Add(layer_name);
            m_LayerOriginalNameMap.Add(layer_name, original_name.Trim());
        }
    }

    /// <summary>
    /// 図形を登録する。引数は「レイヤー,線色,種線,線幅,座標…」、文字は「レイヤー,線色,フォント,文字列,X,Y…」、
    /// 点マーカーは「レイヤー,線色,X,Y…」、図式外定義シンボルは「レイヤー,線色フラグ,線色,名前,X,Y…」。
    /// 線色とレイヤーを持たないフィーチャ（幅、文字フォント、用紙、複合図形定義など）は登録しない
    /// </summary>
    private void AddFigure(string feature_name, List<string> args, List<string> color_names, List<string> type_names, CRuleInfo rule)
    {
        bool is_symbol = (feature_name == "EXTERNALLY_DEFINED_SYMBOL");
        int layer, color, type = 0;
        // Symbols carry a colour flag before the colour, so their colour sits at index 2. Fewer
        // than three arguments, or a non-numeric layer or colour, means the feature is not stored.
        if (args.Count < 3 || !Int32.TryParse(args[0], out layer) || !Int32.TryParse(args[is_symbol ? 2 : 1], out color))
        {
            return;
        }

        CFigureInfo figure = new CFigureInfo();
        figure.FeatureName = feature_name;
        // 定義された既定義線色・既定義種線はルールのコードに変える（未定義・ユーザー定義はファイルのコードのまま）
        figure.Color = (color >= 1 && color <= color_names.Count) ? rule.GetColorCode(color_names[color - 1], color) : color;
        // Index of the X coordinate: 4 for lines, text and symbols, 2 for point markers and the
        // other type-exempt features.
        int xy = 4;
        if (feature_name == "TEXT" || is_symbol)
        {
            figure.Str = args.Count > 3 ? args[3] : "";
            // Text keeps type 0; symbols take the rule code for "continuous", or 1 if the rule
            // lacks it, which CFigureInfo's symbol comparison requires.
            figure.Type = is_symbol ? rule.GetTypeCode("continuous", CFigureInfo.SOLID_LINE_CODE) : 0;
        }
        else if (feature_name == "POINT_MARKER" || m_DisableTypeCheckFeatureList.Contains(feature_name))
        {
            // TEXT is in the exempt list, but the branch above has already handled it.
            xy = 2;
        }
        else if (Int32.TryParse(args[2], out type))
        {
            // A non-numeric type leaves Type at 0 and IsLineType false.
            figure.Type = (type >= 1 && type <= type_names.Count) ? rule.GetTypeCode(type_names[type - 1], type) : type;
            figure.IsLineType = true;
        }

        // 座標：点列（(x…),(y…)）があれば最初と最後の点、なければX,Yの次が線分の終点（線分以外は始点と同じ）
        List<string> lists = args.FindAll(arg => arg.StartsWith("("));
        // SplitArgs keeps each parenthesised list as one argument, so the first two such arguments
        // are the X and Y lists, and only their first and last points are kept.
        if (lists.Count >= 2)
        {
            string[] xs = lists[0].Trim('(', ')').Split(',');
            string[] ys = lists[1].Trim('(', ')').Split(',');
            figure.StartX = ToDouble(xs[0]);
            figure.StartY = ToDouble(ys[0]);
            figure.EndX = ToDouble(xs[xs.Length - 1]);
            figure.EndY = ToDouble(ys[ys.Length - 1]);
        }
        else
        {
            // Missing coordinates become 0. For
            // line_feature('1','2','1','1','0.0','0.0','10.0','0.0') this gives a start of (0,0)
            // and, below, an end of (10,0).
            figure.StartX = ToDouble(args.Count > xy ? args[xy] : "");
            figure.StartY = ToDouble(args.Count > xy + 1 ? args[xy + 1] : "");
            // Only LINE with at least eight arguments gets a separate end point; other figures end
            // where they start.
            figure.EndX = (feature_name == "LINE" && args.Count > 7) ? ToDouble(args[6]) : figure.StartX;
            figure.EndY = (feature_name == "LINE" && args.Count > 7) ? ToDouble(args[7]) : figure.StartY;
        }

        // Figures are grouped by the file's layer number, not by name; Check resolves names
        // through m_IndexLayerMap.
        if (!m_FigureMap.ContainsKey(layer))
        {
            m_FigureMap.Add(layer, new List<CFigureInfo>());
        }
        m_FigureMap[layer].Add(figure);
    }

    /// <summary>
    /// 数値に変える（数値でなければ0）
    /// </summary>
    private static double ToDouble(string value)
    {
        double result;
        // The return value is ignored, so a failed parse leaves 0; invariant culture makes '.' the
        // decimal separator.
        Double.TryParse(value.Trim(), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out result);
        return result;
    }

    /// <summary>
    /// フィーチャの引数を分ける。'…'は引用符を外し（''は'、\X2\…\X0\はUTF-16の16進）、(…)の並びはそのまま1つの引数にする
    /// </summary>
    private static List<string> SplitArgs(string text)
    {
        List<string> args = new List<string>();
        StringBuilder arg = new StringBuilder();
        bool in_quote = false;
        // Depth counts parentheses outside quotes only, so commas inside quoted text or nested
        // lists don't split arguments.
        int depth = 0;
        for (int i = 0; i < text.Length; i++)
        {
            char letter = text[i];
            // Inside quotes a doubled quote is one literal quote: "'a''b', (1, 2)" yields "a'b"
            // and "(1,2)".
            if (in_quote && letter == '\'' && i + 1 < text.Length && text[i + 1] == '\'')
            {
                arg.Append(letter);
                i++;
            }
            else if (letter == '\'')
            {
                // The quote marks themselves are never kept.
                in_quote = !in_quote;
            }
            else if (!in_quote && letter == ',' && depth == 0)
            {
                args.Add(arg.ToString().Trim());
                arg.Length = 0;
            }
            else if (in_quote || !Char.IsWhiteSpace(letter))
            {
                // Whitespace outside quotes is discarded, which is why list arguments come out
                // without spaces.
                depth += in_quote ? 0 : (letter == '(' ? 1 : (letter == ')' ? -1 : 0));
                arg.Append(letter);
            }
        }
        // The last argument is always added, so empty text gives one empty argument.
        args.Add(arg.ToString().Trim());

        for (int i = 0; i < args.Count; i++)
        {
            args[i] = Regex.Replace(args[i], @"\\X2\\([0-9A-Fa-f]*)\\X0\\", match =>
            {
                StringBuilder decoded = new StringBuilder();
                // Each group of four hex digits becomes one UTF-16 code unit; a leftover of one to
                // three digits is dropped.
                for (int j = 0; j + 4 <= match.Groups[1].Value.Length; j += 4)
                {
                    decoded.Append((char)Convert.ToInt32(match.Groups[1].Value.Substring(j, 4), 16));
                }
                return decoded.ToString();
            });
        }
        return args;
    }

    /// <summary>
    /// 工種ごとのレイヤーの対象リスト（図面オブジェクト）をルールファイルから読み込む
    /// </summary>
    /// <param name="rule_path">ルールファイルのパス</param>
    public void LoadLayerObjectList(string rule_path)
    {
        m_Layer_Object_List_KOWAN = new List<string>();
        m_Layer_Object_List_DOBOKU = new List<string>();
        m_Layer_Object_List_KIKAI = new List<string>();
        m_Layer_Object_List_DENTU = new List<string>();
        foreach (string[] row in CRuleInfo.ReadCsv(rule_path))
        {
            List<string> list = GetLayerObjectList(row[0]);
            // Rows for any of the four work kinds contribute the part of the third column before
            // its first '-', so a 土木 row for "STR-LINE" adds "STR". Drawing kind is not consulted,
            // and COLOR/TYPE rows map to null and are skipped.
            if (list != null && row.Length > 2 && !list.Contains(row[2].Split('-')[0]))
            {
                list.Add(row[2].Split('-')[0]);
            }
        }
    }

    /// <summary>
    /// 工種のレイヤーの対象リストを取得する
    /// </summary>
    /// <param name="work_kind">工種</param>
    /// <returns>対象リスト（工種が違う場合はnull）</returns>
    private List<string> GetLayerObjectList(string work_kind)
    {
        switch (work_kind)
        {
            case "港湾":
                return m_Layer_Object_List_KOWAN;
            case "土木":
                return m_Layer_Object_List_DOBOKU;
            case "機械":
                return m_Layer_Object_List_KIKAI;
            case "電通":
                return m_Layer_Object_List_DENTU;
            default:
                return null;
        }
    }

    /// <summary>
    /// ユーザー定義が正しいかを検証する（空でなく、使えない文字がなく、バイト数が上限以内）
    /// </summary>
    private bool IsValidUserdefinition(string user_definition)
    {
        // Short-circuit order means the byte count runs only for names that passed the character
        // check.
        return user_definition != "" && CheckUserdefinitionString(user_definition) && CheckUserdefinitionByte(user_definition) <= USERDEFINITION_MAX_BYTE;
    }

    /// <summary>
    /// 読み込んだレイヤーと図形をルールでチェックし、チェック結果（1行1件、タブ区切り）を作る
    /// 「LAYER	元のレイヤー名」：ルールになく、正しいユーザー定義でもないレイヤー
    /// 「FIGURE	元のレイヤー名	Feature名	線色名	種線名」：レイヤーに許されない線色・種線の図形（種線を見ない図形の種線名は空）
    /// </summary>
    /// <param name="rule">ルール</param>
    /// <param name="work_kind">工種</param>
    public void Check(CRuleInfo rule, string work_kind)
    {
        List<string> results = new List<string>();
        // Null when the work kind is not one of the four, or when LoadLayerObjectList hasn't run;
        // then only rule layers pass.
        List<string> objects = GetLayerObjectList(work_kind);

        foreach (string layer_name in m_LayerNames)
        {
            string original_name = m_LayerOriginalNameMap[layer_name];
            string[] parts = layer_name.Split('-');
            // 責任主体-図面オブジェクト-作図要素 がルールにあれば、その後ろがユーザー定義
            int prefix_length = -1;
            // For "D-STR-LINE-ABC", the prefix up to the third hyphen, "D-STR-LINE", is a rule
            // layer, so prefix_length is 10 and "ABC" is the user definition.
            if (rule.IsExistLayerName(layer_name, 3))
            {
                prefix_length = CRuleInfo.GetPrefixLength(layer_name, 3);
            }
            // 工種の図面オブジェクトの後ろに作図要素をユーザー定義した新規レイヤー
            else if (parts.Length > 2 && parts[0].Length == 1 && CRuleInfo.RESPONSIBILITY.Contains(parts[0]) && objects != null && objects.Contains(parts[1]))
            {
                // For "D-STR-NEW" with "STR" among the work kind's objects, prefix_length is 5 and
                // "NEW" is checked as a user-defined element.
                prefix_length = CRuleInfo.GetPrefixLength(layer_name, 2);
            }

            // A prefix_length equal to the name length is an exact rule layer. Otherwise the tail
            // after the hyphen comes from the original spelling, whose indexes match; a trailing
            // hyphen leaves an empty tail, which fails.
            if (prefix_length < 0 || (prefix_length < layer_name.Length && !IsValidUserdefinition(original_name.Substring(prefix_length + 1))))
            {
                results.Add(RESULT_LAYER + "\t" + original_name);
            }
        }

        foreach (KeyValuePair<int, List<CFigureInfo>> pair in m_FigureMap)
        {
            string layer_name;
            List<CFigureInfo> rule_figures = null;
            if (m_IndexLayerMap.TryGetValue(pair.Key, out layer_name))
            {
                // Allowed figures are looked up by the first three hyphen-separated parts; a name
                // with fewer parts is looked up whole and usually finds nothing.
                rule_figures = rule.GetFigures(layer_name.Substring(0, CRuleInfo.GetPrefixLength(layer_name, 3)));
            }
            // ルールにないレイヤー（新規レイヤー）の線色・種線は問わない
            if (rule_figures == null)
            {
                continue;
            }

            foreach (CFigureInfo figure in pair.Value)
            {
                bool disable_type = m_DisableTypeCheckFeatureList.Contains(figure.FeatureName);
                // CFigureInfo reads these static flags during Equals, so they are set for each
                // figure before its comparisons and stay set after Check; Any mode lets the Any
                // colour code on either side match.
                CFigureInfo.SetCompareAnyMode(true);
                CFigureInfo.SetCompareDisableTypeMode(disable_type);
                CFigureInfo.SetIsExternallyDefinedSymbol(figure.FeatureName == "EXTERNALLY_DEFINED_SYMBOL");
                // Equals compares this figure as the left side with each allowed rule figure as
                // the right side; one match is enough.
                if (rule_figures.Exists(rule_figure => figure.Equals(rule_figure)))
                {
                    continue;
                }
                // Type-exempt features leave the type name blank, and identical lines are written
                // only once.
                string result = RESULT_FIGURE + "\t" + GetOriginalLayerName(layer_name) + "\t" + figure.FeatureName + "\t" + rule.GetColorName(figure.Color) + "\t" + (disable_type ? "" : rule.GetTypeName(figure.Type));
                if (!results.Contains(result))
                {
                    results.Add(result);
                }
            }
        }

        // An empty list gives an empty result string.
        m_CheckResult = String.Join(Environment.NewLine, results.ToArray());
    }
}
