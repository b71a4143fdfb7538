/*
 * Converts colour data that uses the subclass's target colour-space type into the replacement
 * space from CreateSettings. ProcessNode runs a content pipeline over each content node once,
 * sharing state through ErrorLog settings: a visited-entry set, a stack of resource dictionaries
 * and a stack of layout frames. BuildFilterList handles one operator at a time: it converts colour
 * operands or turns an inline image into an image resource registered on the frame that
 * ProcessNode pushed. Finish must run last; it drains the resource stack and converts the colour
 * spaces, patterns and XObjects found there. Uses that cannot be converted go through Report,
 * which warns or, in strict mode, throws.
 */
using System;
using System.Collections.Generic;

internal abstract partial class FilterProviderBase : IRenderer
{
    /// <summary>
    /// Type codes returned by GetTypeCode: 1 marks an array value (cast to NodeList) and 6 a name
    /// value (cast to AttributeKey).
    /// </summary>
    private const int ArrayType = 1;
    private const int NameType = 6;
    /// <summary>
    /// Operator placed after the registered name when ConvertInlineImage replaces an inline image's
    /// operands.
    /// </summary>
    private static readonly FilterKey ImageOperator;
    /// <summary>
    /// Key looked up in an image's soft mask; when it holds an array, ProcessImage leaves the image
    /// unconverted.
    /// </summary>
    private static readonly AttributeKey MaskArrayKey;
    private readonly ResourceHolder resourceHolder;
    /// <summary>
    /// Supplies the conversion settings: input and output component counts, Transform, the name
    /// matched in colour-space entries, and the replacement colour space. It is called again at
    /// every use rather than cached.
    /// </summary>
    protected internal abstract IMatrixRows CreateSettings();
    /// <summary>
    /// Colour-space handler type whose uses get converted. It is compared by exact type with
    /// Equals, so subclasses of it do not match.
    /// </summary>
    protected internal abstract Type GetTargetType();
    static FilterProviderBase()
    {
        ImageOperator=new FilterKey(StringTable.Get(-1702976488));
        MaskArrayKey=new AttributeKey(StringTable.Get(-1702918599));
    }
    public FilterProviderBase(ResourceHolder holder)
    {
        resourceHolder=holder;
    }
    /// <summary>
    /// Converts a group colour space in place. The lookup bitmap taken by StyleMerger is converted
    /// with the settings, then array element 3 receives the new lookup data and element 1 receives
    /// the replacement space. It returns false and changes nothing when the underlying value is not
    /// an array or no lookup can be extracted.
    /// </summary>
    private bool ConvertGroup(ElementBase.GroupHandler group) {
        if(ArrayType != group.GetUnderlying().GetTypeCode())
        {
            return false;
        }
        NodeList array=(NodeList)group.GetUnderlying();
        Bitmap lookup=StyleMerger.Extract(group);
        if(lookup == null)
        {
            return false;
        }
        AttributeNode table=new AttributeNode(StyleMerger.Convert(lookup,CreateSettings()).GetData(),9);
        array.Set(3,(Value)table);
        array.Set(1,(Value)CreateSettings().GetReplacement());
        return true;
    }
    /// <summary>
    /// Only a dictionary value that has a Group sub-dictionary is checked, and only that
    /// sub-dictionary's CS entry; anything else is ignored.
    /// </summary>
    public virtual void InspectGroup(Value value,ErrorLog log) {
        if(value is AttributeSet)
        {
            AttributeSet group=((AttributeSet)value).GetDictionary(AttributeKey.Group);
            if(group != null)
            {
                this.CheckColorSpaceUse(group.Get(AttributeKey.CS),StringTable.Get(-1702918603),StringTable.Get(-1702918737),log);
            }
        }
    }
    /// <summary>
    /// A matching name reports once, while an array reports once per matching item, so in strict
    /// mode the first match throws. Null values and other value types are ignored.
    /// </summary>
    private void CheckColorSpaceUse(Value value,string error,string warning,ErrorLog log) {
        if(value == null)
        {
            return;
        }
        if(NameType == value.GetTypeCode())
        {
            AttributeKey name=(AttributeKey)value;
            if(CreateSettings().GetName().Equals(name))
            {
                this.Report(log,warning,error);
                return;
            }
        }
        else if(ArrayType == value.GetTypeCode())
        {
            foreach(Value item in(NodeList)value)
            {
                if(CreateSettings().GetName().Equals(item))
                {
                    this.Report(log,warning,error);
                }
            }
        }
    }
    /// <summary>
    /// Returns the list itself when its length differs from the input count or any entry is not a
    /// number; otherwise it returns a new list of GetOutputCount numbers. Example: with 4 inputs
    /// and 3 outputs, four numbers become three, while a three-item list comes back unchanged.
    /// </summary>
    public virtual NodeList ConvertComponents(NodeList list) {
        if(list.Count() != CreateSettings().GetInputCount())
        {
            return list;
        }
        double[] input=new double[CreateSettings().GetInputCount()];
        for(int i=0; i<input.Length; i++)
        {
            if(list.GetNumber(i) == null)
            {
                return list;
            }
            input[i]=list.GetNumber(i).ToDouble();
        }
        double[] output=CreateSettings().Transform(input);
        NodeList result=new NodeList();
        for(int j=0; j<CreateSettings().GetOutputCount(); j++)
        {
            result.Add((Value)new NumberValue(output[j]));
        }
        return result;
    }
    /// <summary>
    /// Converts one content node once per entry: it marks the entry visited, pushes the node's
    /// resources and frame, runs the pipeline over the content, and returns the pipeline's result
    /// carrying the node's other entries. A mistyped setting, a null entry or an already visited
    /// entry returns the node itself.
    /// </summary>
    public virtual AttributeNode ProcessNode(AttributeNode node,LayoutFrame frame,ErrorLog log) {
        ICollection<OrderedEntry> visited;
        try
        {
            visited=(ICollection<OrderedEntry>)log.GetSetting(StringTable.Get(-1702920188));
        }
        catch(InvalidCastException)
        {
            log.Log(AccessLevel.Premium,StringTable.Get(-1702919081));
            return node;
        }
        // Checking before adding stops a node reached again through another reference from being
        // rewritten twice.
        if(node.GetEntry() == null || visited.Contains(node.GetEntry()))
        {
            return node;
        }
        // The mark is set before the remaining setup, so a node whose later setup fails is not
        // retried.
        visited.Add(node.GetEntry());
        Stack<AttributeSet> resourceStack;
        try
        {
            resourceStack=(Stack<AttributeSet>)log.GetSetting(StringTable.Get(-1702920089));
        }
        catch(InvalidCastException)
        {
            log.Log(AccessLevel.Premium,StringTable.Get(-1702919141));
            return node;
        }
        LayoutFrame current;
        // A given frame takes priority over the node's own Resources entry, and either way its
        // dictionary is queued for Finish. A node with neither gets an empty frame that is not
        // queued, since it holds nothing to convert.
        if(frame != null)
        {
            current=frame;
            resourceStack.Push(current.GetUnderlying());
        }
        else
        {
            AttributeSet resources=node.GetDictionary(AttributeKey.Resources);
            if(resources != null)
            {
                current=new LayoutFrame(resources);
                resourceStack.Push(resources);
            }
            else
            {
                current=new LayoutFrame(new AttributeSet());
            }
        }
        // Keeps this frame on top while the content runs, so inline images converted meanwhile are
        // registered into this node's resources; the frame is popped before returning.
        Stack<LayoutFrame> frames=GetFrameStack(log);
        if(frames != null)
        {
            frames.Push(current);
        }
        ReportPipeline pipeline=new ReportPipeline(node.GetEntry().GetOwner(),this,log);
        pipeline.Run(node.GetContent(),current);
        AttributeNode result=pipeline.GetEngine().GetResult();
        // Copies the node's entries onto the result except Length, Filter and DecodeParms, which
        // describe the old encoded content rather than the newly produced one.
        foreach(KeyValuePair<AttributeKey, Value> entry in node.Entries())
        {
            AttributeKey key=entry.Key;
            if(!AttributeKey.Length.Equals(key) && !AttributeKey.Filter.Equals(key) && !AttributeKey.DecodeParms.Equals(key))
            {
                result.Put(key,entry.Value);
            }
        }
        if(frames != null)
        {
            frames.Pop();
        }
        return result;
    }
    /// <summary>
    /// Chooses a conversion from the operator name and the exact type of the fill or stroke space.
    /// A target-type space converts the colour components and keeps the last operand, and a
    /// FallbackHandler space goes to ConvertPatternOperands. One specific operator with exactly two
    /// operands goes to ConvertInlineImage, and anything else returns the operands unchanged.
    /// </summary>
    internal virtual IList<Value> BuildFilterList(ObjectFactory fillSpace,ObjectFactory strokeSpace,string op,IList<Value> operands,ErrorLog log) {
        if(StringTable.Get(-1702974498).Equals(op) && GetTargetType().Equals(fillSpace.GetType()))
        {
            IList<Value> converted=ConvertOperands(operands);
            // ConvertOperands returns only the converted components, so the final operand is
            // appended back unchanged.
            converted.Add(operands[operands.Count - 1]);
            return converted;
        }
        if(StringTable.Get(-1702962534).Equals(op) && GetTargetType().Equals(strokeSpace.GetType()))
        {
            IList<Value> converted=ConvertOperands(operands);
            converted.Add(operands[operands.Count - 1]);
            return converted;
        }
        if(StringTable.Get(-1702974507).Equals(op) && typeof(ElementBase.FallbackHandler).Equals(fillSpace.GetType()))
        {
            return this.ConvertPatternOperands(operands,fillSpace);
        }
        if(StringTable.Get(-1702974493).Equals(op) && typeof(ElementBase.FallbackHandler).Equals(strokeSpace.GetType()))
        {
            return this.ConvertPatternOperands(operands,strokeSpace);
        }
        if(!StringTable.Get(-1702974480).Equals(op) || 2 != operands.Count)
        {
            return operands;
        }
        return this.ConvertInlineImage(operands,log);
    }
    /// <summary>
    /// Warns about colour-space uses it cannot convert, converts PNG or TIFF images whose space is
    /// the target type or a group over it, and otherwise returns the same wrapper. A converted
    /// image always comes back as a new wrapper over a copied node, which ConvertInlineImage relies
    /// on to tell the two cases apart.
    /// </summary>
    public virtual ElementWrapper3 ProcessImage(ElementWrapper3 image,ErrorLog log) {
        AttributeNode stream=image.GetUnderlying();
        ObjectFactory space=ObjectFactory.CreateFor(stream.Get(AttributeKey.ColorSpace));
        Type target=GetTargetType();
        if(space is ElementBase.IdHandler)
        {
            if(((ElementBase.IdHandler)space).GetBase().GetType().Equals(target))
            {
                this.Report(log,StringTable.Get(-1702918958),StringTable.Get(-1702919038));
            }
        }
        else if(space is ElementBase.ChildElement && ((ElementBase.ChildElement)space).GetAlternate().GetType().Equals(target))
        {
            this.Report(log,StringTable.Get(-1702918825),StringTable.Get(-1702918910));
        }
        ImageFormat format=image.GetImageFormat();
        // Other formats are never converted; a target-type space, whether direct or as a group
        // base, is only reported.
        if(ImageFormat.PNG != format && ImageFormat.TIFF != format)
        {
            if(space.GetType().Equals(target))
            {
                this.Report(log,StringTable.Get(-1702917176),StringTable.Get(-1702917233));
            }
            else if(space is ElementBase.GroupHandler && ((ElementBase.GroupHandler)space).GetBase().GetType().Equals(target))
            {
                this.Report(log,StringTable.Get(-1702917254),StringTable.Get(-1702917436));
            }
            return image;
        }
        AttributeNode mask=stream.GetStream(AttributeKey.SMask);
        // A soft mask carrying the MaskArrayKey array is logged with the image's entry and blocks
        // conversion.
        if(mask != null && mask.GetArray(MaskArrayKey) != null)
        {
            log.Log(AccessLevel.Basic,MessageFormatter.Format(StringTable.Get(-1702917543),stream.GetEntry()));
            return image;
        }
        if(space.GetType().Equals(target))
        {
            return this.ConvertImage(image);
        }
        if(space is ElementBase.GroupHandler)
        {
            ElementBase.GroupHandler group=(ElementBase.GroupHandler)space;
            if(group.GetBase().GetType().Equals(target))
            {
                if(!this.ConvertGroup(group))
                {
                    return image;
                }
                // ConvertGroup has already edited the array under the group handler; the copied
                // node only gives the caller a distinct wrapper.
                return new ElementWrapper3((AttributeNode) image.GetUnderlying().Copy());
            }
        }
        return image;
    }
    /// <summary>
    /// Decodes the image into a Bitmap, converts its pixels and writes them into a copy of the
    /// node, so the original stream keeps its data. The copy's colour space becomes the replacement
    /// space.
    /// </summary>
    private ElementWrapper3 ConvertImage(ElementWrapper3 image) {
        Bitmap bitmap=new Bitmap(image);
        Bitmap converted=StyleMerger.Convert(bitmap,CreateSettings());
        AttributeNode copy=(AttributeNode) image.GetUnderlying().Copy();
        copy.SetData(converted.GetData());
        copy.Put(AttributeKey.ColorSpace,(Value)CreateSettings().GetReplacement());
        NodeList decode=copy.GetArray(AttributeKey.Decode);
        if(decode != null)
        {
            // The Decode ranges follow the old components, so they are rebuilt through ColorRange
            // using the image's bits per component and the settings.
            NodeList newDecode=ColorRange.From(decode).Convert(bitmap.GetBitsPerComponent(),CreateSettings()).ToNodeList();
            copy.Put(AttributeKey.Decode,(Value) newDecode);
        }
        return new ElementWrapper3(copy);
    }
    /// <summary>
    /// Turns a two-operand inline image into a named image resource. The first operand holds the
    /// image node, which is processed like any image, marked as an image XObject and registered on
    /// the top frame. The operands then become that name followed by ImageOperator.
    /// </summary>
    private IList<Value> ConvertInlineImage(IList<Value> operands,ErrorLog log) {
        AttributeNode node=(AttributeNode)operands[0];
        if(node == null)
        {
            return operands;
        }
        // Without a usable frame stack there is nowhere to register the image, so the inline image
        // stays as it is.
        Stack<LayoutFrame> frames=GetFrameStack(log);
        if(frames == null)
        {
            return operands;
        }
        try
        {
            ElementWrapper3 original=new ElementWrapper3(node);
            ElementWrapper3 processed=ProcessImage(original,log);
            processed.SetProperty(AttributeKey.Type,(Value)AttributeKey.XObject);
            processed.SetProperty(AttributeKey.Subtype,(Value)AttributeKey.Image);
            AttributeKey name=frames.Peek().Register(processed);
            // A reference comparison is enough because ProcessImage returns the same wrapper only
            // when nothing was converted.
            if((object)processed != (object)original)
            {
                log.Log(AccessLevel.Basic,StringTable.Get(-1702917664));
            }
            else
            {
                log.Log(AccessLevel.Basic,StringTable.Get(-1702917577));
            }
            operands=new List<Value>() { (Value)name,(Value)ImageOperator };
        }
        catch(ConfigurationException)
        {
            throw;
        }
        catch(Exception)
        {
            log.Log(AccessLevel.Premium,StringTable.Get(-1702917754));
        }
        return operands;
    }
    /// <summary>
    /// Reads the first GetInputCount operands as numbers, runs Transform, and returns
    /// GetOutputCount new numbers; any further operands are left for the caller. The list's
    /// capacity leaves room for the item the caller appends back. A non-number in those positions
    /// throws InvalidCastException.
    /// </summary>
    protected internal virtual IList<Value> ConvertOperands(IList<Value> operands) {
        double[] input=new double[CreateSettings().GetInputCount()];
        for(int i=0; i<input.Length; i++)
        {
            input[i]=((NumberValue) operands[i]).ToDouble();
        }
        double[] output=CreateSettings().Transform(input);
        IList<Value> result=new List<Value>(CreateSettings().GetOutputCount() + 1);
        for(int j=0; j<CreateSettings().GetOutputCount(); j++)
        {
            result.Add((Value)new NumberValue(output[j]));
        }
        return result;
    }
    /// <summary>
    /// Converts only when the space is the two-element array [Pattern, settings name]; the
    /// components are then converted and the last two operands follow unchanged. Any other space
    /// returns the operands as given.
    /// </summary>
    private IList<Value> ConvertPatternOperands(IList<Value> operands,ObjectFactory space) {
        if(ArrayType == space.GetUnderlying().GetTypeCode())
        {
            NodeList array=(NodeList) space.GetUnderlying();
            if(array.Count() == 2 && AttributeKey.Pattern.Equals(array.Get(0)) && CreateSettings().GetName().Equals(array.Get(1)))
            {
                IList<Value> result=ConvertOperands(operands);
                result.Add(operands[operands.Count - 2]);
                result.Add(operands[operands.Count - 1]);
                return result;
            }
        }
        return operands;
    }
    /// <summary>
    /// Must run after every ProcessNode call. It pops each queued resource dictionary, newest
    /// first, and converts the colour spaces, patterns and XObjects each one holds. The stack ends
    /// empty, so a second call does nothing.
    /// </summary>
    public virtual void Finish(ErrorLog log) {
        Stack<AttributeSet> resourceStack;
        try
        {
            resourceStack=(Stack<AttributeSet>)log.GetSetting(StringTable.Get(-1702920089));
        }
        catch(InvalidCastException)
        {
            log.Log(AccessLevel.Premium,StringTable.Get(-1702919141));
            return ;
        }
        while(resourceStack.Count != 0)
        {
            AttributeSet resources=resourceStack.Pop();
            AttributeSet colorSpaces=resources.GetDictionary(AttributeKey.ColorSpace);
            if(colorSpaces != null)
            {
                this.ProcessColorSpaces(colorSpaces,log);
            }
            AttributeSet patterns=resources.GetDictionary(AttributeKey.Pattern);
            if(patterns != null)
            {
                ProcessPatterns(patterns,log);
            }
            AttributeSet xObjects=resources.GetDictionary(AttributeKey.XObject);
            if(xObjects != null)
            {
                ProcessXObjects(xObjects,log);
            }
        }
    }
    public virtual ResourceHolder GetResourceHolder() {
        return resourceHolder;
    }
    /// <summary>
    /// Returns null instead of throwing when the setting has the wrong type; every caller treats
    /// null as a reason to skip frame handling.
    /// </summary>
    private static Stack<LayoutFrame> GetFrameStack(ErrorLog log) {
        try
        {
            return (Stack<LayoutFrame>)log.GetSetting(StringTable.Get(-1702920136));
        }
        catch(InvalidCastException)
        {
            log.Log(AccessLevel.Premium,StringTable.Get(-1702917944));
            return null;
        }
    }
    /// <summary>
    /// A mistyped strict setting counts as not strict. Throwing needs both the strict setting and a
    /// nonzero source from the resource holder; otherwise the warning is only logged.
    /// </summary>
    private void Report(ErrorLog log,string warning,string error) {
        bool strict;
        try
        {
            strict=(bool)log.GetSetting(StringTable.Get(-1702918204));
        }
        catch(InvalidCastException)
        {
            log.Log(AccessLevel.Premium,StringTable.Get(-1702917916));
            strict=false;
        }
        if(strict && (uint)resourceHolder.GetSource()!=0)
        {
            throw new ConfigurationException(error);
        }
        log.Log(AccessLevel.Premium,warning);
    }
    /// <summary>
    /// Removes every given key first and then puts all the entries, so each key ends up holding
    /// exactly the supplied value.
    /// </summary>
    private static void ReplaceEntries(AttributeSet target,IDictionary<AttributeKey, Value> entries) {
        foreach(AttributeKey key in entries.Keys)
        {
            target.Remove(key);
        }
        foreach(KeyValuePair<AttributeKey, Value> entry in entries)
        {
            target.Put(entry.Key,entry.Value);
        }
    }
}
