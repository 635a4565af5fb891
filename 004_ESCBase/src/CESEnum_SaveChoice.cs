/*
 * Declares a three-value enumeration numbered 1 to 3, so no named member equals the default value
 * zero.
 */
namespace ESCBase 
{
    using System;
    using System.Runtime.InteropServices;


    [Guid("B3612D13-18E5-4A27-B8A0-3A693F29D5C8")]
    public enum CESEnum_SaveChoice
    {
        eChoiceSave = 1,
        eChoiceCancel = 2,
        eChoiceClose = 3
    }
}
