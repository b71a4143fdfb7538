/*
 * Builds and draws the appearance form of a rubber-stamp annotation. The stored name entry is
 * parsed into a classification, which also sets the display text and the design width. The colour
 * methods group classifications so that the box and the text of one stamp share a colour scheme.
 * Draw chooses between three paths: build a fresh form when SetClassification has run and the
 * annotation is dirty, rescale the stored stream when only the layout is dirty, or paint the
 * stored stream straight onto the owning canvas. Fresh forms are laid out in a design space of
 * stampWidth+4 by 28 units, scaled to the rectangle and given a matrix for the annotation's
 * rotation.
 */
using System;
using System.Drawing;

internal sealed class RubberStampDictionary : Annotation3
{
   private DocumentWriter2 writer;
   private bn classification;
   private string stampText;
   private float stampWidth;
   private bool classificationChanged;
   internal RubberStampDictionary(PropertyBag3 properties, DocumentWriter2 documentWriter, RectangleF bounds, string name) : base(properties, documentWriter)
   {
      // The name is checked before anything else, so a null name throws ArgumentNullException
      // before any properties are applied.
      if(name == null)
      {
         throw new ArgumentNullException(StringResolver.Decode(-75579386));
      }
      rqx(properties);
      writer = documentWriter;
      __n7baff8b3f8efde746a3d1825(name);
   }

   /// <summary>
   /// Created lazily on first call with the flag true and cached in alnf, so every later call
   /// returns the same instance.
   /// </summary>
   public SelectionSet GetPrimaryBrush()
   {
      if(alnf == null)
      {
         alnf = new SelectionSet(GetOwner(), GetProperties(), true);
      }
      return alnf;
   }

   /// <summary>
   /// Same caching as GetPrimaryBrush, but the instance is built with the flag false and kept in
   /// alng.
   /// </summary>
   public SelectionSet GetSecondaryBrush()
   {
      if(alng == null)
      {
         alng = new SelectionSet(GetOwner(), GetProperties(), false);
      }
      return alng;
   }

   /// <summary>
   /// Re-reads the stored entry on every call, so it reflects the property bag rather than the
   /// classification field; as a side effect it refreshes stampText and stampWidth.
   /// </summary>
   public bn GetClassification()
   {
      return ReadClassification();
   }

   /// <summary>
   /// Writes the enum's ToString text under the name key, which ParseClassification later matches.
   /// Setting classificationChanged makes BuildAppearance build a whole new form on the next dirty
   /// Draw instead of rescaling the stored one.
   /// </summary>
   public void SetClassification(bn value)
   {
      classification = value;
      GetProperties().SetKeyText(StringResolver.Decode(-75528125), classification.ToString());
      classificationChanged = true;
   }

   private DeviceColor GetFillColor()
   {
      return ComputeFillColor();
   }

   private DeviceColor GetStrokeColor()
   {
      return ComputeStrokeColor();
   }

   private Font GetStampFont()
   {
      return CreateStampFont();
   }

   /// <summary>
   /// Falls back to Draft when the entry is absent. In that case ParseClassification is not called,
   /// so stampText and stampWidth keep their previous values.
   /// </summary>
   private bn ReadClassification()
   {
      PdfName name;
      bn result = bn.Draft;
      if(GetProperties().ContainsKey2(StringResolver.Decode(-75528125)) == true)
      {
         name = GetProperties().GetValue(StringResolver.Decode(-75528125)) as PdfName;
         result = ParseClassification(name.GetName().ToString());
      }
      return result;
   }

