/// <summary>
/// Grows the owner's wzl() and wzm() values by the given amounts instead of replacing them.
/// </summary>
internal sealed class ScaleAdjuster : Node2 {

	public override void SetWidth(float ymin) {
		Owner.wzl(this.Owner.wzl() + ymin);
	}

	public override void SetHeight(float ymax) {
		Owner.wzm(this.Owner.wzm() + ymax);
	}
}
