/// <summary>
/// Recompresses image data to JPEG at a fixed quality and returns a cloned image object marked
/// DCTDecode. A color-key mask range becomes a separate one-bit stencil image. Images in two color
/// space kinds are reported to the log and returned unchanged.
/// </summary>
internal sealed class QualityFilter : IConverter
{
    private readonly double quality;
    
    public QualityFilter(double quality)
    {
    // Quality must lie in 0 to 1 inclusive, so 1.2 or -0.1 throws ArgumentException.
    if(quality>1d||quality<0d)
    {throw new System.ArgumentException(MessageFormatter.Format(StringTable.Get(-1702907402),new object[]{quality}));}
    this.quality=quality;
    }
    
    private static AttributeNode CreateMaskImage(NodeList maskRange,Bitmap image)
    {ColorRange range=ColorRange.FromList(maskRange);Bitmap mask=new Bitmap(image.GetWidth(),image.GetHeight(),1,1);
    // Pixels whose color lies in the range are set to 1 in the mask, and the rest are not written.
    for(int x=0;x<image.GetWidth();x++){for(int y=0;y<image.GetHeight();y++){if(range.Contains(image.GetPixel(x,y))){mask.SetPixel(x,y,
    new long[]{1L});}}}
    AttributeNode node=new AttributeNode();node.SetData(mask.ToBytes());
    node.Set(AttributeKey.Width,new NumberValue(mask.GetWidth()));
    node.Set(AttributeKey.Height,new NumberValue(mask.GetHeight()));
    node.Set(AttributeKey.ImageMask,new BooleanValue(true));node.Set(AttributeKey.Type,AttributeKey.XObject);
    node.Set(AttributeKey.Subtype,AttributeKey.Image);return node;}
    
    public ElementWrapper3 ConvertToIndexed(ElementWrapper3 image,ErrorLog log)
    {ObjectFactory colorSpace=ObjectFactory.CreateFor(image.GetObject().Get(AttributeKey.ColorSpace));
    if(colorSpace is FalseFlagBase.ConditionalStyle){log.Report(AccessLevel.Standard,StringTable.Get(-1702907576),new object[]{AttributeKey.Indexed,GetType(),image.GetObject().GetReference()});return image;}if(colorSpace is ElementBase.GroupHandler){log.Report(AccessLevel.Standard,StringTable.Get(-1702907576),new object[]{AttributeKey.Separation,GetType(),image.GetObject().GetReference()});return image;}byte[] data=JpegRecoder.Recompress(image.GetData(),quality);
    
    // Only the clone gets the new data and filter, so the source object keeps its own.
    AttributeNode node=(AttributeNode)image.GetObject().Clone();
    
    node.SetData(data);
    
    node.Set(AttributeKey.Filter,AttributeKey.DCTDecode);
    // The mask comes from the source image's pixels, not the recompressed data, and replaces the
    // color-key array under Mask.
    NodeList maskRange=image.GetObject().GetList(AttributeKey.Mask);if(maskRange!=null){AttributeNode mask=CreateMaskImage(maskRange,
    
    new Bitmap(image));node.Set(AttributeKey.Mask,mask);}return new ElementWrapper3(node);}
}
