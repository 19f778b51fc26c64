using System;
namespace P21Tester;

/// <summary>
/// P21カスタムルールチェックツールクラス
/// </summary>
public class CP21Tester
{
    /// <summary>
    /// SXF情報
    /// </summary>
    private CSxfInfo m_SxfInfo;

    /// <summary>
    /// コンストラクタ
    /// </summary>
    public CP21Tester()
    {
        // Each tester owns its own info object, so results from separate testers never mix.
        m_SxfInfo = new CSxfInfo();
    }

    /// <summary>
    /// 処理結果を取得する
    /// </summary>
    /// <returns>処理結果</returns>
    public String GetCheckResult()
    {
        // Stays empty until something sets the result inside the info object.
        return m_SxfInfo.CheckResult;
    }
}
