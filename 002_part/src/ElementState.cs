/*
 * Copies a native snapshot into managed fields: Load binds a new ObjectBinder to its handle and
 * copies its Guid.
 */
using System;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential)]
internal struct ElementState
{
    internal void Release(ref Snapshot source)
    {
        // Release works on the snapshot alone, leaving Context and Identifier as they are.
        source.GetNativeParams();
    }

    internal void Load(ref Snapshot source)
    {
        Context = new ObjectBinder();
        Context.InitializeNative(ref source.Handle);
        Identifier = source.Identifier;
    }

    public ObjectBinder Context;

    public Guid Identifier;

    [StructLayout(LayoutKind.Sequential)]
    internal struct Snapshot
    {
        public ObjectBinder.BindingField Handle;

        public Guid Identifier;
    }
}
