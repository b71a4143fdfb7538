/*
 * Copies a builder's properties into an attribute list. Each non-null text property becomes a
 * TextValue with one shared string-table argument. Pages are merged into the value read by
 * target.ikn(false), and every annotation from hkx() is added through iko.
 */
using System;
using System.Collections.Generic;
using System.Collections;
sealed class TreeBuilder
{

	internal static void WriteExtensions(FluentBuilderBase source,	AttributeList target){
		if(source.GetTooltip()!=null){
			target.ikp(new TextValue(source.GetTooltip(),StringTable.qdu(-1703360842)));
		}

		if(source.GetHint()!=null){
			target.iko(new TextValue(source.GetHint(),StringTable.qdu(-1703360842)));
		}

		if(source.GetFooter()!=null){
			target.ikq(new TextValue(source.GetFooter(),StringTable.qdu(-1703360842)));
		}

		if(source.GetCaption()!=null){
			target.ikn(new TextValue(source.GetCaption(),StringTable.qdu(-1703360842)));
		}
		IList<PropertyBag> pages=source.hla();
		if(pages.Count>0){
			Value resources=MergeAttributes(target.ikn(false),-1,pages,target.lqq().aagw(AttributeKey.afft));
			target.ikn(resources);
		}

		if(source.GetSummary()!=null){
			target.iku(new TextValue(source.GetSummary(),StringTable.qdu(-1703360842)));
		}

		if(source.GetNote()!=null){
			target.iko(new AttributeKey(source.GetNote()));
		}
		if(source.GetLabelLayout()!=null){
			target.ikn(source.GetLabelLayout());
		}

		foreach (Annotation2 ir in source.hkx()) {
			target.iko(ir.wvj());
		}
	}

	/// <summary>
	/// An AttributeSet becomes the first item of a new list, and an existing NodeList is extended
	/// in place. Otherwise a single page is returned directly (n above 0 throws) and several pages
	/// go into a new list.
	/// </summary>
	internal static Value MergeAttributes(Value res, int n, IList<PropertyBag> dst, NumberValue key)
	{
		Value returnRes;
		if(res is AttributeSet){
			NodeList listOfResources = new NodeList();
			listOfResources.piq(res);
			AppendEntries(n, dst, key, listOfResources);
			returnRes = listOfResources;
		} else if (res is NodeList) {
			NodeList list=(NodeList)res;
			AppendEntries(n, dst, key, list);
			returnRes = list;
		} else {
			if (dst.Count == 1) {
				if (n > 0)
					throw new IndexOutOfRangeException();
				returnRes= dst[0].lqq();
			} else {
				returnRes= new NodeList();
				AppendEntries(n, dst, key, (NodeList)returnRes);
			}
		}
		return returnRes;
	}

	private static void AppendEntries(int	s,IList<PropertyBag> src, NumberValue key, NodeList dst)
	{
		// A negative start means inserting from dst.wlb(). With a key, each page is followed by
		// it, so two pages give page, key, page, key.
		if(s<0)
			s = dst.wlb();

		if(key != null){
			foreach (PropertyBag pg in src)
			{
				dst.piq(s++, (Value)pg.lqq());
				dst.piq(s++, (Value)key);

			}
		} else {
			foreach (PropertyBag pg in src)
				dst.piq(s++, (Value)pg.lqq());
		}
	}
}
