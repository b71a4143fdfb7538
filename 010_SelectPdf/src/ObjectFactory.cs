/*
 * Picks a handler for a value. It first resolves an indirect entry and unwraps a one-item list,
 * then matches four keys directly. For a list it matches the list's first key instead, and it
 * returns null when nothing matches.
 */
using System;
using System.Collections.Generic;
public abstract class ObjectFactory
    : NodeBase3<Value>
{
	public abstract int GetPriority();
	public static readonly ICollection<AttributeKey> SupportedIds;
	public static ObjectFactory CreateFor(Value d)
	{
		if(d.adqw()){
			d=((OrderedEntry)d).ResolveRoot();
		}
		// This way a list holding one key is treated the same as that key alone.
		if(d.adqt() && ((NodeList)d).wlb()==1){
			d=((NodeList)d).piq( 0);
		}
		if(AttributeKey.aeqi.Equals(d)){
			return new FalseFlagBase.RawConverter();
		}
		if(AttributeKey.aeqk.Equals(d)){
			return new FalseFlagBase.ContentTypeInfo();
		}
		if(AttributeKey.aeqh.Equals(d)){
			return new FalseFlagBase.ConditionalStyle();

		}
		if(AttributeKey.afdx.Equals(d)){
			return new ElementBase.DefaultHandler();
		}
		if(d.adqt()){
			NodeList list = (NodeList)d;
			AttributeKey first = list.wlg(0);
			if(AttributeKey.aenc.Equals(first)) {
				return new ValueConverters.ItemReader(list);
			}
			if(AttributeKey.aend.Equals(first)) {
				return new ValueConverters.ItemWriter(list);
			}
			if(AttributeKey.aexy.Equals(first)){
				return new ValueConverters.TaggedReader(list);
			}
			if(AttributeKey.aewp.Equals(first)){
				return new ValueConverters.TaggedWriter(list);
			}
			if(AttributeKey.aexb.Equals(first)){
				return new ElementBase.GroupHandler(list);
			}
			if(AttributeKey.afhz.Equals(first)){
				return new ElementBase.IdHandler(list);
			}
			if(AttributeKey.aeqj.Equals(first)){
				// A list of exactly four items gets ChildElement; a list of any other length gets
				// SequenceHandler.
				if(list.wlb()!=4){
					return new ElementBase.SequenceHandler(list);
				}
				return new ElementBase.ChildElement(list);
			}
			// afdx on its own gives DefaultHandler, but as the first item of a list it gives
			// FallbackHandler.
			if(AttributeKey.afdx.Equals(first)){
				return new ElementBase.FallbackHandler(list);
			}
		}
		return null;
	}
}
