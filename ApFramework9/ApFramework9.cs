/*
 * Declares the managed wrappers through which .NET code drives a COM layer framework. It holds
 * four enums whose integer values cross the COM boundary, and two ComImport coclasses: one
 * describes a single layer, and the other is a keyed, enumerable set of those layers. None of the
 * class members has a managed body; the CLR forwards each extern member marked
 * InternalCall/Runtime to the COM object, matched by its DispId. ApLayersClass takes ApLayer
 * objects in through Create and Add and returns them from its GetApLayerBy lookups, while
 * ApLayerClass reaches ESRI map objects (IMap, ILayer, ITable) and MSXML nodes. Parameters marked
 * In and Out are passed by reference, so the COM side may write back into the caller's variables.
 */
namespace ApFramework9
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Collections;
    using System.Runtime.InteropServices;
using VBA;
using MSXML2;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;

    /// <summary>
    /// The Guid ties this enum to its type-library entry. Each member carries an explicit number
    /// because only the integer crosses to COM, so renumbering or reordering members would change
    /// what the other side receives.
    /// </summary>
    [Guid("08E27A27-EAF9-481F-8875-E0503591D287")]
    public enum ApLayerType
    {
        FeatureLayer = 0,
        RasterLayer = 1,
        RasterCatalogLayer = 2,
        CoverageAnnotationLayer = 3,
        TinLayer = 4,
        GraphicsLayer = 5,
        GroupLayer = 6,
        IMSMapLayer = 7,
        CadFeatureLayer = 8,
        CadLayer = 9,
        TableLayer = 10,
        /// <summary>
        /// FeatureLayerOrTable and RasterLayerOrTable are values of their own, separate from
        /// FeatureLayer, RasterLayer and TableLayer, so a switch on LayerType has to list them
        /// separately.
        /// </summary>
        FeatureLayerOrTable = 11,
        RasterLayerOrTable = 12,
        /// <summary>
        /// AnyLayer is the highest value at 13, so a range check of 0 through 13 covers every
        /// member.
        /// </summary>
        AnyLayer = 13
    }

    /// <summary>
    /// Read and written through ApLayerClass's CanCreate accessors and passed to
    /// ApLayersClass.Create. Its values run from 0 to 10 without gaps.
    /// </summary>
    [Guid("EDCD70A8-D86B-4275-902C-DD485FB1BC47")]
    public enum ApLayerCreation
    {
        E_CanNotCreate = 0,
        E_CreatedByBIF = 1,
        E_CanCreateOrAppend = 2,
        E_CanCreateAndClear = 3,
        E_CannotExist = 4,
        /// <summary>
        /// Each of 5 through 10 pairs one of the names of 2 or 3 with a suffix, so code keyed on
        /// the number must list every variant: for example 2, 5, 7 and 9 for the CreateOrAppend
        /// names.
        /// </summary>
        E_CanCreateOrAppendSilent = 5,
        E_CanCreateAndClearSilent = 6,
        E_CanCreateOrAppendVerbose = 7,
        E_CanCreateAndClearVerbose = 8,
        E_CanCreateOrAppendVerboseNC = 9,
        E_CanCreateAndClearVerboseNC = 10
    }

    /// <summary>
    /// Neither class below takes or returns ApLocationType, but its numbered values 0 to 2 must
    /// still match the type library that the Guid names.
    /// </summary>
    [Guid("69209B57-8A36-41FA-8278-888866AFB6CA")]
    public enum ApLocationType
    {
        VectorLocation = 0,
        RasterLocation = 1,
        TimeSeriesLocation = 2
    }

    /// <summary>
    /// No member of the classes below uses ApProgConstants. Its values run from 0 to 4.
    /// </summary>
    [Guid("775EAB42-01EC-44C7-B37F-A9E87FDF6972")]
    public enum ApProgConstants
    {
        E_HYDROIDTABLENAME = 0,
        E_LAYERKEYTABLENAME = 1,
        E_QT = 2,
        E_OTHERS = 3,
        E_DATAPATH = 4
    }

    /// <summary>
    /// ComImport makes new ApLayerClass() create the COM object registered under this Guid rather
    /// than a managed instance. ClassInterface((short) 0) is ClassInterfaceType.None and
    /// TypeLibType((short) 2) is TypeLibTypeFlags.FCanCreate, so clients work through the _ApLayer
    /// and ApLayer interfaces that this class implements.
    /// </summary>
    [ComImport, TypeLibType((short) 2), ClassInterface((short) 0), Guid("6CD80CFF-39B0-495E-AB02-4E1D7FC53126")]
    public class ApLayerClass : _ApLayer, ApLayer
    {
        /// <summary>
        /// The ApXmlMgr is passed by reference, so after the call the caller's variable may hold a
        /// different object.
        /// </summary>
        [DispId(0x6003001e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short Save2XML([In, Out, MarshalAs(UnmanagedType.Interface)] ref ApXmlMgr oXMLMgr);
        /// <summary>
        /// get_Fields, set_Fields and the explicit ApLayer.Fields below share DispId 0x68030012, so
        /// all three reach one COM property. SpecialName marks the first two as its accessors.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030012), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ApFields get_Fields();
        /// <summary>
        /// The setter accepts any value marshaled as a VARIANT (UnmanagedType.Struct), while the
        /// getter returns an ApFields interface. The compiler therefore does not check what gets
        /// stored; only the COM side does.
        /// </summary>
        [SpecialName, DispId(0x68030012), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Fields([In, MarshalAs(UnmanagedType.Struct)] object p0);
        /// <summary>
        /// LeadingSpaces is optional, and callers that leave it out send an empty string.
        /// </summary>
        [DispId(0x6003001f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string toString([MarshalAs(UnmanagedType.BStr), In, Optional, Out, DefaultParameterValue("")] ref string LeadingSpaces);
        /// <summary>
        /// get_CanCreate and set_CanCreate share DispId 0x6803000c and together form the CanCreate
        /// property. The setter takes its value by reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803000c), SpecialName]
        public virtual extern ApLayerCreation get_CanCreate();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803000c)]
        public virtual extern void set_CanCreate([In, Out] ref ApLayerCreation p0);
        /// <summary>
        /// The map is passed by reference, so the call may change the caller's IMap variable. The
        /// result comes back as an ApLayers collection.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030020), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ApLayers FindCandidateLayersInMap([In, MarshalAs(UnmanagedType.Interface), Out] ref IMap pMap);
        /// <summary>
        /// Unlike ApLayersClass.AsXmlNode, this method takes no DOM document. It and UpdateNode
        /// both return an MSXML node.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030023), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IXMLDOMNode AsXmlNode();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030024)]
        public virtual extern IXMLDOMNode UpdateNode();
        /// <summary>
        /// sKey and sValue are passed by value as BSTRs, whereas GetTagValue below takes its key by
        /// reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030026)]
        public virtual extern bool SetTagValue([In, MarshalAs(UnmanagedType.BStr)] string sKey, [In, MarshalAs(UnmanagedType.BStr)] string sValue);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030027)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTagValue([In, MarshalAs(UnmanagedType.BStr), Out] ref string sKey);
        /// <summary>
        /// Callers that omit ByName send "Name", and those that omit bTable send false. All four
        /// arguments are by reference, including the ApUtilsGen helper.
        /// </summary>
        [DispId(0x60030028), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool FindpLayerInMap([MarshalAs(UnmanagedType.Interface), In, Out] ref IMap pMap, [MarshalAs(UnmanagedType.Interface), In, Out] ref ApUtilsGen pUtils, [MarshalAs(UnmanagedType.BStr), In, Out, Optional, DefaultParameterValue("Name")] ref string ByName, [DefaultParameterValue(false), Out, Optional, In] ref bool bTable);
        /// <summary>
        /// Every argument is optional: an omitted sParams sends "", ParameterSep sends ";",
        /// KeyValueSep sends "=" and bRecalculate sends false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030029), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern dCollection GetAdditionalParams([MarshalAs(UnmanagedType.BStr), In, Out, Optional, DefaultParameterValue("")] ref string sParams, [DefaultParameterValue(";"), Out, Optional, MarshalAs(UnmanagedType.BStr), In] ref string ParameterSep, [DefaultParameterValue("="), Optional, MarshalAs(UnmanagedType.BStr), In, Out] ref string KeyValueSep, [In, Out, DefaultParameterValue(false), Optional] ref bool bRecalculate);
        // The properties of the coclass interface ApLayer (Fields beside get_Fields/set_Fields above).
        [DispId(1745027072)]
        public virtual extern string TagName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// These DispIds are written in decimal: 1745027072 above is 0x68030000, so Name is
        /// 0x68030001, and the numbering runs up to pTable at 0x68030009.
        /// </summary>
        [DispId(1745027073)]
        public virtual extern string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(1745027074)]
        public virtual extern string Alias { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(1745027075)]
        public virtual extern string Desc { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(1745027076)]
        public virtual extern ApLayerType LayerType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Read-only; this is the same ESRI geometry enum that ApLayersClass.Create takes, where it
        /// defaults to esriGeometryPoint.
        /// </summary>
        [DispId(1745027077)]
        public virtual extern esriGeometryType ShapeType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Among the properties declared with get/set syntax, only ForInput, AdditionalParams and
        /// pLayer have setters.
        /// </summary>
        [DispId(1745027078)]
        public virtual extern bool ForInput { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
        [DispId(1745027079)]
        public virtual extern string AdditionalParams { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
        /// <summary>
        /// Holds an ESRI ILayer and can be replaced, whereas pTable below only exposes an ITable.
        /// </summary>
        [DispId(1745027080)]
        public virtual extern ILayer pLayer { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
        [DispId(1745027081)]
        public virtual extern ITable pTable { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// This explicit implementation is reachable only through an ApLayer reference. It has the
        /// same DispId as get_Fields, so both reach the same COM member.
        /// </summary>
        [DispId(0x68030012)]
        extern ApFields ApLayer.Fields { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }

    /// <summary>
    /// Another ComImport coclass. It also implements IEnumerable, so foreach over it calls
    /// GetEnumerator below.
    /// </summary>
    [ComImport, Guid("660F20DC-D61A-4776-92F8-73E6653988DB"), TypeLibType((short) 2), ClassInterface((short) 0)]
    public class ApLayersClass : _ApLayers, ApLayers, IEnumerable
    {
        /// <summary>
        /// get_ApLayer and set_ApLayer share DispId 0x68030001 and form an ApLayer property on the
        /// collection itself.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [SpecialName, DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ApLayer get_ApLayer();
        [SpecialName, DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_ApLayer([In, Out, MarshalAs(UnmanagedType.Interface)] ref ApLayer p0);
        /// <summary>
        /// The layer and the optional sKey are both passed by reference, and the call returns a
        /// bool.
        /// </summary>
        [DispId(0x60030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Add([In, Out, MarshalAs(UnmanagedType.Interface)] ref ApLayer oApLayer, [MarshalAs(UnmanagedType.BStr), In, Out, Optional] ref string sKey);
        /// <summary>
        /// Takes any value marshaled as a VARIANT rather than a typed index or key.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030003)]
        public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), Out, In] ref object vntIndexKey);
        /// <summary>
        /// DispId -4 is DISPID_NEWENUM, and TypeLibFunc 0x40 is FHidden. The custom marshaler wraps
        /// the COM IEnumVARIANT in a managed IEnumerator, which is what lets foreach walk the
        /// collection.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [TypeLibFunc((short) 0x40), DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IEnumerator GetEnumerator();
        /// <summary>
        /// The plural GetApLayersBy lookups return a VBA Collection of matches by name, alias, tag
        /// name or description. The singular GetApLayerBy methods below return one ApLayer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Collection GetApLayersByName([MarshalAs(UnmanagedType.BStr), In, Out] ref string sName);
        [DispId(0x60030007), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern Collection GetApLayersByAlias([MarshalAs(UnmanagedType.BStr), In, Out] ref string sAlias);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Collection GetApLayersByTagName([MarshalAs(UnmanagedType.BStr), In, Out] ref string sTagName);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Collection GetApLayersByDesc([MarshalAs(UnmanagedType.BStr), In, Out] ref string sDesc);
        /// <summary>
        /// GetTagNames, GetNames, GetDescs and GetAliases take no arguments and each returns a VBA
        /// Collection.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000a)]
        public virtual extern Collection GetTagNames();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000b)]
        public virtual extern Collection GetNames();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000c)]
        public virtual extern Collection GetDescs();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000d)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern Collection GetAliases();
        /// <summary>
        /// Unlike ApLayerClass.AsXmlNode, this one is handed the IXMLDOMDocument2 by reference.
        /// </summary>
        [DispId(0x6003000e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode AsXmlNode([MarshalAs(UnmanagedType.Interface), In, Out] ref IXMLDOMDocument2 oXMLDom);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000f)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ApLayer GetApLayerByDesc([MarshalAs(UnmanagedType.BStr), In, Out] ref string sDesc);
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030010)]
        public virtual extern ApLayer GetApLayerByTagName([In, MarshalAs(UnmanagedType.BStr), Out] ref string sTagName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030011)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ApLayer GetApLayerByAlias([In, Out, MarshalAs(UnmanagedType.BStr)] ref string sAlias);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030012), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ApLayer GetApLayerByName([In, MarshalAs(UnmanagedType.BStr), Out] ref string sName);
        /// <summary>
        /// Only TagName and ForInput are required. LayerType, CanCreate and Fields are optional
        /// without a declared default. The rest send the defaults shown when omitted: a point
        /// shape, esriFTSimple, AllowNull false, empty Name, Desc, Alias, SubTypeName and
        /// strLayerKey, E_HasNot for hasZ and hasM, and AllowNullWhenExistIn true.
        /// </summary>
        [DispId(0x60030013), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ApLayer Create([MarshalAs(UnmanagedType.BStr), In, Out] ref string TagName, [In, Out] ref bool ForInput, [Optional, Out, In] ref ApLayerType LayerType, [Optional, Out, In] ref ApLayerCreation CanCreate, [Out, Optional, In, MarshalAs(UnmanagedType.Interface)] ref ApFields Fields, [Optional, Out, In, DefaultParameterValue(esriGeometryType.esriGeometryPoint)] ref esriGeometryType ShapeType, [In, Out, DefaultParameterValue(esriFeatureType.esriFTSimple), Optional] ref esriFeatureType FeatureType, [Optional, Out, In, DefaultParameterValue(false)] ref bool AllowNull, [MarshalAs(UnmanagedType.BStr), In, Out, Optional, DefaultParameterValue("")] ref string Name, [Optional, DefaultParameterValue(""), Out, In, MarshalAs(UnmanagedType.BStr)] ref string Desc, [In, Out, DefaultParameterValue(""), Optional, MarshalAs(UnmanagedType.BStr)] ref string Alias, [In, Out, DefaultParameterValue(""), Optional, MarshalAs(UnmanagedType.BStr)] ref string SubTypeName, [Optional, Out, In, DefaultParameterValue(ApHas.E_HasNot)] ref ApHas hasZ, [In, Out, DefaultParameterValue(ApHas.E_HasNot), Optional] ref ApHas hasM, [Optional, Out, In, DefaultParameterValue(""), MarshalAs(UnmanagedType.BStr)] ref string strLayerKey, [Optional, In, Out, DefaultParameterValue(true)] ref bool AllowNullWhenExistIn);
        /// <summary>
        /// Like ApLayerClass.toString, LeadingSpaces defaults to an empty string when omitted.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x60030014), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string toString([MarshalAs(UnmanagedType.BStr), Optional, In, Out, DefaultParameterValue("")] ref string LeadingSpaces);
        // Count of the interface _ApLayers.
        [DispId(0x68030004)]
        public virtual extern int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }
}
