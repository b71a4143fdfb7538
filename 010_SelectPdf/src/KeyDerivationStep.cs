/// <summary>
/// Multiplies a curve point by a scalar using a two-part split. The scalar is reduced modulo the
/// curve order and split by the derivation function into two halves. The halves are then combined
/// either through the function's own mapping or by mapping the point and joining two point
/// products. The point must belong to the same curve as the configured parameter set.
/// </summary>
internal sealed class KeyDerivationStep : InterpolatorBase {
    protected readonly CipherFactory3 ParameterSet;
    protected readonly IChunkProvider DerivationFunction;
    public KeyDerivationStep(CipherFactory3 curve, IChunkProvider function) {
        // The order is required up front because DeriveOutput reduces every scalar by it.
        if (curve == null || curve.GetOrder() == null) {
            throw new global::System.ArgumentException(StringTable.Get(-1703390371), StringTable.Get(-1703390347));
        }

        ParameterSet = curve;
        DerivationFunction = function;
    }

    protected override FieldElement2 DeriveOutput(FieldElement2 point, BigNumber scalar) {
        BigNumber first;
        if (!ParameterSet.IsSameCurve(point.GetCurve())) {
            throw new global::System.InvalidOperationException();
        }

        BigNumber order = point.GetCurve().GetOrder();
        // Reducing first keeps the input to the split within [0, order).
        BigNumber[] parts = DerivationFunction.Transform(scalar.Mod(order));
        BigNumber part0 = parts[0];
        BigNumber part1 = parts[1];
        first = part0;
        BigNumber second = part1;
        // A reusable function combines the halves itself; otherwise the point is mapped first and
        // both point–scalar pairs are combined.
        if (DerivationFunction.IsReusable()) {
            return KeyTransforms.CombineMapped(DerivationFunction, point, first, second);
        }

        FieldElement2 mapped = ArrayUtil2.MapPoint(DerivationFunction, point);
        return KeyTransforms.CombinePoints(point, first, mapped, second);
    }
}
