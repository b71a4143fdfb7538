/// <summary>
/// Holds four float margins, all zero at construction through Assign, with no range checks, so
/// negative values are kept. Assign and SetAll give every side one value. SetCorners puts
/// horizontal into left and right and vertical into top and bottom. SetAllSides sets each side
/// separately.
/// </summary>
internal sealed class Margins3 {
    private float left;
    private float top;
    private float right;
    private float bottom;

    public Margins3() {
        Assign(0f);
    }

    public float GetLeft() {
        return left;
    }

    public void SetLeft(float value) {
        left = value;
    }

    public float GetTop() {
        return top;
    }

    public void SetTop(float value) {
        top = value;
    }

    public float GetRight() {
        return right;
    }

    public void SetRight(float value) {
        right = value;
    }

    public float GetBottom() {
        return bottom;
    }

    public void SetBottom(float value) {
        bottom = value;
    }

    public void SetAll(float value) {
        Assign(value);
    }

    internal void Assign(float value) {
        bottom = value;
        right = value;
        top = value;
        left = value;
    }

    internal void SetCorners(float horizontal, float vertical) {
        right = horizontal;
        left = horizontal;
        bottom = vertical;
        top = vertical;
    }

    internal void SetAllSides(float left, float top, float right, float bottom) {
        this.left = left;
        this.top = top;
        this.right = right;
        this.bottom = bottom;
    }
}
