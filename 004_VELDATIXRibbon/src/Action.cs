namespace VELDATIX.Ribbon
{
    using System;

    /// <summary>
    /// Inside VELDATIX.Ribbon, the name Action resolves to this delegate rather than System.Action.
    /// </summary>
    public delegate void Action();
}
