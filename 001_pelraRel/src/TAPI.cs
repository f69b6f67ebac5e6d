namespace pelraRel
{
    using System;
    using System.Runtime.InteropServices;

#if TAPI_STANDIN
    [CoClass(typeof(TAPIStandIn))]
#else
    [CoClass(typeof(TAPIClass))]
#endif
    [ComImport, Guid("7C6F66F7-455B-4A3A-8913-93218B7AC3C7")]
    public interface TAPI : TAPI___v0, __TAPI_Event
    {
    }
}
