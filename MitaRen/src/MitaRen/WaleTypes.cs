namespace MitaRen
{
    /// <summary>
    /// Shape of a wale segment, stored as the integer WaleSegmentDx.Type.
    /// </summary>
    public enum WaleSegmentType
    {
        straight = 0
    }

    /// <summary>
    /// What a wale end is connected to, stored as WaleSegmentDx.ConnectionTypeStart/End; the
    /// values follow dxTypes.waleConnection, where 1 (attached to the next wale) is a wale end.
    /// </summary>
    public enum WaleConnectionType
    {
        typeFree = 0,
        typeWale = 1
    }
}
