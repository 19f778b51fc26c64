using System;
using System.Collections.Generic;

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
        // and 2 for any other, so "A-ア" gives 3.
        int byte_count = 0;

        // 1バイトとして数える文字
        string single_byte_letters = " !#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\\]^_abcdefghijklmnopqrstuvwxyz{|}~｢｢｣､･ｦｨｨｩｪｫｬｭｮｯｰｲｳｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾄﾅﾅﾆﾇﾈﾉﾊﾌﾌﾎﾏﾏﾐﾒﾒﾓﾕﾕﾗﾗﾘﾙﾚﾛﾜﾝﾞﾟ";

        // 1文字ずつ調べる
        for (int pos = 0; pos < user_definition.Length; pos++)
        {
            // Works on single UTF-16 units, so characters outside the basic plane add 2 for each
            // half.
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

        // Returns 0 for an empty name.
        return byte_count;
    }

    /// <summary>
    /// レイヤー名のユーザー定義を文字列にて検証を行う
    /// </summary>
    /// <param name="user_definition">レイヤー名</param>
    /// <returns>true:チェックOK false：エラー</returns>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public bool CheckUserdefinitionString(string user_definition)
    {
        // An empty name passes, since the loop never runs.
        bool is_valid = true;
        string invalid_letters = " !#$%&'()*+,-./:;<=>?@[\\]^_{|}~｢｢｣､･ｦｨｨｩｪｫｬｭｮｯｰｲｳｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾄﾅﾅﾆﾇﾈﾉﾊﾌﾌﾎﾏﾏﾐﾒﾒﾓﾕﾕﾗﾗﾘﾙﾚﾛﾜﾝﾞﾟ０１２３４５６７８９ＡＢＣＤＥＦＧＨＩＪＫＬＭＮＯＰＱＲＳＴＵＶＷＸＹＺａｂｃｄｅｆｇｈｉｊｋｌｍｎｏｐｑｒｓｔｕｖｗｘｙｚ";

        // Unlike the main class, this loop does not stop at the first bad character, but the
        // outcome is the same because the flag only ever goes from true to false.
        for (int pos = 0; pos < user_definition.Length; pos++)
        {
            // 先頭が"-"の場合はエラー
            if (pos == 0 && user_definition.Substring(0, 1) == "-")
            {
                // A leading hyphen ends the check at once.
                is_valid = false;
                break;
            }

            // 使用できない文字が含まれていればエラー
            string target = user_definition.Substring(pos, 1);
            // Ordinal search, so the test matches exact code units with no culture folding;
            // half-width and full-width forms stay distinct.
            if (invalid_letters.IndexOf(target, StringComparison.Ordinal) >= 0)
            {
                is_valid = false;
            }
        }

        return is_valid;
    }
}