   /// <summary>
   /// Each branch accepts two alternative spellings of one classification. A null or unmatched
   /// value returns Draft but leaves stampText and stampWidth as they were. The widths are design
   /// units: Approved's 126 gives a frame from x=2 to x=128, and CreateAppearance divides the
   /// rectangle width by 126+4=130.
   /// </summary>
   private bn ParseClassification(string value)
   {
      bn result = bn.Draft;
      if(value != null)
      {
         if(value == StringResolver.Decode(-75579363) || value == StringResolver.Decode(-75579348))
         {
            result = bn.Approved;
            stampText = StringResolver.Decode(-75563131);
            stampWidth = 126f;
         }
         else if(value == StringResolver.Decode(-75578942) || value == StringResolver.Decode(-75578909))
         {
            result = bn.AsIs;
            stampText = StringResolver.Decode(-75563116);
            stampWidth = 75f;
         }
         else if(value == StringResolver.Decode(-75578982) || value == StringResolver.Decode(-75579050))
         {
            result = bn.Confidential;
            stampText = StringResolver.Decode(-75563104);
            stampWidth = 166f;
         }
         else if(value == StringResolver.Decode(-75578967) || value == StringResolver.Decode(-75579013))
         {
            result = bn.Departmental;
            stampText = StringResolver.Decode(-75563081);
            stampWidth = 186f;
         }
         else if(value == StringResolver.Decode(-75579119) || value == StringResolver.Decode(-75579079))
         {
            result = bn.Draft;
            stampText = StringResolver.Decode(-75563174);
            stampWidth = 90f;
         }
         else if(value == StringResolver.Decode(-75578948) || value == StringResolver.Decode(-75579124))
         {
            result = bn.Experimental;
            stampText = StringResolver.Decode(-75563178);
            stampWidth = 176f;
         }
         else if(value == StringResolver.Decode(-75563317) || value == StringResolver.Decode(-75563305))
         {
            result = bn.Expired;
            stampText = StringResolver.Decode(-75563163);
            stampWidth = 116f;
         }
         else if(value == StringResolver.Decode(-75579091) || value == StringResolver.Decode(-75563323))
         {
            result = bn.Final;
            stampText = StringResolver.Decode(-75563145);
            stampWidth = 90f;
         }
         else if(value == StringResolver.Decode(-75579331) || value == StringResolver.Decode(-75579069))
         {
            result = bn.ForComment;
            stampText = StringResolver.Decode(-75563261);
            stampWidth = 166f;
         }
         else if(value == StringResolver.Decode(-75563273) || value == StringResolver.Decode(-75563362))
         {
            result = bn.ForPublicRelease;
            stampText = StringResolver.Decode(-75563247);
            stampWidth = 240f;
         }
         else if(value == StringResolver.Decode(-75563402) || value == StringResolver.Decode(-75563444))
         {
            result = bn.NotApproved;
            stampText = StringResolver.Decode(-75563202);
            stampWidth = 186f;
         }
         else if(value == StringResolver.Decode(-75563494) || value == StringResolver.Decode(-75563488))
         {
            result = bn.NotForPublicRelease;
            stampText = StringResolver.Decode(-75563827);
            stampWidth = 290f;
         }
         else if(value == StringResolver.Decode(-75578919) || value == StringResolver.Decode(-75578884))
         {
            result = bn.Sold;
            stampText = StringResolver.Decode(-75563794);
            stampWidth = 75f;
         }
         else if(value == StringResolver.Decode(-75563289) || value == StringResolver.Decode(-75563438))
         {
            result = bn.TopSecret;
            stampText = StringResolver.Decode(-75563803);
            stampWidth = 146f;
         }
         else if(value == StringResolver.Decode(-75578924) || value == StringResolver.Decode(-75578999))
         {
            result = bn.Void;
            stampText = StringResolver.Decode(-75563894);
            stampWidth = 75f;
         }
         else if(value == StringResolver.Decode(-75563060) || value == StringResolver.Decode(-75563050))
         {
            result = bn.InformationOnly;
            stampText = StringResolver.Decode(-75563903);
            stampWidth = 230f;
         }
         else if(value == StringResolver.Decode(-75563010) || value == StringResolver.Decode(-75563353))
         {
            result = bn.PreliminaryResults;
            stampText = StringResolver.Decode(-75563864);
            stampWidth = 260f;
         }
         else if(value == StringResolver.Decode(-75668980) || value == StringResolver.Decode(-75563424))
         {
            result = bn.Completed;
            stampText = StringResolver.Decode(-75563850);
            stampWidth = 136f;
         }
      }
      return result;
   }

