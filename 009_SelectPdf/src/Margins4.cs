/// <summary>
/// Holds four optional margins as nullable integers, so a side left unset stays null and is told
/// apart from an explicit zero. Values pass through unchecked, including negatives.
/// </summary>
internal sealed class Margins4 {
    private System.Nullable<int> top;
    private System.Nullable<int> left;
    private System.Nullable<int> bottom;
    private System.Nullable<int> right;
    public System.Nullable<int> Top {
        get {
            return top;
        }
        set {
            top = value;
        }
    }
    public System.Nullable<int> Left {
        get {
            return left;
        }
        set {
            left = value;
        }
    }
    public System.Nullable<int> Bottom {
        get {
            return bottom;
        }
        set {
            bottom = value;
        }
    }
    public System.Nullable<int> Right {
        get {
            return right;
        }
        set {
            right = value;
        }
    }
}
