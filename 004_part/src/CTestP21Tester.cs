using System;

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
}
