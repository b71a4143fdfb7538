/// <summary>
/// Independent X and Y scale factors, plus a flag for keeping the aspect ratio.
/// </summary>
internal interface IScaleSettings {
    float ScaleX();
    void ScaleX(float value);
    float ScaleY();
    void ScaleY(float value);
    bool KeepAspectRatio();
    void KeepAspectRatio(bool value);
}
