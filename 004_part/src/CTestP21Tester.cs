using System;
namespace P21Tester;

/// <summary>
/// P21カスタムルールチェックツールクラス（テスト版）
/// </summary>
public class CTestP21Tester
{
    /// <summary>
    /// SXF情報
    /// </summary>
    private CTestSxfInfo m_SxfInfo;

    /// <summary>
    /// コンストラクタ
    /// </summary>
    public CTestP21Tester()
    {
        // Uses the test variant of the info class, which keeps the same result and name check
        // members.
        m_SxfInfo = new CTestSxfInfo();
    }

    /// <summary>
    /// 処理結果を取得する
    /// </summary>
    /// <returns>処理結果</returns>
    public String GetCheckResult()
    {
        // Stays empty until something sets the result inside the test info object.
        return m_SxfInfo.CheckResult;
    }

    /// <summary>
    /// P21ファイルを工種と図面種類のルールでチェックする（結果はGetCheckResultで取得する）
    /// </summary>
    /// <param name="p21_path">P21ファイルのパス</param>
    /// <param name="rule_path">ルールファイルのパス</param>
    /// <param name="work_kind">工種（土木、港湾、機械、電通）</param>
    /// <param name="drawing_kind">図面種類（2文字）</param>
    /// <returns>true:チェックした false:図面種類のルールがない</returns>
    public bool Execute(string p21_path, string rule_path, string work_kind, string drawing_kind)
    {
        m_SxfInfo = new CTestSxfInfo();
        CRuleInfo rule = new CRuleInfo();
        if (!rule.Load(rule_path, work_kind, drawing_kind))
        {
            return false;
        }
        m_SxfInfo.LoadLayerObjectList(rule_path);
        m_SxfInfo.Read(p21_path, rule);
        m_SxfInfo.Check(rule, work_kind);
        return true;
    }
}
