/*
 * Declares a five-value enumeration, numbered 0 to 4, tagged with a fixed GUID for COM interop.
 */
namespace ESCBase 
{
    using System;
    using System.Runtime.InteropServices;


    [Guid("58F1F7A9-2EA5-4BA2-B2B9-D189027A36CD")]
    public enum CESEnum_DefaultWin
    {
        none = 0,
        myWork = 1,
        repFill = 2,
        OpenTmp = 3,
        newRep = 4
    }
}
