/*
 * Holds layer and figure containers for an SXF drawing, a fixed list of feature names exempt from
 * line-type checks, and a result string. It also offers two independent checks on the user-defined
 * tail of a layer name: one totals an estimated byte length, the other rejects forbidden
 * characters.
 */
using System;
using System.Collections.Generic;
namespace P21Tester;

public class CSxfInfo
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
    /// コンストラクタ
    /// </summary>
    public CSxfInfo()
    {
        m_LayerIndexMap = new Dictionary<string, int>();					// レイヤー名が登録されている辞書（Key=レイヤー名、Value=数値訳したレイヤー番号）
        m_IndexLayerMap = new Dictionary<int, string>();					// レイヤー名が登録されている辞書（Key=数値訳したレイヤー番号、Value=レイヤー名）
        m_LayerNames = new List<string>();										// レイヤー名が登録されているリスト
        m_LayerOriginalNameMap = new Dictionary<string, string>();			// レイヤー名が登録されている辞書（Key=検証ツール版で丸め込まれたレイヤー名、Value=元のレイヤー名）
        m_FigureMap = new Dictionary<int, List<CFigureInfo>>();					// レイヤー情報が登録されている辞書
        m_P21FilePath = "";													// P21ファイルのパス
        m_CheckResult = "";													// チェック結果

        // タイプチェックを行わないFeature名
        m_DisableTypeCheckFeatureList = new List<string>();
        // Features named here have their line type ignored; CTestSxfInfo builds an identical list.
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
        // The indexer throws KeyNotFoundException when the name was never registered.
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
        // Adds 1 for each character found in the list below and 2 for any other, so "A-ア" gives
        // 1+1+2 = 4 while half-width "ｱ" counts 1; an empty name gives 0.
        int result = 0;

        // SJISコードの2バイト文字のチェック
        string sjis_code = " !#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\\]^_abcdefghijklmnopqrstuvwxyz{|}~｡｢｣､･ｦｧｨｩｪｫｬｭｮｯｰｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾖﾗﾘﾙﾚﾛﾜﾝﾞﾟ";

        // レイヤー名の文字数回繰り返し
        for (int i = 0; i < user_definition.Length; i++)
        {
            // SJISコードをチェック
            bool find_flag = false;
            // Each character is compared one by one against the whole list, so the cost grows with
            // name length times list length.
            for (int j = 0; j < sjis_code.Length; j++)
            {
                if (user_definition.Substring(i, 1) == sjis_code.Substring(j, 1))
                {
                    result = result + 1;
                    find_flag = true;
                    break;
                }
            }

            // SJISコードで見つからなかった場合は、2を足す
            if (!find_flag)
            {
                result = result + 2;
            }
        }

        // 処理結果を戻す
        return result;
    }

    /// <summary>
    /// レイヤー名のユーザー定義を文字列にて検証を行う
    /// </summary>
    /// <param name="user_definition">レイヤー名</param>
    /// <returns>true:チェックOK false：エラー</returns>
    public bool CheckUserdefinitionString(string user_definition)
    {
        // The list holds ASCII symbols, half-width katakana and full-width digits and Latin
        // letters, all of which are rejected; ASCII letters and digits are absent, so they pass.
        // Since '-' is in the list, a hyphen anywhere fails.
        bool return_check_flag = true;
        string check_letter = " !#$%&'()*+,-./:;<=>?@[\\]^_{|}~｡｢｣､･ｦｧｨｩｪｫｬｭｮｯｰｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾖﾗﾘﾙﾚﾛﾜﾝﾞﾟ０１２３４５６７８９ＡＢＣＤＥＦＧＨＩＪＫＬＭＮＯＰＱＲＳＴＵＶＷＸＹＺａｂｃｄｅｆｇｈｉｊｋｌｍｎｏｐｑｒｓｔｕｖｗｘｙｚ";
        // レイヤー名の文字数回繰り返し
        for (int i = 0; i < user_definition.Length; i++)
        {
            // A leading '-' fails at once; the list check below would reject it as well.
            if (i == 0 && user_definition.Substring(0, 1) == "-")
            {
                return_check_flag = false;
                break;
            }
            // チェック無効文字列が含まれるか
            for (int j = 0; j < check_letter.Length; j++)
            {
                // The break leaves only the inner loop, so later characters are still scanned, but
                // the flag never returns to true once cleared; an empty string passes.
                if (user_definition.Substring(i, 1) == check_letter.Substring(j, 1))
                {
                    return_check_flag = false;
                    break;
                }
            }
        }

        // チェックOKの場合
        return return_check_flag;
    }
}
