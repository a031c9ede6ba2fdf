/// <summary>
/// While the hooked window is shown, the host's floating windows (palettes, floating tool bars)
/// are hidden; they come back when it closes or the hook is disposed.
/// </summary>
internal abstract partial class FloatingWindowsHook
{
    public void Disable()
    {
        if (this.m_bEnabled)
        {
            Module1.ZcUiShowFloatingWindows(false);
            this.m_bEnabled = false;
        }
    }

    public void Enable()
    {
        if (!this.m_bEnabled)
        {
            Module1.ZcUiShowFloatingWindows(true);
            this.m_bEnabled = true;
        }
    }

    protected virtual void DisposeManaged()
    {
        this.UnhookEvents();
        this.Enable();
    }
}
