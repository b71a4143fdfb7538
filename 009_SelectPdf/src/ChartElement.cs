/*
 * Holds the settings of one drawn element: text, bounding box, label, tooltip, category, colours,
 * flags, and optional index and row data. Each constructor fills a different subset of fields and
 * then calls AdjustBounds. As a result, the rectangle passed to any constructor is stored only
 * after conversion through DpiConverter to MeasureUnit2.Point. Fields a constructor does not take
 * keep their defaults: false, 0, null or Color.Empty. The getters and setters read and write the
 * fields directly, with no checks and no conversion.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

sealed class ChartElement {
    private string _text;
    private RectangleF _box;
    private string _label;
    private string _tooltip;
    private string _category;
    bool _visible;
    String _prefix;
    int _weight;
    String _format;
    bool _bold;
    System.Drawing.Color _foreColor;
    System.Drawing.Color _borderColor;
    System.Drawing.Color _fillColor;
    System.Drawing.Color _shadowColor;
    bool _locked;
    /// <summary>
    /// _indexes and _rows hold the caller's array and list by reference, so later changes the
    /// caller makes to them show up through GetIndexes and GetRows.
    /// </summary>
    int[] _indexes;
    List<ArrayList> _rows;

    /// <summary>
    /// Same parameter types as the overload that takes text last, apart from where text goes.
    /// Swapping the two string arguments therefore compiles without any error.
    /// </summary>
    public ChartElement(string text, RectangleF box, string label, string tooltip, string category, System.Drawing.Color foreColor) {
        this._text = text;
        this._box = box;
        this._label = label;
        this._tooltip = tooltip;
        this._category = category;
        this._foreColor = foreColor;
        AdjustBounds();
    }

    /// <summary>
    /// Here the first string is the prefix and text comes last. Weight, format, bold, and the
    /// border, fill and shadow colours all stay at their defaults.
    /// </summary>
    public ChartElement(string prefix, RectangleF box, string label, string tooltip, string category, bool visible, System.Drawing.Color foreColor, string text) {
        this._text = text;
        this._box = box;
        this._label = label;
        this._tooltip = tooltip;
        this._category = category;
        this._visible = visible;
        this._prefix = prefix;
        this._foreColor = foreColor;
        AdjustBounds();
    }

    /// <summary>
    /// Full styling overload. _visible stays false, and _prefix, _indexes and _rows stay null.
    /// </summary>
    public ChartElement(RectangleF box, string label, string tooltip, string category, int weight, string format, bool bold, System.Drawing.Color foreColor, System.Drawing.Color borderColor, System.Drawing.Color fillColor, System.Drawing.Color shadowColor, string text) {
        this._text = text;
        this._box = box;
        this._label = label;
        this._tooltip = tooltip;
        this._category = category;
        this._weight = weight;
        this._format = format;
        this._bold = bold;
        this._foreColor = foreColor;
        this._borderColor = borderColor;
        this._fillColor = fillColor;
        this._shadowColor = shadowColor;
        AdjustBounds();
    }

    /// <summary>
    /// Sets only the five common fields plus the fore colour. _visible stays false and every other
    /// colour stays Color.Empty.
    /// </summary>
    public ChartElement(RectangleF box, string label, string tooltip, string category, System.Drawing.Color foreColor, string text) {
        this._text = text;
        this._box = box;
        this._label = label;
        this._tooltip = tooltip;
        this._category = category;
        this._foreColor = foreColor;
        AdjustBounds();
    }

    /// <summary>
    /// Like the previous overload but also sets _visible; _prefix stays null.
    /// </summary>
    public ChartElement(RectangleF box, string label, string tooltip, string category, bool visible, System.Drawing.Color foreColor, string text) {
        this._text = text;
        this._box = box;
        this._label = label;
        this._tooltip = tooltip;
        this._category = category;
        this._visible = visible;
        this._foreColor = foreColor;
        AdjustBounds();
    }

    /// <summary>
    /// Sets the same fields as the full styling overload except weight, which stays 0. Here bold
    /// comes before category and format just before text, so argument order differs between the
    /// two.
    /// </summary>
    public ChartElement(RectangleF box, string label, string tooltip, bool bold, string category, System.Drawing.Color foreColor, System.Drawing.Color borderColor, System.Drawing.Color fillColor, System.Drawing.Color shadowColor, string format, string text) {
        this._text = text;
        this._box = box;
        this._label = label;
        this._tooltip = tooltip;
        this._category = category;
        this._format = format;
        this._bold = bold;
        this._foreColor = foreColor;
        this._borderColor = borderColor;
        this._fillColor = fillColor;
        this._shadowColor = shadowColor;
        AdjustBounds();
    }

    /// <summary>
    /// The only overload that sets the locked flag, indexes and rows. Here the box comes after four
    /// strings.
    /// </summary>
    public ChartElement(string text, string label, string tooltip, string category, RectangleF box, bool locked, int[] indexes, List<ArrayList> rows, System.Drawing.Color foreColor) {
        this._text = text;
        this._box = box;
        this._label = label;
        this._tooltip = tooltip;
        this._category = category;
        this._locked = locked;
        this._indexes = indexes;
        this._rows = rows;
        this._foreColor = foreColor;
        AdjustBounds();
    }

    internal string GetText() {
        return this._text;
    }

    internal void SetText(string value) {
        this._text = value;
    }

    internal RectangleF GetBounds() {
        return this._box;
    }

    /// <summary>
    /// Stores the rectangle as given. Unlike the constructors, this applies no conversion.
    /// </summary>
    internal void SetBounds(RectangleF value) {
        this._box = value;
    }

    internal string GetLabel() {
        return this._label;
    }

    internal void SetLabel(string value) {
        this._label = value;
    }

    internal string GetTooltip() {
        return this._tooltip;
    }

    internal void SetTooltip(string value) {
        this._tooltip = value;
    }

    internal string GetCategory() {
        return this._category;
    }

    internal void SetCategory(string value) {
        this._category = value;
    }

    internal bool IsVisible() {
        return this._visible;
    }

    internal void SetVisible(bool value) {
        this._visible = value;
    }

    internal string GetPrefix() {
        return this._prefix;
    }

    internal void SetPrefix(string value) {
        this._prefix = value;
    }

    internal int GetWeight() {
        return this._weight;
    }

    internal void SetWeight(int value) {
        this._weight = value;
    }

    internal string GetFormat() {
        return this._format;
    }

    internal void SetFormat(string value) {
        this._format = value;
    }

    internal bool IsBold() {
        return this._bold;
    }

    internal void SetBold(bool value) {
        this._bold = value;
    }

    internal System.Drawing.Color GetForeColor() {
        return this._foreColor;
    }

    internal void SetForeColor(System.Drawing.Color value) {
        this._foreColor = value;
    }

    internal System.Drawing.Color GetBorderColor() {
        return this._borderColor;
    }

    internal void SetBorderColor(System.Drawing.Color value) {
        this._borderColor = value;
    }

    internal System.Drawing.Color GetFillColor() {
        return this._fillColor;
    }

    internal void SetFillColor(System.Drawing.Color value) {
        this._fillColor = value;
    }

    internal System.Drawing.Color GetShadowColor() {
        return this._shadowColor;
    }

    internal void SetShadowColor(System.Drawing.Color value) {
        this._shadowColor = value;
    }

    internal List<ArrayList> GetRows() {
        return this._rows;
    }

    /// <summary>
    /// Stores the list reference itself; no copy is made.
    /// </summary>
    internal void SetRows(List<ArrayList> value) {
        this._rows = value;
    }

    internal bool IsLocked() {
        return this._locked;
    }

    internal void SetLocked(bool value) {
        this._locked = value;
    }

    internal int[] GetIndexes() {
        return this._indexes;
    }

    internal void SetIndexes(int[] value) {
        this._indexes = value;
    }

    /// <summary>
    /// Replaces _box with the result of FromBase for MeasureUnit2.Point. Each call converts the
    /// current box again, so calling it on an already adjusted box applies the conversion a second
    /// time.
    /// </summary>
    internal void AdjustBounds() {
        // A new converter is created on every call, and nothing is kept between calls.
        DpiConverter converter = new DpiConverter();
        this._box = converter.FromBase(this._box, MeasureUnit2.Point);
    }
}
