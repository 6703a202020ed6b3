/*
 * Wraps a native object, built from a pointer or by an Application factory, and returns fetched
 * result sets directly.
 */
using System;
using System.Runtime.InteropServices;

[Guid("da6fea51-564c-4487-9810-f0d0f9b4e3a5")]
public sealed partial class EventSink : ComBase
{
    #region Constructors

    public EventSink(IntPtr value)
        : base(value)
    {
    }

    public EventSink(Application factory, ResultSet description)
        : base(IntPtr.Zero)
    {
        // Base starts at a zero pointer; the factory receives this instance and the description by
        // reference.
        factory.CreateAdapter(ref description, this);
    }

    #endregion

    #region Explicit defition

    public static explicit operator EventSink(IntPtr value)
    {
        if (value == IntPtr.Zero)
            return null;

        return new EventSink(value);
    }

    #endregion

    #region Public methods

    public ResultSet Fetch()
    {
        ResultSet value;
        Fetch(out value);
        return value;
    }

    #endregion
}
