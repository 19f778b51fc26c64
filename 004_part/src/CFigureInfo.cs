using System;
using System.Collections;
namespace P21Tester;

/// <summary>
/// 図形情報を管理するクラス
/// </summary>
public class CFigureInfo : IComparer
{
    /// <summary>
    /// Any属性の線色コード
    /// </summary>
    private const int ANY_COLOR_CODE = 9999;

    /// <summary>
    /// 単純線の種線コード
    /// </summary>
    internal const int SOLID_LINE_CODE = 1;

    /// <summary>
    /// 図式外定義シンボルの種線コード
    /// </summary>
    private const int EXTERNALLY_DEFINED_SYMBOL_CODE = -1;

    /// <summary>
    /// Exdata（線色）
    /// </summary>
    private int m_Color;

    /// <summary>
    /// Exdata（線種）
    /// </summary>
    private int m_Type;

    /// <summary>
    /// Feature名称
    /// </summary>
    private string m_FeatureName;

    /// <summary>
    /// タイトル名
    /// </summary>
    private string m_TitleName;

    /// <summary>
    /// 文字列
    /// </summary>
    private string m_Str;

    /// <summary>
    /// 始点X座標
    /// </summary>
    private double m_StartX;

    /// <summary>
    /// 始点Y座標
    /// </summary>
    private double m_StartY;

    /// <summary>
    /// 終点X座標
    /// </summary>
    private double m_EndX;

    /// <summary>
    /// 終点Y座標
    /// </summary>
    private double m_EndY;

    /// <summary>
    /// 線タイプ属性（true：線タイプ属性）
    /// </summary>
    private bool m_IsLineType;

    /// <summary>
    /// Any属性比較モード
    /// </summary>
    private static bool m_IsCompareAnyMode;

    /// <summary>
    /// 線と文字の種線を無効とする比較モード
    /// </summary>
    private static bool m_IsDisableTypeMode;

    /// <summary>
    /// 図式外定義シンボル
    /// </summary>
    private static bool m_IsExternallyDefinedSymbol;


    /// <summary>
    /// コンストラクタ
    /// </summary>
    public CFigureInfo()
    {
        // These mode flags are static, so creating any figure resets every mode for all figures;
        // set the modes after the figures are built.
        m_IsCompareAnyMode = false;				// Any属性比較モード
        m_IsLineType = false;					// 線タイプ属性
        m_IsDisableTypeMode = false;			// 線と文字の種線を無効とする比較モード
        m_IsExternallyDefinedSymbol = false;	// 図式外定義シンボル
    }


    /// <summary>
    /// Any属性比較モードを設定する
    /// </summary>
    /// <param name="value">Any属性比較モード</param>
    public static void SetCompareAnyMode(bool value)
    {
        // Applies process-wide to every later Compare call.
        m_IsCompareAnyMode = value;
    }

    /// <summary>
    /// 線と文字の種線を無効とする比較モードを設定する
    /// </summary>
    /// <param name="value">線と文字の種線を無効とする比較モード</param>
    public static void SetCompareDisableTypeMode(bool value)
    {
        m_IsDisableTypeMode = value;
    }

    /// <summary>
    /// 図式外定義シンボルを調整する
    /// </summary>
    /// <param name="value">図式外定義シンボル</param>
    public static void SetIsExternallyDefinedSymbol(bool value)
    {
        // When on, this mode takes priority over the disable-type mode in Compare.
        m_IsExternallyDefinedSymbol = value;
    }

    /// <summary>
    /// 線タイプ属性を設定する
    /// </summary>
    /// <param name="value">線タイプ属性（true：線タイプ属性）</param>
    public bool IsLineType
    {
        get { return m_IsLineType; }
        set { m_IsLineType = value; }
    }

    /// <summary>
    /// 線色を設定する
    /// </summary>
    /// <param name="value">線色</param>
    public int Color
    {
        get { return m_Color; }
        set { m_Color = value; }
    }

    /// <summary>
    /// 線種を設定する
    /// </summary>
    /// <param name="value">線種</param>
    public int Type
    {
        get { return m_Type; }
        set { m_Type = value; }
    }

    /// <summary>
    /// Feature名称を設定する
    /// </summary>
    /// <param name="value">Feature名称</param>
    public string FeatureName
    {
        get { return m_FeatureName; }
        set { m_FeatureName = value; }
    }

    /// <summary>
    /// タイトル名を設定する
    /// </summary>
    /// <param name="value">タイトル名</param>
    public string TitleName
    {
        get { return m_TitleName; }
        set { m_TitleName = value; }
    }

