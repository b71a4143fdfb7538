/*
 * Walks a list of parsed drawing instructions and paints them onto the GDI+ Graphics returned by
 * GetGraphics. Each instruction is an operator string with string operands. Render chooses one of
 * two interpreters with useDirectTransforms. The default one keeps matrices on the DrawingStyle
 * stack and composes them with the top offset only when it paints. The direct one applies
 * translate, scale and rotate calls straight to the Graphics under a fixed page offset. Both share
 * the style stack, the savedStates stack of GraphicsState tokens, the current shape, the cursor
 * and the opacity flags, so save and restore instructions must pair up. Any exception ends the
 * walk and is appended to the colour scheme log.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;

internal sealed partial class PageRenderer4
{
    /// <summary>
    /// Interprets every instruction of either nodeContent or cache, in order, with one of two
    /// branches chosen by useDirectTransforms. The method returns nothing: its effects are the
    /// drawing on the Graphics and the changes to renderer fields such as the style stack, the
    /// cursor, the current shape and the opacity flags. An exception thrown anywhere in the loop
    /// stops the remaining instructions and is logged, so one bad instruction drops the rest of the
    /// page. Only a transform error in the direct branch is caught per instruction.
    /// </summary>
    public void Render()
    {
        // This is the default branch. It builds matrices with the style-stack helpers and sets the
        // Graphics transform just before each paint, instead of stacking GDI+ transforms one after
        // another.
        if (!useDirectTransforms)
        {
            // This catch covers the whole instruction loop, so a parse or cast failure in any
            // instruction skips everything after it, including the reset of isBuildingNodes at the
            // end.
            try
            {
                // invisibleText lives only for this call. It is set when the text render mode is 3
                // and cleared by Q. While it is set, several colour operators skip changing the
                // visible colour, so text meant to be hidden stays transparent.
                bool invisibleText = false;
                // The instructions being built as nodes take priority over the cached page
                // content. A null list renders nothing and leaves isBuildingNodes unchanged.
                ChildList2 content = isBuildingNodes ? nodeContent : cache;
                if (content != null)
                {
                    // Count is read again on every pass. The index is also used to look ahead at
                    // the next instruction and to scan forward and backward from the current one.
                    for (int index = 0; index < content.GetChildren().Count; index++)
                    {
                        // These look-ahead results are reset for every instruction. Only the
                        // single-operand case below fills them in, and only the colour branch
                        // later in the same pass reads them, so nothing from them carries over to
                        // the next instruction.
                        bool hasOtherShape = false;
                        bool hasRectangle = false;
                        string rectangleWidth = null;
                        int operandCount = 0;
                        int searchEnd = 0;
                        int searchStart = 0;
                        string otherWidth = null;
                        string opText = content.GetChildren()[index].GetOperator();
                        string[] operands = content.GetChildren()[index].GetOperands();
                        // Every character listed in ignoredChars is stripped from the operator
                        // before any comparison. The forward scan below still compares the raw
                        // GetOperator values, so a neighbouring instruction whose operator
                        // contains an ignored character will not match there.
                        foreach (char ignored in ignoredChars)
                        {
                            if (opText.Contains(ignored.ToString()))
                            {
                                opText = opText.Replace(ignored.ToString(), string.Empty);
                            }
                        }
                        // The look-ahead only runs for this colour operator when it has exactly
                        // one operand. operandCount stays 0 for every other instruction, and that
                        // value disables the outline configuration in the colour branch.
                        if (opText == StringResolver.Decode(-75525696))
                        {
                            operandCount = operands.Length;
                            if (operandCount == 1)
                            {
                                // The scan goes forward from the current instruction to the first
                                // one with the end operator and then stops, so only the nearest
                                // one counts. If none exists, searchEnd ends equal to Count, and
                                // the bound check in the colour branch rejects that case.
                                for (searchEnd = index; searchEnd < content.GetChildren().Count; searchEnd++)
                                {
                                    if (content.GetChildren()[searchEnd].GetOperator() == StringResolver.Decode(-75684961))
                                    {
                                        // Between the current instruction and that end operator,
                                        // the first of the two shape operators found wins. Its
                                        // third operand is kept as the width string. When neither
                                        // is found, searchStart ends at searchEnd, which points at
                                        // the end operator, so the shape test in the colour branch
                                        // fails.
                                        for (searchStart = index; searchStart < searchEnd; searchStart++)
                                        {
                                            if (content.GetChildren()[searchStart].GetOperator() == StringResolver.Decode(-75526144))
                                            {
                                                // GetOperands()[2] is read without a length check. A
                                                // shape instruction with fewer than three operands
                                                // throws here, and the outer catch ends the render.
                                                rectangleWidth = content.GetChildren()[searchStart].GetOperands()[2];
                                                hasRectangle = true;
                                                break;
                                            }
                                            if (content.GetChildren()[searchStart].GetOperator() == StringResolver.Decode(-75684914))
                                            {
                                                otherWidth = content.GetChildren()[searchStart].GetOperands()[2];
                                                hasOtherShape = true;
                                                break;
                                            }
                                        }
                                        break;
                                    }
                                }
                            }
                        }

                        // key is the trimmed operator used for dispatch. Some branches below
                        // compare the untrimmed opText instead, so surrounding whitespace matters
                        // there.
                        string key = opText.Trim();

                        // This branch opens a marked section, with the tag in the second operand.
                        // A tag that featureFlags maps to false switches on isMeasured. Once
                        // isMeasured is on, every opening instruction, nested ones included, adds
                        // one to lineCount. For example, a false-flagged tag gives lineCount 1; a
                        // nested opening makes it 2; two closings bring it to 0 and switch
                        // isMeasured off. An opening seen while isMeasured is off and whose tag is
                        // not false-flagged is not counted at all.
                        if (key == StringResolver.Decode(-75525930))
                        {
                            // With fewer than two operands there is no tag to look up, so the
                            // instruction is ignored and does not raise lineCount.
                            if (operands.Length <= 1)
                            {
                                continue;
                            }
                            // A fixed substring from StringResolver is removed from the tag before
                            // lookup, so the featureFlags keys must be stored without it. A tag
                            // missing from featureFlags never switches isMeasured on.
                            string tag = operands[1].Replace(StringResolver.Decode(-75671065), string.Empty);
                            if (featureFlags.ContainsKey(tag) && !featureFlags[tag])
                            {
                                isMeasured = true;
                            }
                            if (isMeasured)
                            {
                                lineCount++;
                            }
                            continue;
                        }
                        // This branch closes a marked section. lineCount never drops below zero,
                        // and isMeasured is cleared as soon as the count reaches zero. A stray
                        // closing instruction with no opening is therefore harmless, and it also
                        // clears isMeasured.
                        if (key == StringResolver.Decode(-75526080))
                        {
                            if (lineCount > 0)
                            {
                                lineCount--;
                            }
                            if (lineCount <= 0)
                            {
                                isMeasured = false;
                            }
                            continue;
                        }
                        // Save-state operator. The new DrawingStyle copies the listed fields from
                        // the current top of the stack; ToArray()[0] on a Stack is the most
                        // recently pushed item. Fields not copied here start at their defaults in
                        // the new style. The GDI+ state token is pushed in step so that Q can undo
                        // clip and transform changes together with the style.
                        if (key == "q")
                        {
                            DrawingStyle style = new DrawingStyle();
                            if (GraphicsStack.Count > 0)
                            {
                                DrawingStyle top = GraphicsStack.ToArray()[0];
                                style.Anchor = top.Anchor;
                                style.Opacity = top.Opacity;
                                style.Pivot = top.Pivot;
                                style.Handle = top.Handle;
                                style.Guide = top.Guide;
                                style.Transform = top.Transform;
                                style.Zoom = top.Zoom;
                                style.Layer = top.Layer;
                                style.Marker = top.Marker;
                                style.SetHighlightBrush(top.OffsetX());
                                style.SetShadowBrush(top.OffsetY());
                                style.Contrast = top.Contrast;
                                style.Brightness = top.Brightness;
                                style.SetOutlineStyle(top.OutlineStyle());
                            }
                            // saveDepth follows the save nesting only while UseAlphaBrush is on,
                            // and Q decrements it under the same condition, so the two stay
                            // balanced only if UseAlphaBrush does not change in between.
                            if (UseAlphaBrush)
                            {
                                saveDepth++;
                            }
                            GraphicsStack.Push(style);
                            savedStates.Push(GetGraphics().Save());
                            continue;
                        }
                        // Restore-state operator. Popping an empty GraphicsStack throws
                        // InvalidOperationException, and the outer catch then ends the render, so
                        // content with more Q than q instructions loses everything after the extra
                        // Q.
                        if (key == "Q")
                        {
                            if (UseAlphaBrush)
                            {
                                saveDepth--;
                            }
                            GraphicsStack.Pop();
                            // The count check is needed because the transform and text-end
                            // branches also pop savedStates. The token stack can therefore run
                            // shorter than the style stack, and restoring without a token must be
                            // skipped rather than throw.
                            if (savedStates.Count > 0)
                            {
                                GetGraphics().Restore(savedStates.Pop());
                            }
                            // Clearing these flags on every restore confines the outline path, the
                            // opacity tracking and hidden text to the save level where they were
                            // set.
                            outlinePath = null;
                            fillUsesOpacity = false;
                            zeroAlphaPending = false;
                            invisibleText = false;
                            continue;
                        }
                        // Text render mode operator. The mode number is recorded before the
                        // clip-path skip, so later branches see it even when the brush changes
                        // below are skipped. int.Parse rejects a fractional operand such as "3.0"
                        // with an exception, which ends the render.
                        if (key == StringResolver.Decode(-75525738))
                        {
                            textRenderMode = int.Parse(operands[0]);
                            if (HasClipPath)
                            {
                                continue;
                            }
                            // Mode 3 hides text. The current brushes are kept in savedShadowBrush
                            // and savedHighlightBrush, both styles are set to a transparent brush,
                            // and invisibleText blocks later colour changes until Q.
                            if (float.Parse(operands[0]) == 3f)
                            {
                                savedShadowBrush = GetTopLayer().ShadowBrush();
                                savedHighlightBrush = GetTopLayer().HighlightBrush();
                                GetTopLayer().SetFillStyle(new SolidBrush(Color.Transparent));
                                GetTopLayer().SetOutlineStyle(new SolidBrush(Color.Transparent));
                                invisibleText = true;
                                continue;
                            }
                            // Texture and linear gradient brushes are left alone. Only the
                            // remaining brushes are tested for full transparency and then
                            // replaced, so a visible mode after mode 3 brings back the colour that
                            // was saved.
                            if (GetTopLayer().ShadowBrush() != null && !(GetTopLayer().ShadowBrush() is TextureBrush) && !(GetTopLayer().ShadowBrush() is LinearGradientBrush))
                            {
                                // Both forms are tested because a System.Drawing Color comparison
                                // also compares the known-colour identity. Color.Transparent and
                                // Color.FromArgb(0, 255, 255, 255) have the same ARGB value but
                                // are not equal.
                                if (new Pen(GetTopLayer().ShadowBrush()).Color == Color.Transparent || new Pen(GetTopLayer().ShadowBrush()).Color == Color.FromArgb(0, 255, 255, 255))
                                {
                                    // If no brush was saved by an earlier mode 3, black is used,
                                    // so text hidden by transparency becomes visible in a default
                                    // colour.
                                    GetTopLayer().SetFillStyle(savedShadowBrush != null ? savedShadowBrush : new SolidBrush(Color.Black));
                                }
                            }
                            if (GetTopLayer().HighlightBrush() != null && !(GetTopLayer().HighlightBrush() is TextureBrush) && !(GetTopLayer().HighlightBrush() is LinearGradientBrush)
                                && (new Pen(GetTopLayer().HighlightBrush()).Color == Color.Transparent || new Pen(GetTopLayer().HighlightBrush()).Color == Color.FromArgb(0, 255, 255, 255)))
                            {
                                GetTopLayer().SetOutlineStyle(savedHighlightBrush != null ? savedHighlightBrush : new SolidBrush(Color.Black));
                            }
                            continue;
                        }
                        // Six-operand transform operator. ApplyTransformParts records the parts in
                        // renderer state. The Graphics is then given a single save slot for this
                        // kind of transform: while isWrapping is true, the previous save is
                        // restored first. This way successive transforms replace each other
                        // instead of piling up saves, and the text-end branch pops exactly one
                        // token.
                        if (key == StringResolver.Decode(-75525735))
                        {
                            // ParseNumber is used here instead of float.Parse, so the numeric
                            // format accepted is whatever that helper allows. The direct branch
                            // parses the same operands with float.Parse.
                            float m11 = ParseNumber(operands[0]);
                            float m12 = ParseNumber(operands[1]);
                            float m21 = ParseNumber(operands[2]);
                            float m22 = ParseNumber(operands[3]);
                            float dx = ParseNumber(operands[4]);
                            float dy = ParseNumber(operands[5]);
                            ApplyTransformParts(m11, m12, m21, m22, dx, dy);
                            if (isWrapping)
                            {
                                GetGraphics().Restore(savedStates.Pop());
                            }
                            savedStates.Push(GetGraphics().Save());
                            // The m12, m21 and dy terms are negated to map the y-up content
                            // coordinates onto the y-down GDI+ surface. For example, operands 1 0
                            // 0 1 10 20 give Matrix(1, 0, 0, 1, 10, -20), which moves drawing 10
                            // units right and 20 units up on the page.
                            GetGraphics().MultiplyTransform(new Matrix(m11, -m12, -m21, m22, dx, -dy));
                            SetCursorPosition((PointF)new PointD(0d, 0d));
                            isWrapping = true;
                            continue;
                        }
                        // Six-operand text matrix operator. BuildMatrix turns the numbers into the
                        // top style's matrix, and the painting branches compose that matrix with
                        // the top offset. The unchanged numbers are also kept in textMatrix, which
                        // the shading branch checks for negative first and sixth elements.
                        if (key == StringResolver.Decode(-75668017))
                        {
                            float m11 = ParseNumber(operands[0]);
                            float m12 = ParseNumber(operands[1]);
                            float m21 = ParseNumber(operands[2]);
                            float m22 = ParseNumber(operands[3]);
                            float dx = ParseNumber(operands[4]);
                            float dy = ParseNumber(operands[5]);
                            SetTopMatrix(BuildMatrix(m11, m12, m21, m22, dx, dy));
                            textMatrix = new Matrix(m11, m12, m21, m22, dx, dy);
                            continue;
                        }
                        // Text begin. Scale and pivot are reset to identity and the cursor goes
                        // back to the origin. PendingNewLine is set for whatever helper reads it
                        // next.
                        if (key == StringResolver.Decode(-75525901))
                        {
                            AffineTransform identity = AffineTransform.Identity();
                            SetTopScale(identity);
                            SetTopPivot(identity);
                            PendingNewLine = true;
                            SetCursorPosition(PointF.Empty);
                            continue;
                        }
                        // Text end. The tokens are popped in reverse order of pushing. The
                        // horizontal-scale save made by the quote operator sits above the
                        // transform save, so it must be restored first. Restoring them in the
                        // other order would leave the wrong clip and transform in place.
                        if (key == StringResolver.Decode(-75526050))
                        {
                            SetCursorPosition(PointF.Empty);
                            if (textScaleSaved)
                            {
                                textScaleSaved = false;
                                GetGraphics().Restore(savedStates.Pop());
                            }
                            if (isWrapping)
                            {
                                GetGraphics().Restore(savedStates.Pop());
                                isWrapping = false;
                            }
                            // Render mode 2 is kept only when the next instruction is the one
                            // operator named here. Otherwise the mode returns to 0. When this is
                            // the last instruction, the mode is left unchanged.
                            if (textRenderMode == 2 && content.GetChildren().Count > index + 1 && content.GetChildren()[index + 1].GetOperator() != StringResolver.Decode(-75685716))
                            {
                                textRenderMode = 0;
                            }
                            continue;
                        }
                        // Next-line operator. It is skipped inside a hidden marked section.
                        // Otherwise the transform is reset before AdvanceLine moves the cursor.
                        if (key == StringResolver.Decode(-75525800))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            ResetTransform();
                            AdvanceLine();
                            continue;
                        }
                        // Text-showing operator, handled by EmitCharRun. It is also skipped when
                        // the top layer width is exactly 0, so nothing is drawn at zero size.
                        if (key == StringResolver.Decode(-75525317))
                        {
                            if (isMeasured || GetTopLayerWidth() == 0f)
                            {
                                continue;
                            }
                            EmitCharRun(operands, opText);
                            continue;
                        }
                        // Second text-showing operator, handled by RenderTextRun. It is skipped
                        // only inside a hidden marked section.
                        if (key == StringResolver.Decode(-75525342))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            RenderTextRun(operands, opText);
                            continue;
                        }
                        // Quote operator. It resets the transform, applies a fresh line transform
                        // through SetTopRotation, and then emits the run. This branch does not
                        // test isMeasured, so quoted text is drawn even inside a hidden marked
                        // section.
                        if (key == "'")
                        {
                            ResetTransform();
                            AffineTransform lineTransform = BuildLineTransform(false);
                            SetTopRotation(lineTransform);
                            GetTopOffset();
                            // An indent width other than 100 is a percentage scale along x. The
                            // Graphics is saved and scaled, and textScaleSaved makes the text-end
                            // branch pop that save. The cursor x is divided by the same factor so
                            // the point still lands in the same page position. For example, width
                            // 50 with cursor x 30 gives scale 0.5 and x 60, and 60 × 0.5 is 30.
                            if (GetIndentWidth() != 100f)
                            {
                                savedStates.Push(GetGraphics().Save());
                                GetGraphics().ScaleTransform(GetIndentWidth() / 100f, 1f);
                                textScaleSaved = true;
                                float scaledX = GetCursorPosition().X / (GetIndentWidth() / 100f);
                                SetCursorPosition(new PointF(scaledX, GetCursorPosition().Y));
                            }
                            EmitTextRun(operands, opText);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525749))
                        {
                            ParseOffsetOperands(operands);
                            continue;
                        }
                        // Text move operator. The y operand is subtracted because cursor y grows
                        // downward on the surface. ApplyTextOffset then applies the same operands
                        // to the renderer's text state.
                        if (key == StringResolver.Decode(-75759538))
                        {
                            float newX = GetCursorPosition().X + ParseNumber(operands[0]);
                            SetCursorPosition(new PointF(newX, GetCursorPosition().Y - ParseNumber(operands[1])));
                            ApplyTextOffset(operands);
                            continue;
                        }
                        // Same cursor move as the previous operator, followed by ApplyTranslation
                        // with the raw operand values. The sign flip is therefore applied only to
                        // the cursor, not to the translation.
                        if (key == StringResolver.Decode(-75525646))
                        {
                            float newX = GetCursorPosition().X + ParseNumber(operands[0]);
                            SetCursorPosition(new PointF(newX, GetCursorPosition().Y - ParseNumber(operands[1])));
                            ApplyTranslation(ParseNumber(operands[0]), ParseNumber(operands[1]));
                            continue;
                        }
                        // MoveTextNegated receives the single parsed operand. The helper decides
                        // the direction.
                        if (key == StringResolver.Decode(-75525760))
                        {
                            MoveTextNegated(ParseNumber(operands[0]));
                            continue;
                        }
                        // The spacing and leading operators pass their operands straight to
                        // setters; no validation happens here.
                        if (key == StringResolver.Decode(-75525724))
                        {
                            SetWordSpacing(operands);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525659))
                        {
                            SetLeading(operands);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525699))
                        {
                            SetCharSpacing(operands);
                            continue;
                        }
                        // The colour operators share a pattern. They do nothing while a clip path
                        // is active. lastAlpha takes the layer value this kind of colour uses. A
                        // zero alpha after an opacity state has been applied sets
                        // zeroAlphaPending. FontArgs and FontName keep the last colour operands
                        // and colour-space name so the state operator can re-resolve the colour
                        // when the alpha changes.
                        if (key == StringResolver.Decode(-75526119))
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            // ResolveColor receives the operands, a fixed role string and a fixed
                            // space-name string. The same space name is then stored in FontName,
                            // so a later re-resolution uses the same space.
                            SetStrokeColor(ResolveColor(operands, StringResolver.Decode(-75566750), StringResolver.Decode(-75501184)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75501184);
                            continue;
                        }
                        // Two operator spellings share this branch. A pattern fill style takes
                        // priority and parses the operands against resources. Otherwise the
                        // operand count decides: four operands set a fill colour, one sets a
                        // stroke pattern, and any other count sets a stroke colour unless text is
                        // hidden. For example, "0 0 0 1" has four operands and goes to
                        // SetFillColor. This branch never updates FontArgs, so the state operator
                        // cannot re-resolve these colours.
                        if (key == StringResolver.Decode(-75526108) || key == StringResolver.Decode(-75525686))
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            if (GetTopLayer().FillStyle() != null)
                            {
                                AddBrushStroke(GetTopLayer().FillStyle().Parse(operands, resources));
                                continue;
                            }
                            // The check compares the untrimmed opText, so an operator padded with
                            // whitespace skips both count branches and reaches the generic stroke
                            // colour.
                            if ((opText == StringResolver.Decode(-75525686) || opText == StringResolver.Decode(-75526108)) && operands.Length == 4)
                            {
                                SetFillColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501238)));
                                continue;
                            }
                            if ((opText == StringResolver.Decode(-75525686) || opText == StringResolver.Decode(-75526108)) && operands.Length == 1)
                            {
                                SetStrokePattern(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75500866)));
                                continue;
                            }
                            if (invisibleText)
                            {
                                continue;
                            }
                            SetStrokeColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501184)));
                            continue;
                        }
                        // This operator and the next resolve their operand as a resource through
                        // ResolveOperator and add it as a fill element or a stroke element. Like
                        // the other colour operators, they record lastAlpha first.
                        if (key == StringResolver.Decode(-75525986))
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            AddFillElement(ResolveOperator(operands));
                            continue;
                        }
                        if (key == StringResolver.Decode(-75526015))
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            AddStrokeElement(ResolveOperator(operands));
                            continue;
                        }
                        // Operator "k". The colour is resolved with the role and space strings
                        // given and applied as the fill colour. Its operands are kept for
                        // re-resolution.
                        if (key == "k")
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            ApplyFillColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501238)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75501238);
                            continue;
                        }
                        // Operator "K". It reads the leading alpha and passes a different role
                        // string to ResolveColor than "k" does. The result goes to SetFillColor,
                        // and FontName is given the same space name as "k".
                        if (key == "K")
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            SetFillColor(ResolveColor(operands, StringResolver.Decode(-75566750), StringResolver.Decode(-75501238)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75501238);
                            continue;
                        }
                        // The colour is applied only while text is visible. FontArgs and FontName
                        // are updated either way, so ending hidden mode and changing opacity can
                        // still bring this colour back.
                        if (key == StringResolver.Decode(-75526122))
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            if (!invisibleText)
                            {
                                ApplyStrokeColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501184)));
                            }
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75501184);
                            continue;
                        }
                        // This branch shares one spelling with the operator that triggers the
                        // look-ahead. It mirrors the earlier two-spelling branch: an outline
                        // pattern style has priority, then four operands give a fill colour, one
                        // gives a fill pattern, and anything else gives a stroke colour unless
                        // text is hidden.
                        if (key == StringResolver.Decode(-75526083) || key == StringResolver.Decode(-75525696))
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            // The outline style is configured only when the look-ahead for this
                            // same instruction found its end operator. The scan must also have
                            // stopped on one of the two shape operators, and a width string must
                            // have been captured. Configure receives the two shape flags and the
                            // rectangle width. otherWidth is only used to allow the call and is
                            // not passed on.
                            if (GetTopLayer().OutlineStyle() != null && operandCount == 1 && searchEnd < content.GetChildren().Count && searchStart < content.GetChildren().Count
                                && content.GetChildren()[searchEnd].GetOperator() == StringResolver.Decode(-75684961))
                            {
                                if (content.GetChildren()[searchStart].GetOperator() == StringResolver.Decode(-75526144) || content.GetChildren()[searchStart].GetOperator() == StringResolver.Decode(-75684914))
                                {
                                    if (rectangleWidth != null || otherWidth != null)
                                    {
                                        GetTopLayer().OutlineStyle().Configure(hasRectangle, hasOtherShape, rectangleWidth);
                                    }
                                }
                            }
                            // textureHeight is reset on every pattern fill. It is then set again
                            // only when the outline style is a PathPaintSource whose parent is a
                            // TextureFillRenderer, so a non-texture pattern leaves it at 0.
                            if (GetTopLayer().OutlineStyle() != null)
                            {
                                textureHeight = 0;
                                AddBrushFill(GetTopLayer().OutlineStyle().Parse(operands, resources));
                                PathPaintSource pathSource = GetTopLayer().OutlineStyle() as PathPaintSource;
                                if (pathSource != null)
                                {
                                    TextureFillRenderer textureRenderer = pathSource.GetParent() as TextureFillRenderer;
                                    if (textureRenderer != null)
                                    {
                                        textureHeight = textureRenderer.Height();
                                    }
                                }
                                continue;
                            }
                            // The operand-count checks use the untrimmed opText, as in the
                            // matching branch above.
                            if ((opText == StringResolver.Decode(-75525696) || opText == StringResolver.Decode(-75526083)) && operands.Length == 4)
                            {
                                ApplyFillColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501238)));
                                continue;
                            }
                            if ((opText == StringResolver.Decode(-75526083) || opText == StringResolver.Decode(-75525696)) && operands.Length == 1)
                            {
                                ApplyFillPattern(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75500866)));
                                continue;
                            }
                            if (invisibleText)
                            {
                                continue;
                            }
                            ApplyStrokeColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501184)));
                            continue;
                        }
                        // Operator "g". It sets a fill pattern from one resolved colour and
                        // records the operands and the space name for re-resolution.
                        if (key == "g")
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            ApplyFillPattern(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75500866)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75500866);
                            continue;
                        }
                        // Operator "G". Unlike the other colour operators, it stores lastAlpha
                        // before the clip-path check, so lastAlpha changes even when the colour is
                        // skipped.
                        if (key == "G")
                        {
                            lastAlpha = GetLayerLeading();
                            if (HasClipPath)
                            {
                                continue;
                            }
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            SetStrokePattern(ResolveColor(operands, StringResolver.Decode(-75566750), StringResolver.Decode(-75500866)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75500866);
                            continue;
                        }
                        // Element reference operator. It is skipped in hidden sections. While node
                        // lists are being built it goes to RenderShapeElement; otherwise
                        // RenderElementReference draws the referenced element.
                        if (key == StringResolver.Decode(-75525979))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            if (isBuildingNodes)
                            {
                                RenderShapeElement(operands);
                                continue;
                            }
                            RenderElementReference(operands);
                            continue;
                        }
                        // Rectangle operator. In render mode 3, with brushes saved, the saved
                        // brushes are put back first so the rectangle is drawn with them instead
                        // of the transparent text brushes.
                        if (key == StringResolver.Decode(-75526144))
                        {
                            if (isMeasured || HasClipPath)
                            {
                                continue;
                            }
                            if (textRenderMode == 3 && savedHighlightBrush != null)
                            {
                                GetTopLayer().SetFillStyle(savedShadowBrush);
                                GetTopLayer().SetOutlineStyle(savedHighlightBrush);
                            }
                            // rectBeforeClip is only ever set to true in this branch. Once a
                            // rectangle has been followed directly by the end operator, later
                            // rectangles under a top matrix whose first and third elements are
                            // both zero are skipped as well.
                            if (index + 1 < content.GetChildren().Count && content.GetChildren()[index + 1].GetOperator() == StringResolver.Decode(-75684961))
                            {
                                rectBeforeClip = true;
                            }
                            if (GetTopMatrix().Elements[0] == 0f && GetTopMatrix().Elements[2] == 0f && rectBeforeClip)
                            {
                                continue;
                            }
                            DrawRectangle(operands);
                            continue;
                        }
                        // Dash operator. The operands are stored in pendingDashPattern for later
                        // strokes, unless the first operand equals or contains one of two fixed
                        // strings. In that case the previous pending pattern stays.
                        if (key == "d")
                        {
                            if (operands[0] != StringResolver.Decode(-75654288) && !operands[0].Contains(StringResolver.Decode(-75673153)))
                            {
                                pendingDashPattern = operands;
                            }
                            continue;
                        }
                        // The glyph origin is taken from two parsed operands, with no other
                        // effect.
                        if (key == StringResolver.Decode(-75525993))
                        {
                            glyphOrigin = new Point2D3(ParseNumber(operands[0]), ParseNumber(operands[1]));
                            continue;
                        }
                        // SpaceMatrix is rebuilt from six parsed operands. Fewer operands throw,
                        // which ends the render.
                        if (key == StringResolver.Decode(-75525972))
                        {
                            SpaceMatrix = new AffineTransform(ParseNumber(operands[0]), ParseNumber(operands[1]), ParseNumber(operands[2]), ParseNumber(operands[3]), ParseNumber(operands[4]), ParseNumber(operands[5]));
                            continue;
                        }
                        // Graphics-state operator. Its operand is a resource name whose first
                        // character is dropped before lookup; for example, "/G1" is looked up as
                        // "G1". An unknown name leaves the state unchanged. zeroAlphaPending is
                        // cleared beforehand in any case.
                        if (key == StringResolver.Decode(-75526043))
                        {
                            if (HasClipPath)
                            {
                                continue;
                            }
                            zeroAlphaPending = false;
                            if (!resources.ContainsResource(operands[0].Substring(1)))
                            {
                                continue;
                            }
                            int stateType = 0;
                            string blendName = null;
                            bool visible = true;
                            // The resource is cast with "as" and then used directly. A resource of
                            // another type gives a null and then a NullReferenceException, which
                            // ends the render.
                            PropertyBag3 state = (resources[operands[0].Substring(1)] as GraphicsRenderer).Content();
                            // The state type is read as an integer. Together with a blend name or
                            // a mask entry, type 1 sets the group mask and named blend flags
                            // below.
                            if (state.ContainsKey2(StringResolver.Decode(-75586036)))
                            {
                                stateType = (state.GetValue(StringResolver.Decode(-75586036)) as NumericValue).IntValue();
                            }
                            if (state.ContainsKey2(StringResolver.Decode(-75601721)))
                            {
                                isClipped = true;
                            }
                            if (state.ContainsKey2(StringResolver.Decode(-75574262)))
                            {
                                // visible takes the value returned by IsHidden on the entry. That
                                // value then decides, together with UseAlphaBrush, whether the
                                // second alpha value is applied.
                                visible = (state.GetValue(StringResolver.Decode(-75574262)) as AnnotationItem).IsHidden();
                            }
                            bool alphaIsZero = false;
                            // The zero-alpha check runs before the new values are applied and
                            // again after. A colour is re-resolved when either the old or the new
                            // layer alpha is zero.
                            if (GetLayerLeading() == 0f || GetLayerLineSpacing() == 0f)
                            {
                                alphaIsZero = true;
                            }
                            // The blend entry is checked first. Because the branches are chained
                            // with else-if, a state that has a blend entry never applies its alpha
                            // values or mask entries in this branch.
                            if (state.ContainsKey2(StringResolver.Decode(-75586022)))
                            {
                                PdfName name = state.GetValue(StringResolver.Decode(-75586022)) as PdfName;
                                if (name != null)
                                {
                                    blendName = name.GetName();
                                }
                                else
                                {
                                    // A blend value that is not a direct name is treated as a
                                    // reference. A value of any other type gives null from the
                                    // cast and throws on GetValue.
                                    name = (state.GetValue(StringResolver.Decode(-75586022)) as ValueReference).GetValue() as PdfName;
                                    if (name != null)
                                    {
                                        blendName = name.GetName();
                                    }
                                }
                            }
                            else if (state.ContainsKey2(StringResolver.Decode(-75519493)) || state.ContainsKey2(StringResolver.Decode(-75626377)))
                            {
                                if (state.ContainsKey2(StringResolver.Decode(-75519493)))
                                {
                                    SetLayerLeading((state.GetValue(StringResolver.Decode(-75519493)) as NumericValue).FloatValue());
                                }
                                if (state.ContainsKey2(StringResolver.Decode(-75626377)))
                                {
                                    // Both arms apply the same value. The net rule is that the
                                    // second alpha is applied unless the entry is not visible
                                    // while UseAlphaBrush is on.
                                    if (visible)
                                    {
                                        SetLayerLineSpacing((state.GetValue(StringResolver.Decode(-75626377)) as NumericValue).FloatValue());
                                    }
                                    else if (!UseAlphaBrush)
                                    {
                                        SetLayerLineSpacing((state.GetValue(StringResolver.Decode(-75626377)) as NumericValue).FloatValue());
                                    }
                                }
                                if (GetLayerLeading() == 0f || GetLayerLineSpacing() == 0f)
                                {
                                    alphaIsZero = true;
                                }
                                // When alpha is zero, the last recorded colour is resolved again
                                // from FontArgs and FontName under the new layer values. This
                                // happens only for the brushes that exist, so a colour set before
                                // the opacity change picks up the new alpha.
                                if (alphaIsZero)
                                {
                                    if (GetStrokeBrush() != null && FontArgs != null && FontName != null)
                                    {
                                        lastAlpha = GetLayerLineSpacing();
                                        ApplyColorBrush(ResolveColor(FontArgs, StringResolver.Decode(-75586029), FontName));
                                    }
                                    if (GetFillBrush() != null && FontArgs != null && FontName != null)
                                    {
                                        lastAlpha = GetLayerLeading();
                                        SetColorStroke(ResolveColor(FontArgs, StringResolver.Decode(-75586014), FontName));
                                    }
                                }
                                // From here until Q, any colour operator that meets a zero layer
                                // alpha sets zeroAlphaPending.
                                fillUsesOpacity = true;
                            }
                            else if (state.ContainsKey2(StringResolver.Decode(-75759432)))
                            {
                                // The mask check applies only when there is no blend or alpha
                                // entry, the state type is 1, and the mask value, with a fixed
                                // substring removed, equals a fixed string.
                                if (state.GetValue(StringResolver.Decode(-75759432)).ToString().Replace(StringResolver.Decode(-75671065), string.Empty) == StringResolver.Decode(-75517994) && stateType == 1)
                                {
                                    hasGroupMask = true;
                                }
                            }
                            else if (stateType == 1 && state.ContainsKey2(StringResolver.Decode(-75527449))
                                && state.GetValue(StringResolver.Decode(-75527449)).ToString().Replace(StringResolver.Decode(-75671065), string.Empty) == StringResolver.Decode(-75622588))
                            {
                                hasGroupMask = true;
                            }
                            // hasNamedBlend needs both state type 1 and a blend name equal to a
                            // fixed string. It is not cleared here when a later state does not
                            // meet that test.
                            if (stateType == 1 && blendName == StringResolver.Decode(-75687442))
                            {
                                hasNamedBlend = true;
                            }
                            continue;
                        }
                        // Close, fill and stroke, in two fill-rule spellings. The subpath is
                        // closed first. The top matrix is then composed with the top offset, and
                        // the result becomes the Graphics transform in pixel units. The path is
                        // built with an identity transform because the Graphics already holds the
                        // mapping.
                        if (key == "b" || key == StringResolver.Decode(-75525807))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            if (currentSubpath != null)
                            {
                                currentSubpath.SetIsEnabled(true);
                            }
                            AffineTransform offset = GetTopOffset();
                            Matrix topMatrix = GetTopMatrix();
                            AffineTransform combined = new AffineTransform(topMatrix.Elements[0], topMatrix.Elements[1], topMatrix.Elements[2], topMatrix.Elements[3], topMatrix.OffsetX, topMatrix.OffsetY) * offset;
                            Matrix combinedMatrix = new Matrix((float)combined.M11(), (float)combined.M12(), (float)combined.M21(), (float)combined.M22(), (float)combined.M31(), (float)combined.M32());
                            // Multiplying a new identity Matrix by combinedMatrix gives an
                            // independent copy to assign to the Graphics.
                            Matrix pathMatrix = new Matrix();
                            pathMatrix.Multiply(combinedMatrix);
                            GetGraphics().PageUnit = GraphicsUnit.Pixel;
                            GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                            GetGraphics().Transform = pathMatrix;
                            GraphicsPath path = BuildGraphicsPath(currentShape, new AffineTransform(1d, 0d, 0d, 1d, 0d, 0d));
                            // The stroke pen is made from GetFillBrush, or black when there is
                            // none. Its width is the current line width kept in the top layer
                            // ascent.
                            Pen pen = new Pen(GetFillBrush() == null ? new SolidBrush(Color.Black) : GetFillBrush());
                            pen.Width = GetTopLayerAscent();
                            // The fill rule comes from comparing the trimmed operator with one
                            // fixed spelling: that spelling gives Winding and the other gives
                            // Alternate. FillPathWithStyle then receives the style string that
                            // matches the chosen rule.
                            if (opText.Trim() == StringResolver.Decode(-75685341))
                            {
                                path.FillMode = FillMode.Winding;
                            }
                            else
                            {
                                path.FillMode = FillMode.Alternate;
                            }
                            // The fill goes in before DrawPath, so the outline is painted over the
                            // fill edge.
                            if (GetStrokeBrush() != null)
                            {
                                GetGraphics().FillPath(new Pen(GetStrokeBrush()).Brush, path);
                            }
                            if (path.FillMode == FillMode.Alternate)
                            {
                                FillPathWithStyle(StringResolver.Decode(-75501221));
                            }
                            else
                            {
                                FillPathWithStyle(StringResolver.Decode(-75566736));
                            }
                            GetGraphics().DrawPath(pen, path);
                            // After painting, the bounds are cleared and a new empty shape is
                            // started, so the next path does not reuse these segments.
                            SetBounds(RectangleF.Empty);
                            currentShape = new ShapeCollection3();
                            currentSubpath = null;
                            continue;
                        }
                        // Fill and stroke without closing. Unlike the close variant, it saves and
                        // restores the Graphics transform and page unit around the paint. It fills
                        // with black when there is no stroke brush, and it never calls
                        // FillPathWithStyle.
                        if (key == "B" || key == StringResolver.Decode(-75525778))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            Pen pen;
                            if (GetFillBrush() != null)
                            {
                                pen = new Pen(GetFillBrush());
                            }
                            else
                            {
                                pen = new Pen(Color.Black);
                            }
                            pen.Width = GetTopLayerAscent();
                            AffineTransform offset = GetTopOffset();
                            Matrix topMatrix = GetTopMatrix();
                            AffineTransform combined = new AffineTransform(topMatrix.Elements[0], topMatrix.Elements[1], topMatrix.Elements[2], topMatrix.Elements[3], topMatrix.OffsetX, topMatrix.OffsetY) * offset;
                            Matrix combinedMatrix = new Matrix((float)combined.M11(), (float)combined.M12(), (float)combined.M21(), (float)combined.M22(), (float)combined.M31(), (float)combined.M32());
                            Matrix pathMatrix = new Matrix();
                            pathMatrix.Multiply(combinedMatrix);
                            Matrix savedTransform = GetGraphics().Transform;
                            GraphicsUnit savedUnit = GetGraphics().PageUnit;
                            GetGraphics().PageUnit = GraphicsUnit.Pixel;
                            GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                            GetGraphics().Transform = pathMatrix;
                            GraphicsPath path = BuildGraphicsPath(currentShape, new AffineTransform(1d, 0d, 0d, 1d, 0d, 0d));
                            if (opText.Trim() == StringResolver.Decode(-75685317))
                            {
                                path.FillMode = FillMode.Winding;
                            }
                            else
                            {
                                path.FillMode = FillMode.Alternate;
                            }
                            if (GetStrokeBrush() != null)
                            {
                                GetGraphics().FillPath(new Pen(GetStrokeBrush()).Brush, path);
                            }
                            else
                            {
                                GetGraphics().FillPath(new SolidBrush(Color.Black), path);
                            }
                            GetGraphics().DrawPath(pen, path);
                            GetGraphics().PageUnit = savedUnit;
                            GetGraphics().Transform = savedTransform;
                            currentShape = new ShapeCollection3();
                            currentSubpath = null;
                            continue;
                        }
                        // Operator "n" ends the path without painting. The shape is kept in
                        // previousShape so a following shading fill can reuse it instead of a
                        // bounding rectangle.
                        if (key == "n")
                        {
                            previousShape = currentShape;
                            currentShape = new ShapeCollection3();
                            currentSubpath = null;
                            continue;
                        }
                        // lineCap is stored as the parsed number. This branch does not apply it to
                        // any pen.
                        if (key == "J")
                        {
                            lineCap = ParseNumber(operands[0]);
                            continue;
                        }
                        // The line width is stored as the top layer ascent, which both
                        // fill-and-stroke branches use as the pen width.
                        if (key == "w")
                        {
                            SetTopLayerAscent(ParseNumber(operands[0]));
                            continue;
                        }
                        // Nonzero clip operator. It is skipped while node lists are being built.
                        // The Graphics is set to identity, so the clip path carries the full
                        // transform in its own coordinates. Enabling and locking every shape
                        // closes the subpaths and keeps them from changing. SetClip with Intersect
                        // means successive clips can only shrink the visible area.
                        if (key == "W")
                        {
                            if (isBuildingNodes)
                            {
                                continue;
                            }
                            currentLine = opText;
                            AffineTransform offset = GetTopOffset();
                            Matrix topMatrix = GetTopMatrix();
                            AffineTransform clipTransform = new AffineTransform(topMatrix.Elements[0], topMatrix.Elements[1], topMatrix.Elements[2], topMatrix.Elements[3], topMatrix.OffsetX, topMatrix.OffsetY) * offset;
                            GetGraphics().PageUnit = GraphicsUnit.Pixel;
                            GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                            foreach (RenderState shapeState in currentShape.Shapes())
                            {
                                shapeState.SetIsEnabled(true);
                                shapeState.SetIsLocked(true);
                            }
                            currentShape.Style(FillRule.Nonzero);
                            GraphicsPath clip = BuildGraphicsPath(currentShape, clipTransform);
                            // An empty clip path is not applied, because intersecting with it
                            // would hide everything. The clip is also skipped once when
                            // hasNegativeCoordinates is set, and the flag is cleared after every
                            // clip so it affects only one clip.
                            if (clip.PointCount != 0 && !hasNegativeCoordinates)
                            {
                                GetGraphics().SetClip(clip, CombineMode.Intersect);
                            }
                            hasNegativeCoordinates = false;
                            continue;
                        }
                        // Even-odd clip operator. It is the same as the nonzero one except for the
                        // fill rule. It does not skip during node building and does not check
                        // hasNegativeCoordinates.
                        if (key == StringResolver.Decode(-75525814))
                        {
                            currentLine = opText;
                            AffineTransform offset = GetTopOffset();
                            Matrix topMatrix = GetTopMatrix();
                            AffineTransform clipTransform = new AffineTransform(topMatrix.Elements[0], topMatrix.Elements[1], topMatrix.Elements[2], topMatrix.Elements[3], topMatrix.OffsetX, topMatrix.OffsetY) * offset;
                            GetGraphics().PageUnit = GraphicsUnit.Pixel;
                            GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                            foreach (RenderState shapeState in currentShape.Shapes())
                            {
                                shapeState.SetIsEnabled(true);
                                shapeState.SetIsLocked(true);
                            }
                            currentShape.Style(FillRule.EvenOdd);
                            GraphicsPath clip = BuildGraphicsPath(currentShape, clipTransform);
                            if (clip.PointCount != 0)
                            {
                                GetGraphics().SetClip(clip, CombineMode.Intersect);
                            }
                            continue;
                        }
                        // Stroke operators. For the closing spelling, the subpath is closed before
                        // the clip-path skip, so the closure is recorded even when nothing is
                        // stroked.
                        if (key == "S" || key == "s")
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            if (opText.Trim() == StringResolver.Decode(-75685802) && currentSubpath != null)
                            {
                                currentSubpath.SetIsEnabled(true);
                            }
                            if (HasClipPath)
                            {
                                continue;
                            }
                            StrokeCurrentPath();
                            continue;
                        }
                        // Fill with one of the two style strings, then move the cursor back to the
                        // origin.
                        if (key == StringResolver.Decode(-75525673))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            FillPathWithStyle(StringResolver.Decode(-75501221));
                            SetCursorPosition(PointF.Empty);
                            continue;
                        }
                        // Operator "f". The fill is skipped when the first and third top matrix
                        // elements are both zero, but the cursor is reset either way.
                        if (key == "f")
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            if (GetTopMatrix().Elements[0] != 0f || GetTopMatrix().Elements[2] != 0f)
                            {
                                FillPathWithStyle(StringResolver.Decode(-75566736));
                            }
                            SetCursorPosition(PointF.Empty);
                            continue;
                        }
                        // The curve operators "v" and "y" go straight to their helpers. Unlike
                        // "m", "c" and "l", they are not skipped inside hidden marked sections.
                        if (key == "v")
                        {
                            ApplySmoothCubicTo(operands);
                            continue;
                        }
                        if (key == "y")
                        {
                            ApplyQuadTo(operands);
                            continue;
                        }
                        // Operator "h" closes the open subpath, if there is one, by enabling it.
                        // Without a current subpath it does nothing.
                        if (key == "h")
                        {
                            if (currentSubpath != null)
                            {
                                currentSubpath.SetIsEnabled(true);
                            }
                            continue;
                        }
                        // The move, curve and line segments are added only outside hidden marked
                        // sections, so hidden content builds no path.
                        if (key == "m")
                        {
                            if (!isMeasured)
                            {
                                ApplyMoveTo(operands);
                            }
                            continue;
                        }
                        if (key == "c")
                        {
                            if (!isMeasured)
                            {
                                ApplyCubicTo(operands);
                            }
                            continue;
                        }
                        if (key == "l")
                        {
                            if (!isMeasured)
                            {
                                ApplyLineTo(operands);
                            }
                            continue;
                        }
                        // The operands are copied into the operandList field and then parsed as a
                        // nested content stream. The previous list is replaced on every call.
                        if (key == StringResolver.Decode(-75526030))
                        {
                            operandList = new List<string>();
                            foreach (string operand in operands)
                            {
                                operandList.Add(operand);
                            }
                            ParseContentStream(operandList);
                            continue;
                        }
                        // Inline image operator. It is skipped inside nested content or under a
                        // clip path. The image bytes come from the instruction's own data and are
                        // decoded against imageDictionary. While node lists are being built, the
                        // decoder goes to RenderBitmapNode and nothing is drawn here.
                        if (key == StringResolver.Decode(-75526069))
                        {
                            if (IsNested || HasClipPath)
                            {
                                continue;
                            }
                            MemoryStream imageStream = new MemoryStream(content.GetChildren()[index].GetData());
                            FaxImageDecoder decoder = new FaxImageDecoder((PdfObject2)imageDictionary, new FontMetricsReader());
                            decoder.SetPrimaryStream(imageStream);
                            if (isBuildingNodes)
                            {
                                RenderBitmapNode(decoder);
                                continue;
                            }
                            Image image = decoder.LoadDecodedImage();
                            // The Graphics transform and page unit are saved and restored around
                            // the draw, so the image placement does not leak into later
                            // instructions.
                            Matrix savedTransform = GetGraphics().Transform;
                            GraphicsUnit savedUnit = GetGraphics().PageUnit;
                            GetGraphics().PageUnit = GraphicsUnit.Pixel;
                            GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                            Matrix topMatrix = GetTopMatrix();
                            AffineTransform imageTransform = new AffineTransform(topMatrix.Elements[0], topMatrix.Elements[1], topMatrix.Elements[2], topMatrix.Elements[3], topMatrix.OffsetX, topMatrix.OffsetY);
                            imageTransform.ScaleAndTranslate(1d, -1.01, 0d, 1d);
                            AffineTransform finalTransform = imageTransform * GetTopOffset();
                            // The image matrix is the top matrix, adjusted by ScaleAndTranslate
                            // and then composed with the top offset. Only the y translation is
                            // rounded to five decimal places before it goes to the Graphics.
                            GetGraphics().Transform = new Matrix((float)finalTransform.M11(), (float)finalTransform.M12(), (float)finalTransform.M21(), (float)finalTransform.M22(), (float)finalTransform.M31(), (float)Math.Round((double)(float)finalTransform.M32(), 5));
                            // For fully opaque images, a missing decoded image is made with
                            // DecodeImage. An existing one is passed through TintBlackPixels
                            // unless the decoder flags a photometric fix.
                            if (decoder.GetIsFullyOpaque())
                            {
                                if (image == null)
                                {
                                    image = DecodeImage(decoder);
                                }
                                else if (!decoder.needsPhotometricFix)
                                {
                                    Image tinted = TintBlackPixels(image);
                                    if (tinted != image)
                                    {
                                        image.Dispose();
                                    }
                                    image = tinted;
                                }
                            }
                            if (image != null)
                            {
                                PixelOffsetMode savedOffsetMode = GetGraphics().PixelOffsetMode;
                                InterpolationMode savedInterpolation = GetGraphics().InterpolationMode;
                                GetGraphics().InterpolationMode = InterpolationMode.HighQualityBicubic;
                                GetGraphics().PixelOffsetMode = PixelOffsetMode.None;
                                // The image is drawn into the unit rectangle, so the Graphics
                                // transform alone sets its size and position. TileFlipXY makes
                                // bicubic sampling at the border mirror the image instead of
                                // blending with empty pixels. The interpolation and pixel offset
                                // modes are set back afterwards.
                                using (ImageAttributes attributes = new ImageAttributes())
                                {
                                    attributes.SetWrapMode(WrapMode.TileFlipXY);
                                    GetGraphics().DrawImage(image, new Rectangle(0, 0, 1, 1), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
                                }
                                GetGraphics().PixelOffsetMode = savedOffsetMode;
                                GetGraphics().InterpolationMode = savedInterpolation;
                                image.Dispose();
                            }
                            GetGraphics().Transform = savedTransform;
                            GetGraphics().PageUnit = savedUnit;
                            continue;
                        }
                        // Shading fill operator, applied only outside nested content and clip
                        // paths. The paint's matrix is replaced with ReadMatrixOperands of its own
                        // transform, and its draw brush becomes the outline style. The branch then
                        // goes on only if GetStrokeBrush returns a LinearGradientBrush.
                        if (key == StringResolver.Decode(-75525666))
                        {
                            if (!IsNested && !HasClipPath)
                            {
                                RectangleF shadingBounds = RectangleF.Empty;
                                BrushPaint paint = ResolveOperator(operands) as BrushPaint;
                                if (paint != null)
                                {
                                    paint.SetTransform(ReadMatrixOperands(paint.GetTransform()));
                                    GetTopLayer().SetOutlineStyle(paint.CreateDrawBrush());
                                }
                                LinearGradientBrush gradient = GetStrokeBrush() as LinearGradientBrush;
                                float height = 0f;
                                // When the paint's brush is a GradientFillPainter whose own brush
                                // is a PenColorSource, the painter's bounds are used instead of
                                // the gradient rectangle to size the filled area.
                                if (paint != null && paint.GetBrush2() is GradientFillPainter)
                                {
                                    GradientFillPainter painter = paint.GetBrush2() as GradientFillPainter;
                                    if (painter.GetBrush() is PenColorSource)
                                    {
                                        shadingBounds = painter.bounds;
                                    }
                                }
                                if (gradient != null && paint != null)
                                {
                                    float x;
                                    float y;
                                    float width;
                                    if (shadingBounds != RectangleF.Empty)
                                    {
                                        x = shadingBounds.X;
                                        y = shadingBounds.Y;
                                        width = shadingBounds.Width;
                                        height = shadingBounds.Height;
                                    }
                                    else
                                    {
                                        x = gradient.Rectangle.X;
                                        y = gradient.Rectangle.Y;
                                        width = gradient.Rectangle.Width;
                                        height = gradient.Rectangle.Height;
                                    }
                                    // The gradient transform array is added element by element to
                                    // x, y, width and height, not applied as a matrix. For
                                    // example, a rectangle at 10, 20 sized 100 by 50 with the
                                    // array 5 5 0 0 becomes 15, 25 sized 100 by 50.
                                    if (paint.GetGradientTransform() != null)
                                    {
                                        x = (paint.GetGradientTransform()[0] as NumericValue).FloatValue() + x;
                                        y = (paint.GetGradientTransform()[1] as NumericValue).FloatValue() + y;
                                        width = (paint.GetGradientTransform()[2] as NumericValue).FloatValue() + width;
                                        height = (paint.GetGradientTransform()[3] as NumericValue).FloatValue() + height;
                                    }
                                    // The path kept by the last "n" is reused as the fill area
                                    // instead of a rectangle only when it is not empty, the paint
                                    // has no gradient transform, and textMatrix has negative first
                                    // and sixth elements.
                                    if (previousShape != null && previousShape.Shapes().Count != 0 && paint.GetGradientTransform() == null && textMatrix.Elements[0] < 0f && textMatrix.Elements[5] < 0f)
                                    {
                                        currentShape = previousShape;
                                    }
                                    else
                                    {
                                        MoveTo(x, y);
                                        AddLineTo(x + width, y);
                                        AddLineTo(x + width, y + height);
                                        AddLineTo(x, y + height);
                                        CloseSubpath();
                                    }
                                    // The gradient brush is disposed after the fill. It is taken
                                    // from the stroke brush accessor, so it must not be used for
                                    // painting again after this point.
                                    FillPathWithStyle(StringResolver.Decode(-75566736));
                                    gradient.Dispose();
                                }
                            }
                            continue;
                        }
                    }
                    // isBuildingNodes is cleared only after a full pass over a non-null list. An
                    // exception or a null list leaves it set for the next call.
                    isBuildingNodes = false;
                }
            }
            catch (Exception ex)
            {
                // Messages containing either of two fixed substrings are logged without the stack
                // trace; all others include it. Both are wrapped in the same prefix and suffix.
                if (ex.Message.Contains(StringResolver.Decode(-75573658)) || ex.Message.Contains(StringResolver.Decode(-75943401)))
                {
                    colorScheme.GetLog().Append(string.Concat(StringResolver.Decode(-75594788), ex.Message, StringResolver.Decode(-75751888)));
                }
                else
                {
                    colorScheme.GetLog().Append(string.Concat(StringResolver.Decode(-75594788), ex.Message, ex.StackTrace, StringResolver.Decode(-75751888)));
                }
            }
        }
        else
        {
            // This is the direct branch. It applies transforms to the Graphics as it reads them
            // and keeps a fixed page offset, instead of composing matrices at paint time.
            try
            {
                // The top offset scales both axes by the same factor, flips y and moves the origin
                // down by pageHeight. A content y of 0 therefore lands at pageHeight on the
                // surface, and larger y values move up the page.
                SetTopOffset(new AffineTransform(1.3333333730697632, 0d, 0d, -1.3333333730697632, 0d, pageHeight));
                bool invisibleText = false;
                ChildList2 content = null;
                if (isBuildingNodes)
                {
                    content = nodeContent;
                }
                else
                {
                    content = cache;
                }
                if (content != null)
                {
                    for (int index = 0; index < content.GetChildren().Count; index++)
                    {
                        string opText = content.GetChildren()[index].GetOperator();
                        string[] operands = content.GetChildren()[index].GetOperands();
                        foreach (char ignored in ignoredChars)
                        {
                            if (opText.Contains(ignored.ToString()))
                            {
                                opText = opText.Replace(ignored.ToString(), string.Empty);
                            }
                        }
                        string key = opText.Trim();

                        // Save-state operator for the direct branch. It copies fewer fields than
                        // the default branch: opacity and outline style are not copied, and
                        // saveDepth is not tracked.
                        if (key == "q")
                        {
                            DrawingStyle style = new DrawingStyle();
                            if (GraphicsStack.Count > 0)
                            {
                                DrawingStyle top = GraphicsStack.ToArray()[0];
                                style.Anchor = top.Anchor;
                                style.Pivot = top.Pivot;
                                style.Handle = top.Handle;
                                style.Guide = top.Guide;
                                style.Transform = top.Transform;
                                style.Zoom = top.Zoom;
                                style.Layer = top.Layer;
                                style.Marker = top.Marker;
                                style.SetHighlightBrush(top.OffsetX());
                                style.SetShadowBrush(top.OffsetY());
                                style.Contrast = top.Contrast;
                                style.Brightness = top.Brightness;
                            }
                            GraphicsStack.Push(style);
                            savedStates.Push(GetGraphics().Save());
                            continue;
                        }
                        // Restore-state operator. savedStates is popped without a count check, so
                        // a restore with no token left throws and ends the render.
                        if (key == "Q")
                        {
                            GraphicsStack.Pop();
                            GetGraphics().Restore(savedStates.Pop());
                            outlinePath = null;
                            fillUsesOpacity = false;
                            zeroAlphaPending = false;
                            invisibleText = false;
                            continue;
                        }
                        // Text render mode operator. There is no clip-path skip and no brush-type
                        // filter here, so texture and gradient brushes are also tested for
                        // transparency.
                        if (key == StringResolver.Decode(-75525738))
                        {
                            textRenderMode = int.Parse(operands[0]);
                            if (float.Parse(operands[0]) == 3f)
                            {
                                savedShadowBrush = GetTopLayer().ShadowBrush();
                                savedHighlightBrush = GetTopLayer().HighlightBrush();
                                GetTopLayer().SetFillStyle(new SolidBrush(Color.Transparent));
                                GetTopLayer().SetOutlineStyle(new SolidBrush(Color.Transparent));
                                invisibleText = true;
                                continue;
                            }
                            if (GetTopLayer().ShadowBrush() != null)
                            {
                                if (new Pen(GetTopLayer().ShadowBrush()).Color == Color.Transparent || new Pen(GetTopLayer().ShadowBrush()).Color == Color.FromArgb(0, 255, 255, 255))
                                {
                                    GetTopLayer().SetFillStyle(savedShadowBrush != null ? savedShadowBrush : new SolidBrush(Color.Black));
                                }
                            }
                            if (GetTopLayer().HighlightBrush() != null
                                && (new Pen(GetTopLayer().HighlightBrush()).Color == Color.Transparent || new Pen(GetTopLayer().HighlightBrush()).Color == Color.FromArgb(0, 255, 255, 255)))
                            {
                                GetTopLayer().SetOutlineStyle(savedHighlightBrush != null ? savedHighlightBrush : new SolidBrush(Color.Black));
                            }
                            continue;
                        }
                        // Transform operator with its own try block. A bad operand is logged and
                        // the walk goes on with the next instruction instead of stopping. As in
                        // the default branch, the previous wrapping save is restored before a new
                        // one is pushed.
                        if (key == StringResolver.Decode(-75525735))
                        {
                            try
                            {
                                float m11 = float.Parse(operands[0], CultureInfo.InvariantCulture);
                                float m12 = float.Parse(operands[1], CultureInfo.InvariantCulture);
                                float m21 = float.Parse(operands[2], CultureInfo.InvariantCulture);
                                float m22 = float.Parse(operands[3], CultureInfo.InvariantCulture);
                                float dx = float.Parse(operands[4], CultureInfo.InvariantCulture);
                                float dy = float.Parse(operands[5], CultureInfo.InvariantCulture);
                                if (isWrapping)
                                {
                                    GetGraphics().Restore(savedStates.Pop());
                                }
                                savedStates.Push(GetGraphics().Save());
                                // The translation is applied first, with dy negated so that
                                // positive values move up the page.
                                GetGraphics().TranslateTransform(dx, -dy);
                                // A scale is applied only when the factors are not both 1 and
                                // neither is zero. A zero factor is never passed to
                                // ScaleTransform.
                                if ((m11 != 1f || m22 != 1f) && m11 != 0f && m22 != 0f)
                                {
                                    GetGraphics().ScaleTransform(m11, m22);
                                }
                                if (m12 != 0f || m21 != 0f)
                                {
                                    // Both angles are converted from radians to degrees and
                                    // rounded. For a 90-degree rotation, with m11 = 0 and m12 = 1,
                                    // both give 90 and the rotation is -90. If m11 and m12 are 2
                                    // and 3, both results are NaN and so never compare equal. The
                                    // NaN branch then applies an extra scale by m12 and -m21, and
                                    // the final NaN check skips RotateTransform.
                                    double cosDegrees = Math.Round(57.29577951308232 * Math.Acos(m11));
                                    double sinDegrees = Math.Round(57.29577951308232 * Math.Asin(m12));
                                    if (cosDegrees == sinDegrees)
                                    {
                                        rotationAngle = -(float)cosDegrees;
                                    }
                                    else if (double.IsNaN(sinDegrees))
                                    {
                                        rotationAngle = -(float)cosDegrees;
                                        GetGraphics().ScaleTransform(m12, -m21);
                                    }
                                    else
                                    {
                                        rotationAngle = -(float)sinDegrees;
                                    }
                                    if (!double.IsNaN(rotationAngle))
                                    {
                                        GetGraphics().RotateTransform(rotationAngle);
                                    }
                                }
                                SetCursorPosition((PointF)new PointD(0d, 0d));
                                isWrapping = true;
                            }
                            catch (Exception transformError)
                            {
                                colorScheme.GetLog().Append(string.Concat(StringResolver.Decode(-75594788), transformError.Message, transformError.StackTrace, StringResolver.Decode(-75751888)));
                            }
                            continue;
                        }
                        // Text matrix operator for the direct branch. The matrix is stored for the
                        // style helpers and also applied to the Graphics. The translation adds m22
                        // to dy, so the text baseline sits one em below the origin. For example,
                        // 12 0 0 12 100 700 translates by 100 and -712 and then scales by 12.
                        if (key == StringResolver.Decode(-75668017))
                        {
                            float m11 = float.Parse(operands[0], CultureInfo.InvariantCulture);
                            float m12 = float.Parse(operands[1], CultureInfo.InvariantCulture);
                            float m21 = float.Parse(operands[2], CultureInfo.InvariantCulture);
                            float m22 = float.Parse(operands[3], CultureInfo.InvariantCulture);
                            float dx = float.Parse(operands[4], CultureInfo.InvariantCulture);
                            float dy = float.Parse(operands[5], CultureInfo.InvariantCulture);
                            SetTopMatrix(BuildMatrix(m11, m12, m21, m22, dx, dy));
                            if ((m11 != 1f || m22 != 1f) && m11 != 0f && m22 != 0f)
                            {
                                // With zero translation, the scale is applied only when there is
                                // no shear; a sheared matrix only translates. With a translation,
                                // the scale is applied when m12 is zero or negative.
                                if (dx == 0f && dy == 0f)
                                {
                                    if (m12 == 0f && m21 == 0f)
                                    {
                                        GetGraphics().TranslateTransform(dx, -(dy + m22));
                                        GetGraphics().ScaleTransform(m11, m22);
                                    }
                                    else
                                    {
                                        GetGraphics().TranslateTransform(dx, -(dy + m22));
                                    }
                                }
                                else
                                {
                                    GetGraphics().TranslateTransform(dx, -(dy + m22));
                                    if (m12 <= 0f)
                                    {
                                        GetGraphics().ScaleTransform(m11, m22);
                                    }
                                }
                                SetCursorPosition(PointF.Empty);
                            }
                            else
                            {
                                GetGraphics().TranslateTransform(dx, -dy);
                                SetCursorPosition(PointF.Empty);
                            }
                            // Because && binds tighter than ||, rotation is skipped when m12, m21,
                            // dx and dy are all zero, or when m11 and m22 are both 1 and dx and dy
                            // are both zero.
                            if (m12 == m21 && dx == dy && m21 == dx && m21 == 0f || m11 == m22 && m22 == 1f && dx == dy && dx == 0f)
                            {
                                continue;
                            }
                            // As in the transform operator, the angle comes from acos of m11 and
                            // asin of m12 in degrees. When they differ, the first result that is
                            // not NaN is used, and no rotation happens if both are NaN.
                            double cosDegrees = Math.Round(57.29577951308232 * Math.Acos(m11));
                            double sinDegrees = Math.Round(57.29577951308232 * Math.Asin(m12));
                            if (cosDegrees == sinDegrees)
                            {
                                GetGraphics().RotateTransform(-(float)cosDegrees);
                            }
                            else if (!double.IsNaN(sinDegrees))
                            {
                                GetGraphics().RotateTransform(-(float)sinDegrees);
                            }
                            else if (!double.IsNaN(cosDegrees))
                            {
                                GetGraphics().RotateTransform(-(float)cosDegrees);
                            }
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525901))
                        {
                            AffineTransform identity = AffineTransform.Identity();
                            SetTopScale(identity);
                            SetTopPivot(identity);
                            PendingNewLine = true;
                            SetCursorPosition(PointF.Empty);
                            continue;
                        }
                        // Text end for the direct branch. The scale save and then the transform
                        // save are popped in that order. Unlike the default branch, the render
                        // mode always goes back to 0.
                        if (key == StringResolver.Decode(-75526050))
                        {
                            SetCursorPosition(PointF.Empty);
                            if (textScaleSaved)
                            {
                                textScaleSaved = false;
                                GetGraphics().Restore(savedStates.Pop());
                            }
                            if (isWrapping)
                            {
                                GetGraphics().Restore(savedStates.Pop());
                                isWrapping = false;
                            }
                            textRenderMode = 0;
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525800))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            ResetTransform();
                            AdvanceLine();
                            continue;
                        }
                        // In the direct branch the text-showing operators go to
                        // AddWrappedTextLine, AddReversedTextLine and AddTextLine. The quote
                        // operator is drawn even inside hidden marked sections.
                        if (key == StringResolver.Decode(-75525317))
                        {
                            if (!isMeasured)
                            {
                                AddWrappedTextLine(operands, opText);
                            }
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525342))
                        {
                            if (!isMeasured)
                            {
                                AddReversedTextLine(operands, opText);
                            }
                            continue;
                        }
                        if (key == "'")
                        {
                            AddTextLine(operands, opText);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525749))
                        {
                            ParseOffsetOperands(operands);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75759538))
                        {
                            // float.Parse is used here, so an operand that fails to parse throws
                            // and the outer catch ends the render.
                            float newX = GetCursorPosition().X + float.Parse(operands[0], CultureInfo.InvariantCulture);
                            SetCursorPosition(new PointF(newX, GetCursorPosition().Y - float.Parse(operands[1], CultureInfo.InvariantCulture)));
                            ApplyTextOffset(operands);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525646))
                        {
                            float newX = GetCursorPosition().X + float.Parse(operands[0], CultureInfo.InvariantCulture);
                            SetCursorPosition(new PointF(newX, GetCursorPosition().Y - float.Parse(operands[1], CultureInfo.InvariantCulture)));
                            ApplyTranslation(float.Parse(operands[0], CultureInfo.InvariantCulture), float.Parse(operands[1], CultureInfo.InvariantCulture));
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525760))
                        {
                            MoveTextNegated(float.Parse(operands[0], CultureInfo.InvariantCulture));
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525724))
                        {
                            SetWordSpacing(operands);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525659))
                        {
                            SetLeading(operands);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525699))
                        {
                            SetCharSpacing(operands);
                            continue;
                        }
                        // The colour operators below match the default branch except that they
                        // have no clip-path skip, so colours change even while a clip path is
                        // active.
                        if (key == StringResolver.Decode(-75526119))
                        {
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            SetStrokeColor(ResolveColor(operands, StringResolver.Decode(-75566750), StringResolver.Decode(-75501184)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75501184);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75526108) || key == StringResolver.Decode(-75525686))
                        {
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            if (GetTopLayer().FillStyle() != null)
                            {
                                AddBrushStroke(GetTopLayer().FillStyle().Parse(operands, resources));
                                continue;
                            }
                            if ((opText == StringResolver.Decode(-75525686) || opText == StringResolver.Decode(-75526108)) && operands.Length == 4)
                            {
                                SetFillColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501238)));
                                continue;
                            }
                            if ((opText == StringResolver.Decode(-75525686) || opText == StringResolver.Decode(-75526108)) && operands.Length == 1)
                            {
                                SetStrokePattern(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75500866)));
                                continue;
                            }
                            if (invisibleText)
                            {
                                continue;
                            }
                            SetStrokeColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501184)));
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525986))
                        {
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            AddFillElement(ResolveOperator(operands));
                            continue;
                        }
                        if (key == StringResolver.Decode(-75526015))
                        {
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            AddStrokeElement(ResolveOperator(operands));
                            continue;
                        }
                        if (key == "k")
                        {
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            ApplyFillColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501238)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75501238);
                            continue;
                        }
                        if (key == "K")
                        {
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            SetFillColor(ResolveColor(operands, StringResolver.Decode(-75566750), StringResolver.Decode(-75501238)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75501238);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75526122))
                        {
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            if (!invisibleText)
                            {
                                ApplyStrokeColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501184)));
                            }
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75501184);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75526083) || key == StringResolver.Decode(-75525696))
                        {
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            // A pattern outline style is parsed and added directly. The default
                            // branch's look-ahead configuration and textureHeight tracking are not
                            // done here.
                            if (GetTopLayer().OutlineStyle() != null)
                            {
                                AddBrushFill(GetTopLayer().OutlineStyle().Parse(operands, resources));
                                continue;
                            }
                            if ((opText == StringResolver.Decode(-75525696) || opText == StringResolver.Decode(-75526083)) && operands.Length == 4)
                            {
                                ApplyFillColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501238)));
                                continue;
                            }
                            if ((opText == StringResolver.Decode(-75526083) || opText == StringResolver.Decode(-75525696)) && operands.Length == 1)
                            {
                                ApplyFillPattern(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75500866)));
                                continue;
                            }
                            if (invisibleText)
                            {
                                continue;
                            }
                            ApplyStrokeColor(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501184)));
                            continue;
                        }
                        if (key == "g")
                        {
                            lastAlpha = GetLayerLineSpacing();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            ApplyFillPattern(ResolveColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75500866)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75500866);
                            continue;
                        }
                        if (key == "G")
                        {
                            lastAlpha = GetLayerLeading();
                            if (lastAlpha == 0f && fillUsesOpacity)
                            {
                                zeroAlphaPending = true;
                            }
                            SetStrokePattern(ResolveColor(operands, StringResolver.Decode(-75566750), StringResolver.Decode(-75500866)));
                            FontArgs = operands;
                            FontName = StringResolver.Decode(-75500866);
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525979))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            if (isBuildingNodes)
                            {
                                RenderShapeElement(operands);
                                continue;
                            }
                            RenderElementReference(operands);
                            continue;
                        }
                        // The rectangle operator calls DrawRectangle outside hidden sections,
                        // without the render-mode-3 brush restore or the rectBeforeClip skip.
                        if (key == StringResolver.Decode(-75526144))
                        {
                            if (!isMeasured)
                            {
                                DrawRectangle(operands);
                            }
                            continue;
                        }
                        if (key == "d")
                        {
                            if (operands[0] != StringResolver.Decode(-75654288) && !operands[0].Contains(StringResolver.Decode(-75673153)))
                            {
                                pendingDashPattern = operands;
                            }
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525972))
                        {
                            SpaceMatrix = new AffineTransform(float.Parse(operands[0], CultureInfo.InvariantCulture), float.Parse(operands[1], CultureInfo.InvariantCulture), float.Parse(operands[2], CultureInfo.InvariantCulture), float.Parse(operands[3], CultureInfo.InvariantCulture), float.Parse(operands[4], CultureInfo.InvariantCulture), float.Parse(operands[5], CultureInfo.InvariantCulture));
                            continue;
                        }
                        // Graphics-state operator for the direct branch. It has no clip,
                        // visibility or group-mask handling. The zero-alpha test is made only
                        // before the new values are applied, so a state that sets alpha to zero
                        // does not trigger re-resolution here.
                        if (key == StringResolver.Decode(-75526043))
                        {
                            zeroAlphaPending = false;
                            if (!resources.ContainsResource(operands[0].Substring(1)))
                            {
                                continue;
                            }
                            int stateType = 0;
                            string blendName = null;
                            PropertyBag3 state = (resources[operands[0].Substring(1)] as GraphicsRenderer).Content();
                            if (state.ContainsKey2(StringResolver.Decode(-75586036)))
                            {
                                stateType = (state.GetValue(StringResolver.Decode(-75586036)) as NumericValue).IntValue();
                            }
                            bool alphaIsZero = false;
                            if (GetLayerLeading() == 0f || GetLayerLineSpacing() == 0f)
                            {
                                alphaIsZero = true;
                            }
                            if (state.ContainsKey2(StringResolver.Decode(-75586022)))
                            {
                                PdfName name = state.GetValue(StringResolver.Decode(-75586022)) as PdfName;
                                if (name != null)
                                {
                                    blendName = name.GetName();
                                }
                                else
                                {
                                    name = (state.GetValue(StringResolver.Decode(-75586022)) as ValueReference).GetValue() as PdfName;
                                    if (name != null)
                                    {
                                        blendName = name.GetName();
                                    }
                                }
                            }
                            else if (state.ContainsKey2(StringResolver.Decode(-75519493)) || state.ContainsKey2(StringResolver.Decode(-75626377)))
                            {
                                if (state.ContainsKey2(StringResolver.Decode(-75519493)))
                                {
                                    SetLayerLeading((state.GetValue(StringResolver.Decode(-75519493)) as NumericValue).FloatValue());
                                }
                                if (state.ContainsKey2(StringResolver.Decode(-75626377)))
                                {
                                    SetLayerLineSpacing((state.GetValue(StringResolver.Decode(-75626377)) as NumericValue).FloatValue());
                                }
                                if (alphaIsZero)
                                {
                                    if (GetStrokeBrush() != null && FontArgs != null && FontName != null)
                                    {
                                        lastAlpha = GetLayerLineSpacing();
                                        ApplyColorBrush(ResolveColor(FontArgs, StringResolver.Decode(-75586029), FontName));
                                    }
                                    if (GetFillBrush() != null && FontArgs != null && FontName != null)
                                    {
                                        lastAlpha = GetLayerLeading();
                                        SetColorStroke(ResolveColor(FontArgs, StringResolver.Decode(-75586014), FontName));
                                    }
                                }
                                fillUsesOpacity = true;
                            }
                            if (stateType == 1 && blendName == StringResolver.Decode(-75687442))
                            {
                                hasNamedBlend = true;
                            }
                            continue;
                        }
                        if (key == "b" || key == StringResolver.Decode(-75525807))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            // When hasPendingRect is set, the four pendingRectOperands are added
                            // as a closed rectangle before painting. Each paint operator in this
                            // branch repeats the same step. Operands that fail to parse throw and
                            // end the render.
                            if (hasPendingRect)
                            {
                                float rectX = float.Parse(pendingRectOperands[0], CultureInfo.InvariantCulture);
                                float rectY = float.Parse(pendingRectOperands[1], CultureInfo.InvariantCulture);
                                float rectWidth = float.Parse(pendingRectOperands[2], CultureInfo.InvariantCulture);
                                float rectHeight = float.Parse(pendingRectOperands[3], CultureInfo.InvariantCulture);
                                MoveTo(rectX, rectY);
                                AddLineTo(rectX + rectWidth, rectY);
                                AddLineTo(rectX + rectWidth, rectY + rectHeight);
                                AddLineTo(rectX, rectY + rectHeight);
                                CloseSubpath();
                            }
                            AffineTransform offset = GetTopOffset();
                            Matrix topMatrix = GetTopMatrix();
                            AffineTransform combined = new AffineTransform(topMatrix.Elements[0], topMatrix.Elements[1], topMatrix.Elements[2], topMatrix.Elements[3], topMatrix.OffsetX, topMatrix.OffsetY) * offset;
                            Matrix combinedMatrix = new Matrix((float)combined.M11(), (float)combined.M12(), (float)combined.M21(), (float)combined.M22(), (float)combined.M31(), (float)combined.M32());
                            Matrix pathMatrix = new Matrix();
                            pathMatrix.Multiply(combinedMatrix);
                            GetGraphics().PageUnit = GraphicsUnit.Pixel;
                            GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                            GetGraphics().Transform = pathMatrix;
                            // Every shape is enabled and locked before the path is built, so all
                            // subpaths are closed and kept from changing for this paint.
                            foreach (RenderState shapeState in currentShape.Shapes())
                            {
                                shapeState.SetIsEnabled(true);
                                shapeState.SetIsLocked(true);
                            }
                            GraphicsPath path = BuildGraphicsPath(currentShape, new AffineTransform(1d, 0d, 0d, 1d, 0d, 0d));
                            Pen pen = new Pen(GetFillBrush() == null ? new SolidBrush(Color.Black) : GetFillBrush());
                            pen.Width = GetTopLayerAscent();
                            // Here the outline is drawn before the fill, the reverse of the
                            // default branch, so the fill covers the inner half of the stroke.
                            GetGraphics().DrawPath(pen, path);
                            if (opText.Trim() == StringResolver.Decode(-75685341))
                            {
                                path.FillMode = FillMode.Winding;
                            }
                            else
                            {
                                path.FillMode = FillMode.Alternate;
                            }
                            if (GetStrokeBrush() != null)
                            {
                                GetGraphics().FillPath(new Pen(GetStrokeBrush()).Brush, path);
                            }
                            if (path.FillMode == FillMode.Alternate)
                            {
                                FillPathWithStyle(StringResolver.Decode(-75501221));
                            }
                            else
                            {
                                FillPathWithStyle(StringResolver.Decode(-75566736));
                            }
                            SetBounds(RectangleF.Empty);
                            currentShape = new ShapeCollection3();
                            currentSubpath = null;
                            continue;
                        }
                        if (key == "B" || key == StringResolver.Decode(-75525778))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            // Fill and stroke without closing in the direct branch. It replays any
                            // pending rectangle, draws the outline and then fills with the stroke
                            // brush. The Graphics transform and page unit are restored afterwards.
                            if (hasPendingRect)
                            {
                                float rectX = float.Parse(pendingRectOperands[0], CultureInfo.InvariantCulture);
                                float rectY = float.Parse(pendingRectOperands[1], CultureInfo.InvariantCulture);
                                float rectWidth = float.Parse(pendingRectOperands[2], CultureInfo.InvariantCulture);
                                float rectHeight = float.Parse(pendingRectOperands[3], CultureInfo.InvariantCulture);
                                MoveTo(rectX, rectY);
                                AddLineTo(rectX + rectWidth, rectY);
                                AddLineTo(rectX + rectWidth, rectY + rectHeight);
                                AddLineTo(rectX, rectY + rectHeight);
                                CloseSubpath();
                            }
                            Pen pen;
                            if (GetFillBrush() != null)
                            {
                                pen = new Pen(GetFillBrush());
                            }
                            else
                            {
                                pen = new Pen(Color.Black);
                            }
                            pen.Width = GetTopLayerAscent();
                            AffineTransform offset = GetTopOffset();
                            Matrix topMatrix = GetTopMatrix();
                            AffineTransform combined = new AffineTransform(topMatrix.Elements[0], topMatrix.Elements[1], topMatrix.Elements[2], topMatrix.Elements[3], topMatrix.OffsetX, topMatrix.OffsetY) * offset;
                            Matrix combinedMatrix = new Matrix((float)combined.M11(), (float)combined.M12(), (float)combined.M21(), (float)combined.M22(), (float)combined.M31(), (float)combined.M32());
                            Matrix pathMatrix = new Matrix();
                            pathMatrix.Multiply(combinedMatrix);
                            Matrix savedTransform = GetGraphics().Transform;
                            GraphicsUnit savedUnit = GetGraphics().PageUnit;
                            GetGraphics().PageUnit = GraphicsUnit.Pixel;
                            GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                            GetGraphics().Transform = pathMatrix;
                            foreach (RenderState shapeState in currentShape.Shapes())
                            {
                                shapeState.SetIsEnabled(true);
                                shapeState.SetIsLocked(true);
                            }
                            GraphicsPath path = BuildGraphicsPath(currentShape, new AffineTransform(1d, 0d, 0d, 1d, 0d, 0d));
                            GetGraphics().DrawPath(pen, path);
                            if (opText.Trim() == StringResolver.Decode(-75685317))
                            {
                                path.FillMode = FillMode.Winding;
                            }
                            else
                            {
                                path.FillMode = FillMode.Alternate;
                            }
                            GetGraphics().FillPath(new Pen(GetStrokeBrush() == null ? new SolidBrush(Color.Black) : GetStrokeBrush()).Brush, path);
                            GetGraphics().PageUnit = savedUnit;
                            GetGraphics().Transform = savedTransform;
                            currentShape = new ShapeCollection3();
                            currentSubpath = null;
                            continue;
                        }
                        // Operator "n" in the direct branch is where a clip set by W takes effect.
                        // Stored bounds become the Graphics clip; otherwise a non-empty clip path
                        // is kept as outlinePath. Errors here are swallowed. The pending clip
                        // line, bounds and path lists are always cleared afterwards.
                        if (key == "n")
                        {
                            try
                            {
                                if (GetBounds() != RectangleF.Empty)
                                {
                                    // With && binding tighter, this test passes whenever
                                    // currentLine is not null, which means a clip operator came
                                    // before this "n".
                                    if (currentLine != null || currentLine == StringResolver.Decode(-75685414) || currentLine == StringResolver.Decode(-75525814) && GetTopLayerAscent() != 0f)
                                    {
                                        GetGraphics().SetClip(GetBounds());
                                    }
                                }
                                else if (GetClipPath() != null && GetClipPath().PointCount > 0)
                                {
                                    outlinePath = GetClipPath();
                                }
                            }
                            catch
                            {
                            }
                            currentLine = null;
                            SetBounds(RectangleF.Empty);
                            pendingPaths.Clear();
                            pendingSegments.Clear();
                            continue;
                        }
                        if (key == "w")
                        {
                            SetTopLayerAscent(float.Parse(operands[0], CultureInfo.InvariantCulture));
                            continue;
                        }
                        // The nonzero clip in this branch only narrows the stored bounds to their
                        // intersection with the current clip bounds, and only when the result is
                        // not empty. The clip is applied later by "n".
                        if (key == "W")
                        {
                            currentLine = opText;
                            RectangleF clipBounds = GetGraphics().ClipBounds;
                            if (GetBounds() != RectangleF.Empty)
                            {
                                clipBounds.Intersect(GetBounds());
                                if (clipBounds != RectangleF.Empty)
                                {
                                    SetBounds(clipBounds);
                                }
                            }
                            continue;
                        }
                        // The even-odd clip in this branch only records the operator for the
                        // following "n".
                        if (key == StringResolver.Decode(-75525814))
                        {
                            currentLine = opText;
                            continue;
                        }
                        // Stroke, fill and "f" here all replay a pending rectangle first. "f"
                        // fills with no matrix check, unlike the default branch.
                        if (key == "S" || key == "s")
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            if (hasPendingRect)
                            {
                                float rectX = float.Parse(pendingRectOperands[0], CultureInfo.InvariantCulture);
                                float rectY = float.Parse(pendingRectOperands[1], CultureInfo.InvariantCulture);
                                float rectWidth = float.Parse(pendingRectOperands[2], CultureInfo.InvariantCulture);
                                float rectHeight = float.Parse(pendingRectOperands[3], CultureInfo.InvariantCulture);
                                MoveTo(rectX, rectY);
                                AddLineTo(rectX + rectWidth, rectY);
                                AddLineTo(rectX + rectWidth, rectY + rectHeight);
                                AddLineTo(rectX, rectY + rectHeight);
                                CloseSubpath();
                            }
                            StrokeCurrentPath();
                            continue;
                        }
                        if (key == StringResolver.Decode(-75525673))
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            if (hasPendingRect)
                            {
                                float rectX = float.Parse(pendingRectOperands[0], CultureInfo.InvariantCulture);
                                float rectY = float.Parse(pendingRectOperands[1], CultureInfo.InvariantCulture);
                                float rectWidth = float.Parse(pendingRectOperands[2], CultureInfo.InvariantCulture);
                                float rectHeight = float.Parse(pendingRectOperands[3], CultureInfo.InvariantCulture);
                                MoveTo(rectX, rectY);
                                AddLineTo(rectX + rectWidth, rectY);
                                AddLineTo(rectX + rectWidth, rectY + rectHeight);
                                AddLineTo(rectX, rectY + rectHeight);
                                CloseSubpath();
                            }
                            FillPathWithStyle(StringResolver.Decode(-75501221));
                            SetCursorPosition(PointF.Empty);
                            continue;
                        }
                        if (key == "f")
                        {
                            if (isMeasured)
                            {
                                continue;
                            }
                            if (hasPendingRect)
                            {
                                float rectX = float.Parse(pendingRectOperands[0], CultureInfo.InvariantCulture);
                                float rectY = float.Parse(pendingRectOperands[1], CultureInfo.InvariantCulture);
                                float rectWidth = float.Parse(pendingRectOperands[2], CultureInfo.InvariantCulture);
                                float rectHeight = float.Parse(pendingRectOperands[3], CultureInfo.InvariantCulture);
                                MoveTo(rectX, rectY);
                                AddLineTo(rectX + rectWidth, rectY);
                                AddLineTo(rectX + rectWidth, rectY + rectHeight);
                                AddLineTo(rectX, rectY + rectHeight);
                                CloseSubpath();
                            }
                            FillPathWithStyle(StringResolver.Decode(-75566736));
                            SetCursorPosition(PointF.Empty);
                            continue;
                        }
                        if (key == "v")
                        {
                            ApplySmoothCubicTo(operands);
                            continue;
                        }
                        if (key == "y")
                        {
                            ApplyQuadTo(operands);
                            continue;
                        }
                        // Operator "h" in this branch also closes every figure of the working clip
                        // path, moves it to pendingPaths, clears the pending segments and starts a
                        // new empty clip path.
                        if (key == "h")
                        {
                            if (GetClipPath() != null)
                            {
                                GetClipPath().CloseAllFigures();
                                pendingPaths.Add(GetClipPath());
                                pendingSegments.Clear();
                                SetClipPath(new GraphicsPath());
                            }
                            if (currentSubpath != null)
                            {
                                currentSubpath.SetIsEnabled(true);
                            }
                            continue;
                        }
                        if (key == "m")
                        {
                            if (!isMeasured)
                            {
                                ApplyMoveTo(operands);
                            }
                            continue;
                        }
                        // Only a curve clears hasPendingRect, so a path that contains a curve is
                        // not given the pending rectangle when it is painted.
                        if (key == "c")
                        {
                            if (!isMeasured)
                            {
                                hasPendingRect = false;
                                ApplyCubicTo(operands);
                            }
                            continue;
                        }
                        if (key == "l")
                        {
                            if (!isMeasured)
                            {
                                ApplyLineTo(operands);
                            }
                            continue;
                        }
                        if (key == StringResolver.Decode(-75526030))
                        {
                            operandList = new List<string>();
                            foreach (string operand in operands)
                            {
                                operandList.Add(operand);
                            }
                            ParseContentStream(operandList);
                            continue;
                        }
                        // Inline image in the direct branch. It is drawn even inside nested
                        // content or a clip path. The placement is the same as in the default
                        // branch, but the current interpolation and wrap settings are used.
                        if (key == StringResolver.Decode(-75526069))
                        {
                            MemoryStream imageStream = new MemoryStream(content.GetChildren()[index].GetData());
                            FaxImageDecoder decoder = new FaxImageDecoder((PdfObject2)imageDictionary, new FontMetricsReader());
                            decoder.SetPrimaryStream(imageStream);
                            if (isBuildingNodes)
                            {
                                RenderBitmapNode(decoder);
                                continue;
                            }
                            Image image = decoder.LoadDecodedImage();
                            Matrix savedTransform = GetGraphics().Transform;
                            GraphicsUnit savedUnit = GetGraphics().PageUnit;
                            GetGraphics().PageUnit = GraphicsUnit.Pixel;
                            GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                            Matrix topMatrix = GetTopMatrix();
                            AffineTransform imageTransform = new AffineTransform(topMatrix.Elements[0], topMatrix.Elements[1], topMatrix.Elements[2], topMatrix.Elements[3], topMatrix.OffsetX, topMatrix.OffsetY);
                            imageTransform.ScaleAndTranslate(1d, -1.01, 0d, 1d);
                            AffineTransform finalTransform = imageTransform * GetTopOffset();
                            GetGraphics().Transform = new Matrix((float)finalTransform.M11(), (float)finalTransform.M12(), (float)finalTransform.M21(), (float)finalTransform.M22(), (float)finalTransform.M31(), (float)Math.Round((double)(float)finalTransform.M32(), 5));
                            if (decoder.GetIsFullyOpaque())
                            {
                                if (image == null)
                                {
                                    image = DecodeImage(decoder);
                                }
                                else if (!decoder.needsPhotometricFix)
                                {
                                    Image tinted = TintBlackPixels(image);
                                    if (tinted != image)
                                    {
                                        image.Dispose();
                                    }
                                    image = tinted;
                                }
                            }
                            if (image != null)
                            {
                                GetGraphics().DrawImage(image, new RectangleF(0f, 0f, 1f, 1f));
                                image.Dispose();
                            }
                            GetGraphics().Transform = savedTransform;
                            GetGraphics().PageUnit = savedUnit;
                            continue;
                        }
                        // Shading fill in the direct branch. The paint's matrix is left as it is,
                        // painter bounds are ignored, and the fill area is always the gradient
                        // rectangle adjusted by the gradient transform. It applies under clip
                        // paths and inside nested content as well.
                        if (key == StringResolver.Decode(-75525666))
                        {
                            BrushPaint paint = ResolveOperator(operands) as BrushPaint;
                            if (paint != null)
                            {
                                GetTopLayer().SetOutlineStyle(paint.CreateDrawBrush());
                            }
                            LinearGradientBrush gradient = GetStrokeBrush() as LinearGradientBrush;
                            float height = 0f;
                            if (gradient != null && paint != null)
                            {
                                float x = gradient.Rectangle.X;
                                float y = gradient.Rectangle.Y;
                                float width = gradient.Rectangle.Width;
                                height = gradient.Rectangle.Height;
                                if (paint.GetGradientTransform() != null)
                                {
                                    x = (paint.GetGradientTransform()[0] as NumericValue).FloatValue() + x;
                                    y = (paint.GetGradientTransform()[1] as NumericValue).FloatValue() + y;
                                    width = (paint.GetGradientTransform()[2] as NumericValue).FloatValue() + width;
                                    height = (paint.GetGradientTransform()[3] as NumericValue).FloatValue() + height;
                                }
                                MoveTo(x, y);
                                AddLineTo(x + width, y);
                                AddLineTo(x + width, y + height);
                                AddLineTo(x, y + height);
                                CloseSubpath();
                                FillPathWithStyle(StringResolver.Decode(-75566736));
                                gradient.Dispose();
                            }
                            continue;
                        }
                    }
                    // As in the default branch, isBuildingNodes is cleared only after the loop
                    // finishes without an exception.
                    isBuildingNodes = false;
                }
            }
            catch (Exception ex)
            {
                // The logging rule matches the default branch: the two known message substrings
                // are logged without a stack trace, and all others include it.
                if (ex.Message.Contains(StringResolver.Decode(-75573658)) || ex.Message.Contains(StringResolver.Decode(-75943401)))
                {
                    colorScheme.GetLog().Append(string.Concat(StringResolver.Decode(-75594788), ex.Message, StringResolver.Decode(-75751888)));
                }
                else
                {
                    colorScheme.GetLog().Append(string.Concat(StringResolver.Decode(-75594788), ex.Message, ex.StackTrace, StringResolver.Decode(-75751888)));
                }
            }
        }
    }
}