   /// <summary>
   /// Three groups: NotApproved and Void; Draft, Final and Completed; and every other
   /// classification. ComputeStrokeColor uses the same grouping so that a stamp's box fill and its
   /// border and text colours come from one group.
   /// </summary>
   private DeviceColor ComputeFillColor()
   {
      DeviceColor color = default(DeviceColor);
      // Reads the classification field rather than the stored entry. If that field was never set,
      // its default enum value decides the group.
      if(classification == bn.NotApproved || classification == bn.Void)
      {
         color = new DeviceColor(0.9843137f, 0.87058824f, 0.8666667f);
      }
      else if(classification == bn.Draft || classification == bn.Final || classification == bn.Completed)
      {
         color = new DeviceColor(0.8980392f, 0.93333334f, 0.87058824f);
      }
      else
      {
         color = new DeviceColor(0.85882354f, 0.8901961f, 0.9411765f);
      }
      return color;
   }

   private DeviceColor ComputeStrokeColor()
   {
      DeviceColor color = default(DeviceColor);
      if(classification == bn.NotApproved || classification == bn.Void)
      {
         color = new DeviceColor(0.59215686f, 0.09019608f, 0.05882353f);
      }
      else if(classification == bn.Draft || classification == bn.Final || classification == bn.Completed)
      {
         color = new DeviceColor(0.28627452f, 0.43137255f, 0.14901961f);
      }
      else
      {
         color = new DeviceColor(0.09411765f, 0.14509805f, 0.39215687f);
      }
      return color;
   }

   /// <summary>
   /// The size 21 is in design units, so the glyphs grow with the same scale that CreateAppearance
   /// applies to the 28-unit-high frame. A new Font is created on every call.
   /// </summary>
   private Font CreateStampFont()
   {
      return new Font(StringResolver.Decode(-75563962), 21f);
   }