    /// <summary>
    /// 文字列を設定する
    /// </summary>
    /// <param name="value">文字列</param>
    public string Str
    {
        get { return m_Str; }
        set { m_Str = value; }
    }

    /// <summary>
    /// 始点X座標を設定する
    /// </summary>
    /// <param name="value">始点X座標</param>
    public double StartX
    {
        get { return m_StartX; }
        set { m_StartX = value; }
    }

    /// <summary>
    /// 始点Y座標を設定する
    /// </summary>
    /// <param name="value">始点Y座標</param>
    public double StartY
    {
        get { return m_StartY; }
        set { m_StartY = value; }
    }

    /// <summary>
    /// 終点X座標を設定する
    /// </summary>
    /// <param name="value">終点X座標</param>
    public double EndX
    {
        get { return m_EndX; }
        set { m_EndX = value; }
    }

    /// <summary>
    /// 終点Y座標を設定する
    /// </summary>
    /// <param name="value">終点Y座標</param>
    public double EndY
    {
        get { return m_EndY; }
        set { m_EndY = value; }
    }

    /// <summary>
    /// 単純比較を行う
    /// 比較対象が同じ場合は0
    /// 比較対象が異なる場合は-1を返却
    /// </summary>
    /// <param name="lhs_obj">比較対象</param>
    /// <param name="rhs_obj">比較対象</param>
    /// <returns>比較結果</returns>
    public virtual int Compare(object lhs_obj, object rhs_obj)
    {
        // Compare is an equality test, not an ordering: it returns only 0 or -1, so sorting with
        // it gives no consistent order.

        // A cast of a non-figure object throws InvalidCastException, so null gives -1 but a wrong
        // type never does.
        CFigureInfo lhs = (CFigureInfo)lhs_obj;
        if (lhs == null)
        {
            return -1;
        }

        CFigureInfo rhs = (CFigureInfo)rhs_obj;
        if (rhs == null)
        {
            return -1;
        }

        // Any属性比較モードの場合
        if (m_IsCompareAnyMode)
        {
            // 線色がAny属性だった場合は同じ
            if (lhs.m_Color == ANY_COLOR_CODE)
            {
                return 0;
            }
            // 線色がAny属性だった場合は同じ
            else if (rhs.m_Color == ANY_COLOR_CODE)
            {
                return 0;
            }
        }

        // 図式外定義シンボルの場合
        if (m_IsExternallyDefinedSymbol)
        {
            // 図式外定義シンボルの場合
            if (rhs.m_Type == EXTERNALLY_DEFINED_SYMBOL_CODE)
            {
                // 線色が同じ且、種線が単純線の場合
                if ((lhs.m_Color == rhs.m_Color) && (lhs.m_Type == SOLID_LINE_CODE))
                {
                    return 0;
                }
                return -1;
            }

            // 線色が同じだった場合
            if (lhs.m_Color == rhs.m_Color)
            {
                return 0;
            }
            // 線色が異なる場合
            else
            {
                return -1;
            }
        }

        // 線と文字の種線を無効とする比較モードの場合
        if (m_IsDisableTypeMode)
        {
            // 線色が同じだった場合は同じ
            int result = 0;
            if (lhs.m_Color != rhs.m_Color)
            {
                result = -1;
            }
            return result;
        }
        // 線色、種線が同じだった場合は同じ
        else if ((lhs.m_Color == rhs.m_Color) && (lhs.m_Type == rhs.m_Type))
        {
            return 0;
        }
        // 線色、種線が異なる場合
        else
        {
            return -1;
        }
    }

    /// <summary>
    /// 二つのオブジェクトが等しいかを調べます
    /// </summary>
    /// <param name="target_compare">比較対象</param>
    /// <returns>true:等しい false:等しくない</returns>
    public override bool Equals(object target_compare)
    {
        // 同じオブジェクトが格納されていた場合はtrue
        if (this.Compare(this, target_compare) == 0)
        {
            return true;
        }
        // 違うオブジェクトが格納されていた場合はfalse
        else
        {
            return false;
        }
    }

    /// <summary>
    /// クラスの文字列表現を返します
    /// </summary>
    /// <returns>文字列表現</returns>
    public override string ToString()
    {
        // Leaves out the line type flag, so two figures that differ only in that flag print the
        // same.
        return String.Format("[Color:{0} Type:{1} FeatureName:{2} TitleName:{3} Str:{4} StartX:{5} StartY:{6} EndX:{7} EndY:{8}]",
            m_Color,
            m_Type,
            m_FeatureName,
            m_TitleName,
            m_Str,
            m_StartX,
            m_StartY,
            m_EndX,
            m_EndY);
    }
}
