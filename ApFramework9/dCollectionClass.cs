/*
 * Declares a managed binding to a COM class whose members take BSTR keys, VARIANT values,
 * SAFEARRAY arrays and VBA.Collection objects. No method has a managed body: each is extern with
 * InternalCall, so the runtime forwards every call through the COM object's interfaces and
 * marshals the arguments as the attributes say. No field holds managed state, so all data lives in
 * the COM instance, and new only works when the class GUID is registered with COM. Parameters
 * marked both In and Out are copied back after the call, so the caller's variable can change.
 */
namespace ApFramework9 {
    /// <summary>
    /// ComImport with FCanCreate lets new create the object through COM by the GUID below. With
    /// ClassInterfaceType.None no class interface is generated, so late-bound clients reach members
    /// through the _dCollection and dCollection interfaces listed here. The DispId on each method
    /// must stay equal to the type library's, or IDispatch calls resolve to a different member or
    /// fail.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.Guid("79C8E65A-D118-4021-BCFF-99F645D545D3")]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class dCollectionClass : _dCollection, dCollection, System.Collections.IEnumerable {
        
        /// <summary>
        /// Both arguments go by reference in and out, as a VARIANT and a BSTR, so the COM side may
        /// overwrite objNewMember and sKey in the caller; the bool result is whatever the COM
        /// method reports.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690002)]
        public virtual extern bool Add([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object objNewMember, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string sKey) ;
        
        /// <summary>
        /// Uses the same marshaling as Add, so any change the callee makes to either argument is
        /// visible to the caller after return.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690003)]
        public virtual extern bool SetValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object objNewMember, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string sKey) ;
        
        /// <summary>
        /// Takes and returns nothing, so its only effect is inside the COM instance.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690004)]
        public virtual extern void removeAll() ;
        
        /// <summary>
        /// The result comes back as a VARIANT unboxed into object, so its managed type follows the
        /// variant type COM returns; for example, a VT_BSTR arrives as a string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690005)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object GetValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string sKey) ;
        
        /// <summary>
        /// The key travels as a BSTR by reference, and a null managed string marshals as a null
        /// BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690006)]
        public virtual extern bool RemoveByKey([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string sKey) ;
        
        /// <summary>
        /// The index is a 32-bit int passed by reference; whether counting starts at 0 or 1 is
        /// decided on the COM side, not here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690007)]
        public virtual extern bool RemoveByIndex([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lIndex) ;
        
        /// <summary>
        /// DispId -4 is the standard DISPID_NEWENUM, and TypeLibFunc 64 is FHidden, which hides the
        /// member from object browsers. The custom marshaler wraps the returned IEnumVARIANT as an
        /// IEnumerator, so together with IEnumerable on the class, foreach can walk the COM
        /// collection.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f1" +
            "1d50a3a")]
        [System.Runtime.InteropServices.TypeLibFunc(((short)(64)))]
        [System.Runtime.InteropServices.DispId(-4)]
        public virtual extern System.Collections.IEnumerator GetEnumerator() ;
        
        /// <summary>
        /// The type library marks sDel optional with a comma as its default, so callers that omit
        /// it get "," as the delimiter; it is still passed by reference and may be overwritten.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x6069000B)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string ReturnKeysAsString([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.DefaultParameterValue(",")] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string sDel) ;
        
        /// <summary>
        /// Returns a VBA.Collection through its COM interface, wrapped for managed use; items read
        /// from it arrive as VARIANTs converted to object.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x6069000C)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern VBA.Collection ReturnKeys() ;
        
        /// <summary>
        /// Uses the same interface marshaling for its result as ReturnKeys.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x6069000D)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern VBA.Collection ReturnValues() ;
        
        /// <summary>
        /// Its signature matches GetValue exactly but has its own DispId, so the two stay separate
        /// under IDispatch even though calls look alike.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x6069000E)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object GetValueString([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string sKey) ;
        
        /// <summary>
        /// Unlike most members here, both parameters are In only and passed by value, so nothing
        /// the COM method does to them reaches the caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x6069000F)]
        public virtual extern bool bValueExist([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sValue, [System.Runtime.InteropServices.In()] bool bCaseSensitive) ;
        
        /// <summary>
        /// v is a VARIANT by reference, so a number or a string keeps its variant type on the way
        /// in; the result is a 32-bit int from COM.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690010)]
        public virtual extern int FindIndexOfKey([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object v) ;
        
        /// <summary>
        /// v goes in by value as a VARIANT; the result comes back as a BSTR converted to a managed
        /// string, and a null BSTR becomes null.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690011)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string FindValueKey([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object v) ;
        
        /// <summary>
        /// System.Array by reference marshals as a SAFEARRAY in both directions, so the callee may
        /// resize or replace SrtIndex and the caller then sees the new array; n is written back the
        /// same way.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690013)]
        public virtual extern void SortByValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object inValue, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref System.Array SrtIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int n) ;
        
        /// <summary>
        /// CollectionIn is passed by reference as an interface, so the callee can even put a
        /// different collection object into the caller's variable.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690015)]
        public virtual extern bool IsNumericCollection([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ref VBA.Collection CollectionIn) ;
        
        /// <summary>
        /// nArray follows the SAFEARRAY in-and-out rule, so after the call read the caller's
        /// variable again instead of an earlier reference, since a new array may have been
        /// returned.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690016)]
        public virtual extern int ReturnSortedNumeric([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref System.Array nArray, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ref VBA.Collection CollectionIn) ;
        
        /// <summary>
        /// Has the same shape and marshaling as ReturnSortedNumeric, here with an array named for
        /// strings.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x60690017)]
        public virtual extern int ReturnSortedString([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref System.Array sArray, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ref VBA.Collection CollectionIn) ;
        
        /// <summary>
        /// Has the same shape and marshaling as ReturnSortedNumeric again.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x6069001A)]
        public virtual extern int ReturnSortedDouble([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref System.Array nArray, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ref VBA.Collection CollectionIn) ;
        
        /// <summary>
        /// List is in and out, but min and max are in-only ints passed by value; they bound the
        /// range handed to COM, and the caller's values never change.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(0x6069001B)]
        public virtual extern void QuicksortDouble([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref System.Array List, [System.Runtime.InteropServices.In()] int min, [System.Runtime.InteropServices.In()] int max) ;

        /// <summary>
        /// SpecialName with the get_ prefix marks this as an accessor-style name; vntIndexKey is a
        /// VARIANT by reference, so one parameter can carry either a number or a string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        [System.Runtime.InteropServices.DispId(0x68030000)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public virtual extern object get_Item2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vntIndexKey) ;

    }
}
