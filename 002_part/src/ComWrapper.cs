/*
 * Wraps a native pointer in a ComBase object, turning out-parameter calls into return values.
 */
using System;
using System.Runtime.InteropServices;

[Guid("31627037-53AB-4200-9061-05FAA9AB45F9")]
partial class ComWrapper : ComBase
{
    #region Constructors

    public ComWrapper(IntPtr value)
        : base(value)
    {
    }

    #endregion

    #region Explicit defition

    public static explicit operator ComWrapper(IntPtr value)
    {
        // A zero pointer yields null, not an empty wrapper.
        if (value == IntPtr.Zero)
            return null;

        return new ComWrapper(value);
    }

    #endregion

    #region Public methods
    
    public Record GetRecord()
    {
        Record value;
        GetRecord(out value);
        return value;
    }

    public Status GetDetails()
    {
        Status value;
        // Resolves to the GetRecord overload taking a Status out parameter.
        GetRecord(out value);
        return value;
    }

    #endregion
}
