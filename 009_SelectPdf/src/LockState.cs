/// <summary>
/// Two flags: whether the user is active and whether the screen is unlocked.
/// </summary>
sealed class LockState
{
    public bool IsUserActive { get; set; }

    public bool IsScreenUnlocked { get; set; }
}
