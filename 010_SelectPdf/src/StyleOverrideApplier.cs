/// <summary>
/// Leaves elements alone unless their aeoq value yields a ConditionalStyle. For those it merges the
/// element's bitmap with the default rules and returns a new element built on a copy of the node,
/// carrying the merged result.
/// </summary>
internal sealed class StyleOverrideApplier : IConverter
{
    public ElementWrapper3 ConvertToIndexed(ElementWrapper3 element, ErrorLog log)
    {
        AttributeNode copy;
        AttributeNode node = element.lqq();
        if (!(ObjectFactory.CreateFor(node.tja(AttributeKey.aeoq)) is FalseFlagBase.ConditionalStyle))
        {
            return element;
        }

        Bitmap bitmap = new Bitmap(element);
        NodeList list;
        Bitmap merged = StyleMerger.wpw(bitmap, (IMatrixRows)DefaultRules.syi());
        copy = (AttributeNode)(object)node.adql();
        copy.tiv(merged.aeaa());
        // The copy's aeoq value is replaced with aeqk, so the merge result carries a different
        // setting from the original.
        copy.aagt(AttributeKey.aeoq, (Value)AttributeKey.aeqk);

        // The aezu list is recomputed against the original bitmap's aeac() value only when the
        // node has one; otherwise the copy keeps whatever adql() produced.
        list = node.aags(AttributeKey.aezu);
        if (list != null)
        {
            NodeList adjusted = ColorRange.maa(list).maa((long)bitmap.aeac(), (IMatrixRows)DefaultRules.syi()).mac();
            copy.aagt(AttributeKey.aezu, (Value)adjusted);
        }

        return new ElementWrapper3(copy);
    }
}
