using System;
using System.Collections.Generic;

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
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public bool IsExistLayerName(string target_layer_name, int substring_num)
    {
        // Counts only the characters before the n-th hyphen, half-width or full-width; for "A-B-C"
        // with 2 the prefix is "A-B".
        int count = 0;
        int target_length = 0;
        for (int i = 0; i < target_layer_name.Length; i++)
        {
            if (target_layer_name.Substring(i, 1) == "-" || target_layer_name.Substring(i, 1) == "－")
            {
                count++;
                // When the name has fewer hyphens than asked for, the whole name is used as the
                // prefix.
                if (count == substring_num)
                {
                    break;
                }
            }

            target_length++;
        }

        // レイヤー名が存在するかを返却する
        return m_LayerNames.Contains(target_layer_name.Substring(0, target_length));
    }
}
