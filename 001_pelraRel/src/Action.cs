/*
 * Names the operation an Error event reports, with fixed values from one to four.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.InteropServices;

    [GuidAttribute("4E9D55EC-12DB-40EE-A726-02A97D0253FE")]
    public enum Action
    {
        Dialing = 1,
        HangingUp = 2,
        Config = 3,
        Properties = 4
    }
}