   protected override void Draw()
   {
      // The rectangle is clamped before any appearance is built, so the sizes read later come from
      // the clamped bounds.
      ClampToPage();
      PdfPage3 appearance;
      // Work is done only when the annotation is locked, the owner flag is set, or the annotation
      // is dirty. Otherwise only the visibility check below runs.
      if(IsLocked() || GetOwner().zfs().rwh() || IsDirty() == true)
      {
         appearance = BuildAppearance();
         // With a lock or the owner flag, the appearance is painted directly onto the owner
         // canvas. Otherwise a freshly built form is stored in Children and the appearance key is
         // pointed at it, so later reads find the new form.
         if(IsLocked() || GetOwner().zfs().rwh() == true)
         {
            DrawAppearanceStream((DocumentCanvas)GetOwner(), appearance);
         }
         else if(appearance != null)
         {
            Children().Fill(appearance);
            GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference(Children()));
         }
      }
      if(IsVisible() == true)
      {
         DrawContent();
      }
   }

   /// <summary>
   /// Handles three cases. If a stored entry exists and no new form was built, the nested stream is
   /// wrapped and drawn. If there is no stored entry but a new form exists, or there are both, the
   /// new form is drawn. With neither, nothing is drawn.
   /// </summary>
   private void DrawAppearanceStream(DocumentCanvas canvas, PdfPage3 appearance)
   {
      PropertyBag3 dictionary;
      PdfStream2 stream;
      if(GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) == true && appearance == null)
      {
         dictionary = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
         if(dictionary != null)
         {
            dictionary = DocumentWriter2.UnwrapIndirect(dictionary.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
            if(dictionary != null)
            {
               stream = dictionary as PdfStream2;
               if(stream != null)
               {
                  // The flag passed is true only when both the page and the annotation have
                  // rotation 0.
                  appearance = new PdfPage3(stream, GetOwner().GetRotation() == Rotation2.RotateAngle0 && Rotation() == Rotation2.RotateAngle0);
               }
               if(appearance != null)
               {
                  DrawAppearance(appearance, rre(dictionary));
               }
            }
         }
         return;
      }
      if(GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) == false && appearance != null)
      {
         DrawAppearance(appearance, rre((PropertyBag3) appearance.aelt));
         return;
      }
      if(GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) == true && appearance != null)
      {
         DrawAppearance(appearance, rre((PropertyBag3) appearance.aelt));
      }
   }

   /// <summary>
   /// The graphics state is pushed first and restored after drawing, so the opacity and the
   /// placement do not leak into later page content.
   /// </summary>
   private void DrawAppearance(PdfPage3 appearance, bool keepOrientation)
   {
      PageCanvas binding = GetBinding();
      RenderContext state = GetOwner().GetCurrentRecord().PushState();
      // When the orientation is not kept, the form is marked locked and hidden for every rotation
      // except 180.
      if(!keepOrientation)
      {
         if(Rotation() != Rotation2.RotateAngle180)
         {
            appearance.SetLocked(true);
            appearance.SetHidden(true);
         }
      }
      // Opacity is written only when it is below 1, so a fully opaque stamp adds nothing to the
      // state.
      if(Opacity() < 1f)
      {
         GetOwner().GetCurrentRecord().WriteFontSize(Opacity());
      }
      RectangleF placement = rqx(__ncce2382315a208291b92788f(), (DocumentCanvas)GetOwner(), appearance, keepOrientation);
      // Drawn through the binding canvas when one exists, otherwise onto the owner's current
      // record.
      if(binding != null)
      {
         binding.DrawFormCore(appearance, placement.Location, placement.Size);
      }
      else
      {
         GetOwner().GetCurrentRecord().DrawFormCore(appearance, placement.Location, placement.Size);
      }
      GetOwner().GetCurrentRecord().RestoreState(state);
      rqx((DocumentCanvas)GetOwner(), this);
   }

   /// <summary>
   /// Returns a new form only when the classification changed and the annotation is dirty. When
   /// only the layout is dirty and a stored appearance exists, that appearance is rescaled in place
   /// and null is returned, so Draw stores nothing new.
   /// </summary>
   private PdfPage3 BuildAppearance()
   {
      PdfPage3 appearance = null;
      if(classificationChanged == true)
      {
         if(IsDirty() == true)
         {
            appearance = CreateAppearance();
         }
      }
      else if(IsDirty() == true && GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) == true)
      {
         UpdateStampLayout(__ncce2382315a208291b92788f());
      }
      return appearance;
   }

   private PdfPage3 CreateAppearance()
   {
      PageCanvas canvas;
      System.Drawing.StringFormat format;
      BezierPath path;
      PdfPage3 appearance;
      System.Drawing.Drawing2D.GraphicsPath textPath;
      RectangleF bounds;
      ColorStyle fill = new ColorStyle(GetFillColor());
      Pen2 pen = new Pen2(GetStrokeColor(), __n423304cbc5e3c86bffada9c8().aqhh());
      classification = GetClassification();
      format = new System.Drawing.StringFormat();
      format.Alignment = System.Drawing.StringAlignment.Center;
      format.LineAlignment = System.Drawing.StringAlignment.Center;
      format.FormatFlags = System.Drawing.StringFormatFlags.FitBlackBox;
      float left = 0f;
      float top = 0f;
      bounds = __ncce2382315a208291b92788f();
      float width = bounds.Width;
      bounds = __ncce2382315a208291b92788f();
      // The form covers the annotation rectangle with its origin at 0,0. The rotation matrix is
      // applied before the canvas is opened.
      appearance = new PdfPage3(new RectangleF(left, top, width, bounds.Height));
      ApplyRotationMatrix((PropertyBag3)appearance.aelt);
      canvas = appearance.GetOrCreateWriter();
      bounds = __ncce2382315a208291b92788f();
      // Maps the design space onto the rectangle. For a 260 by 56 rectangle with Approved (width
      // 126), the scale is 260/130=2 horizontally and 56/28=2 vertically.
      canvas.ApplyScale(bounds.Width / (stampWidth + 4f), bounds.Height / 28f);
      path = null;
      textPath = new System.Drawing.Drawing2D.GraphicsPath();
      // The style value 2 is FontStyle.Italic. The text outline is centred on (stampWidth/2, 15)
      // with centred alignment, which is roughly the middle of the 26-unit frame that starts at
      // y=1.
      Font stampFont = GetStampFont();
      textPath.AddString(stampText, stampFont.FontFamily, 2, stampFont.Size, new PointF(stampWidth / 2f, 15f), format);
      stampFont.Dispose();
      BezierPath outline = new BezierPath(textPath.PathPoints, textPath.PathTypes);
      textPath.Dispose();
      format.Dispose();
      path = outline;
      if(path != null)
      {
         // When opacity is below 1, painting is wrapped in its own push and pop, so the opacity
         // setting applies only to the stamp.
         if(Opacity() < 1f)
         {
            canvas.PushState();
            canvas.WriteFontSize(Opacity());
            PaintStamp(canvas, path, pen, fill);
            canvas.PopState();
         }
         else
         {
            PaintStamp(canvas, path, pen, fill);
         }
      }
      return appearance;
   }

   /// <summary>
   /// The frame starts at (2,1) and is stampWidth by 26, leaving a 2-unit horizontal margin and a
   /// 1-unit vertical margin inside the stampWidth+4 by 28 design box. The text outline is filled
   /// with the stroke colour, so the lettering matches the border.
   /// </summary>
   private void PaintStamp(PageCanvas canvas, BezierPath textOutline, Pen2 pen, CloneableNode fill)
   {
      PageCanvas target = canvas;
      System.Drawing.RectangleF frame = new System.Drawing.RectangleF(2f, 1f, stampWidth, 26f);
      int cornerRadius = 3;
      Pen2 framePen = pen;
      target.DrawRoundedRectangle(frame, cornerRadius, framePen, fill);
      canvas.FillPath((CloneableNode) new ColorStyle(GetStrokeColor()), textOutline);
   }

   /// <summary>
   /// Rescales a stored appearance without rebuilding it. The nested stream of the appearance entry
   /// is wrapped as a form, and a new Children form is set up and clipped to the rectangle. The
   /// form is then redrawn at the new size, and the appearance key is repointed at it.
   /// </summary>
   protected void UpdateStampLayout(RectangleF bounds)
   {
      PropertyBag3 dictionary;
      PdfStream2 stream;
      dictionary = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
      if(dictionary != null)
      {
         if(dictionary.ContainsKey2(StringResolver.Decode(-75685673)))
         {
            dictionary = DocumentWriter2.UnwrapIndirect(dictionary.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
         }
         else
         {
            dictionary = null;
         }
         stream = dictionary as PdfStream2;
         if(stream != null)
         {
            PdfPage3 form;
            ObjectArray2 matrix = null;
            int angle = 0;
            form = new PdfPage3(stream);
            rqx(new ShapeFormat(this));
            PageCanvas clipCanvas = Children().Fill().GetOrCreateWriter();
            float left = 0f;
            float top = 0f;
            RectangleF area = __ncce2382315a208291b92788f();
            float width = area.Width;
            area = __ncce2382315a208291b92788f();
            clipCanvas.SaveClipBounds(new RectangleF(left, top, width, area.Height));
            matrix = DocumentWriter2.UnwrapIndirect(form.aelt.GetValue(StringResolver.Decode(-75501347))) as ObjectArray2;
            // The angle is derived only when the matrix has at least six entries. Otherwise it
            // stays 0 and the upright scaling is used.
            if(matrix != null)
            {
               if(matrix.GetCount() > 5)
               {
                  MatrixTransform3 transform = new MatrixTransform3();
                  System.Drawing.Drawing2D.Matrix formMatrix = new System.Drawing.Drawing2D.Matrix(((NumericValue) matrix.GetChildren()[0]).FloatValue(), ((NumericValue) matrix.GetChildren()[1]).FloatValue(), ((NumericValue) matrix.GetChildren()[2]).FloatValue(), ((NumericValue) matrix.GetChildren()[3]).FloatValue(), ((NumericValue) matrix.GetChildren()[4]).FloatValue(), ((NumericValue) matrix.GetChildren()[5]).FloatValue());
                  transform.SetMatrix(formMatrix);
                  angle = rqx(transform);
               }
            }
            // For a quarter turn the form's width and height swap roles. With a 100 by 50
            // rectangle and a 50 by 100 form at 90 degrees, the scale is 100/100=1 by 50/50=1.
            if(angle == 90 || angle == 270)
            {
               PageCanvas rotatedCanvas = Children().Fill().GetOrCreateWriter();
               area = __ncce2382315a208291b92788f();
               float scaleX = area.Width / form.GetHeight();
               area = __ncce2382315a208291b92788f();
               rotatedCanvas.ApplyScale(scaleX, area.Height / form.GetWidth());
            }
            else
            {
               PageCanvas uprightCanvas = Children().Fill().GetOrCreateWriter();
               area = __ncce2382315a208291b92788f();
               float scaleX = area.Width / form.GetWidth();
               area = __ncce2382315a208291b92788f();
               uprightCanvas.ApplyScale(scaleX, area.Height / form.GetHeight());
            }
            // A pending rotation change rewrites the matrix from the current rotation; otherwise
            // rra is applied to the new form's dictionary.
            if(rotationChanged == true)
            {
               ApplyRotationMatrix((PropertyBag3)Children().Fill().aelt);
            }
            else
            {
               rra((PropertyBag3)Children().Fill().aelt);
            }
            Children().Fill().GetOrCreateWriter().PushState();
            if(Opacity() < 1f)
            {
               Children().Fill().GetOrCreateWriter().WriteFontSize(Opacity());
            }
            // The form is drawn at y equal to minus its height between its own push and pop.
            Children().Fill().GetOrCreateWriter().DrawForm(form, new PointF(0f, -form.GetHeight()));
            Children().Fill().GetOrCreateWriter().PopState();
            GetProperties()[StringResolver.Decode(-75574937)] = new ValueReference(Children());
         }
      }
   }

   /// <summary>
   /// Reads the four-number box entry. At rotation 0 the matrix only translates the lower-left
   /// corner to the origin; for example, box [10,20,110,60] gives [1 0 0 1 -10 -20]. The other
   /// angles rotate by a quarter or half turn and take their translation from other box values.
   /// With no box or an unlisted rotation, the matrix entry is left unchanged.
   /// </summary>
   private void ApplyRotationMatrix(PropertyBag3 dictionary)
   {
      ObjectArray2 matrix = null;
      ObjectArray2 box = dictionary.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
      if(box != null)
      {
         if(Rotation() == Rotation2.RotateAngle0)
         {
            matrix = new ObjectArray2(new float[] { 1f, 0f, 0f, 1f, (-((NumericValue) box[0]).FloatValue()), (-((NumericValue) box[1]).FloatValue()) });
         }
         else if(Rotation() == Rotation2.RotateAngle270)
         {
            matrix = new ObjectArray2(new float[] { 0f, (-1f), 1f, 0f, (-((NumericValue) box[1]).FloatValue()), ((NumericValue) box[2]).FloatValue() });
         }
         else if(Rotation() == Rotation2.RotateAngle180)
         {
            matrix = new ObjectArray2(new float[] { (-1f), 0f, 0f, (-1f), ((NumericValue) box[2]).FloatValue(), ((NumericValue) box[3]).FloatValue() });
         }
         else if(Rotation() == Rotation2.RotateAngle90)
         {
            matrix = new ObjectArray2(new float[] { 0f, 1f, (-1f), 0f, ((NumericValue) box[3]).FloatValue(), (-((NumericValue) box[0]).FloatValue()) });
         }
      }
      if(matrix != null)
      {
         dictionary[StringResolver.Decode(-75501347)] = matrix;
      }
   }

}
