/*
 * Loads a Shift_JIS CSV rule file that maps colour and line-type names to codes and lists, for
 * each work kind and drawing kind, which colour/type pairs a layer may carry. Load must run before
 * the other instance members, since it creates every collection they read. It keeps layer rows for
 * the given work kind whose drawing kind matches or is "*", then expands each layer key into four
 * names, one per responsibility letter, all sharing one figure list. Lookups then say whether a
 * layer prefix is known and which figures a layer allows, and convert between names and codes with
 * fallbacks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
namespace P21Tester;

/// <summary>
/// ルール情報を管理するクラス
/// </summary>
public class CRuleInfo
{
    /// <summary>
    /// レイヤー名情報（リスト）
    /// </summary>
    private List<String> m_LayerNames;

    /// <summary>
    /// 図形情報（辞書）
    /// </summary>
    private SortedDictionary<String, List<CFigureInfo>> m_FigureMap;

    /// <summary>
    /// 図形情報（辞書）
    /// </summary>
    private SortedDictionary<String, List<CFigureInfo>> m_FigureExpandMap;

    /// <summary>
    /// 線色名⇔線色コード（辞書）
    /// </summary>
    private Dictionary<String, Int32> m_ColorNameCodeMap;

    /// <summary>
    /// 種線名⇔種線コード（辞書）
    /// </summary>
    private Dictionary<String, Int32> m_TypeNameCodeMap;

    /// <summary>
    /// 線色名⇔線色コード（辞書）
    /// </summary>
    private Dictionary<Int32, String> m_ColorCodeNameMap;

    /// <summary>
    /// 種線コード⇔種線名（辞書）
    /// </summary>
    private Dictionary<Int32, String> m_TypeCodeNameMap;

    /// <summary>
    /// 指定した接頭語を含んだレイヤー名が明細書に存在するかどうかを判断する
    /// </summary>
    /// <param name="target_layer_name">レイヤー名</param>
    /// <param name="substring_num">接頭語が存在するか判断する区切り数</param>
    /// <returns>true:存在する false:存在しない</returns>
    public bool IsExistLayerName(string target_layer_name, int substring_num)
    {
        // レイヤー名が存在するかを返却する
        return m_LayerNames.Contains(target_layer_name.Substring(0, GetPrefixLength(target_layer_name, substring_num)));
    }

    /// <summary>
    /// 接頭語（substring_num番目の区切り"-"の前まで）の長さを取得する
    /// </summary>
    /// <param name="target_layer_name">レイヤー名</param>
    /// <param name="substring_num">区切り数</param>
    /// <returns>接頭語の長さ</returns>
    public static int GetPrefixLength(string target_layer_name, int substring_num)
    {
        // Counts the characters before the substring_num-th hyphen, ASCII '-' or full-width '－'.
        // For "S-STR-LINE-X" with 3, hyphens sit at indexes 1, 5 and 10, so the loop breaks at
        // index 10 and returns 10, giving "S-STR-LINE". With fewer hyphens, or a count of zero or
        // less, the whole length is returned.
        int count = 0;
        int target_length = 0;
        for (int i = 0; i < target_layer_name.Length; i++)
        {
            if (target_layer_name.Substring(i, 1) == "-" || target_layer_name.Substring(i, 1) == "－")
            {
                count++;
                if (count == substring_num)
                {
                    break;
                }
            }

            target_length++;
        }

        return target_length;
    }

    /// <summary>
    /// 責任主体（レイヤー名の先頭1文字：測量、設計、施工、維持管理）
    /// </summary>
    public const string RESPONSIBILITY = "SDCM";

    /// <summary>
    /// ルールファイル（Shift_JISのCSV）を読み込む。"//"で始まる行と空行は読み飛ばす
    /// </summary>
    /// <param name="rule_path">ルールファイルのパス</param>
    /// <returns>列に分けた行</returns>
    public static List<string[]> ReadCsv(string rule_path)
    {
        List<string[]> rows = new List<string[]>();
        foreach (string line in File.ReadAllLines(rule_path, Encoding.GetEncoding("shift_jis")))
        {
            // Comment lines and blank lines are dropped; every other line is split on each comma
            // with no quoting, so names in the file can't contain commas.
            if (line.StartsWith("//") || line.Trim() == "")
            {
                continue;
            }
            rows.Add(line.Split(','));
        }
        return rows;
    }

    /// <summary>
    /// 工種と図面種類のルールを読み込む
    /// 行の形式：「COLOR,線色名,線色コード」「TYPE,種線名,種線コード」（先に書く）、
    /// 「工種,図面種類（*は全図面種類）,責任主体を除いたレイヤー名,線色名,種線名」（レイヤーに許す線色・種線の組ごとに1行）
    /// </summary>
    /// <param name="rule_path">ルールファイルのパス</param>
    /// <param name="work_kind">工種（土木、港湾、機械、電通）</param>
    /// <param name="drawing_kind">図面種類（2文字）</param>
    /// <returns>true:ルールあり false:図面種類のルールなし</returns>
    public bool Load(string rule_path, string work_kind, string drawing_kind)
    {
        // Every collection is recreated here, so a second Load discards the previous rule rather
        // than merging into it.
        m_LayerNames = new List<String>();
        m_FigureMap = new SortedDictionary<String, List<CFigureInfo>>();
        m_FigureExpandMap = new SortedDictionary<String, List<CFigureInfo>>();
        m_ColorNameCodeMap = new Dictionary<String, Int32>();
        m_TypeNameCodeMap = new Dictionary<String, Int32>();
        m_ColorCodeNameMap = new Dictionary<Int32, String>();
        m_TypeCodeNameMap = new Dictionary<Int32, String>();

        foreach (string[] row in ReadCsv(rule_path))
        {
            // A later COLOR or TYPE row with the same name or code overwrites the earlier entry in
            // that direction.
            if (row[0] == "COLOR")
            {
                m_ColorNameCodeMap[row[1]] = Int32.Parse(row[2]);
                m_ColorCodeNameMap[Int32.Parse(row[2])] = row[1];
            }
            else if (row[0] == "TYPE")
            {
                m_TypeNameCodeMap[row[1]] = Int32.Parse(row[2]);
                m_TypeCodeNameMap[Int32.Parse(row[2])] = row[1];
            }
            else if (row[0] == work_kind && (row[1] == drawing_kind || row[1] == "*"))
            {
                CFigureInfo figure = new CFigureInfo();
                // The name lookups use the indexer, so a layer row citing a colour or type not
                // defined by an earlier COLOR/TYPE row throws KeyNotFoundException, and a row with
                // fewer than five fields throws too; definitions must come first in the file.
                figure.Color = m_ColorNameCodeMap[row[3]];
                figure.Type = m_TypeNameCodeMap[row[4]];
                // Several rows for one layer accumulate as alternative colour/type pairs in the
                // same list.
                if (!m_FigureMap.ContainsKey(row[2]))
                {
                    m_FigureMap.Add(row[2], new List<CFigureInfo>());
                }
                m_FigureMap[row[2]].Add(figure);
            }
        }

        // 責任主体を付けたレイヤー名に展開する（例：STR-LINE → S-STR-LINE、D-STR-LINE、C-STR-LINE、M-STR-LINE）
        foreach (KeyValuePair<String, List<CFigureInfo>> pair in m_FigureMap)
        {
            // The four keys built from one rule layer point at the same list object, so the four
            // expanded layers share their allowed figures.
            foreach (char responsibility in RESPONSIBILITY)
            {
                m_LayerNames.Add(responsibility + "-" + pair.Key);
                m_FigureExpandMap.Add(responsibility + "-" + pair.Key, pair.Value);
            }
        }
        // False means no layer row matched the work kind and drawing kind, even if COLOR/TYPE rows
        // were read.
        return m_LayerNames.Count > 0;
    }

    /// <summary>
    /// レイヤーに許す図形情報（線色・種線）を取得する
    /// </summary>
    /// <param name="layer_name">責任主体付きのレイヤー名</param>
    /// <returns>図形情報（ルールにないレイヤーはnull）</returns>
    public List<CFigureInfo> GetFigures(string layer_name)
    {
        List<CFigureInfo> figures = null;
        // TryGetValue leaves figures null for names missing from the expanded map, such as
        // "STR-LINE" without a responsibility letter.
        m_FigureExpandMap.TryGetValue(layer_name, out figures);
        return figures;
    }

    /// <summary>
    /// 線色名から線色コードを取得する
    /// </summary>
    /// <param name="color_name">線色名</param>
    /// <param name="default_code">ルールにない線色名の場合のコード</param>
    /// <returns>線色コード</returns>
    public int GetColorCode(string color_name, int default_code)
    {
        int code;
        // The caller's fallback lets a file code pass through unchanged when its name has no rule
        // entry.
        return m_ColorNameCodeMap.TryGetValue(color_name, out code) ? code : default_code;
    }

    /// <summary>
    /// 種線名から種線コードを取得する
    /// </summary>
    /// <param name="type_name">種線名</param>
    /// <param name="default_code">ルールにない種線名の場合のコード</param>
    /// <returns>種線コード</returns>
    public int GetTypeCode(string type_name, int default_code)
    {
        int code;
        return m_TypeNameCodeMap.TryGetValue(type_name, out code) ? code : default_code;
    }

    /// <summary>
    /// 線色コードから線色名を取得する（ルールにないコードは数字のまま）
    /// </summary>
    /// <param name="color_code">線色コード</param>
    /// <returns>線色名</returns>
    public string GetColorName(int color_code)
    {
        string name;
        // Unknown codes come back as their decimal text, so every result line gets a label.
        return m_ColorCodeNameMap.TryGetValue(color_code, out name) ? name : color_code.ToString();
    }

    /// <summary>
    /// 種線コードから種線名を取得する（ルールにないコードは数字のまま）
    /// </summary>
    /// <param name="type_code">種線コード</param>
    /// <returns>種線名</returns>
    public string GetTypeName(int type_code)
    {
        string name;
        return m_TypeCodeNameMap.TryGetValue(type_code, out name) ? name : type_code.ToString();
    }
}
