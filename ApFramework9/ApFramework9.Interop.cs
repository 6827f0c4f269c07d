/*
 * Declares .NET views of three COM interfaces from a registered type library, so managed code can
 * call field, field-collection and layer objects that live outside the runtime. Each interface is
 * marked ComImport with a fixed Guid, so the runtime does not create these objects; it casts an
 * existing COM object to the interface by querying for that Guid. Early-bound calls go through the
 * vtable in declaration order, and late-bound calls use the DispIds, so the order of members and
 * their ids must not change. A layer exposes its fields collection through Fields, and the
 * collection hands out the individual field objects.
 */
namespace ApFramework9 {
    using System.Runtime.InteropServices;
    using System;
    using System.Collections;
    using Missing = System.Reflection.Missing;
    using VBA;
    using VBRUN;
    using stdole;

    /// <summary>
    /// The Guid must match the interface id in the type library; with a different value, casting a
    /// COM object to this interface throws InvalidCastException.
    /// </summary>
    [Guid("A9C665E6-AFB5-4A67-A8FB-B7E2BAD7A5F3")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    public interface _ApField {
        /// <summary>
        /// The getter and setter share one DispId, as COM property accessors do, so together they
        /// form a single property on the COM side.
        /// </summary>
        [DispId(1745027088)]
        System.Int16 get_AllowNull();
        
        /// <summary>
        /// The value is passed by reference, as with VB ByRef, so callers must pass a variable, and
        /// the callee can write back into it.
        /// </summary>
        [DispId(1745027088)]
        void set_AllowNull([In, Out] ref System.Int16 p0);
        
        [DispId(1610809361)]
        string toString([Optional, DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string LeadingSpaces);
        
        [DispId(1610809362)]
        MSXML2.IXMLDOMNode UpdateNode();
        
        /// <summary>
        /// All four arguments are optional; omitted ones arrive as an empty string, ";", "=" and
        /// false. Because each one is ref, a C# caller that passes them explicitly must supply
        /// variables.
        /// </summary>
        [DispId(1610809365)]
        dCollection GetAdditionalParams([Optional, DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sParams, [Optional, DefaultParameterValue(";")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string ParameterSep, [Optional, DefaultParameterValue("=")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string KeyValueSep, [Optional, DefaultParameterValue(false)] [In, Out] ref bool bRecalculate);
    }
    
    [Guid("B9D82623-744B-48C7-A43C-62E93253757E")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    public interface _ApFields : System.Collections.IEnumerable {
        [DispId(1610809351)]
        bool Add([MarshalAs(UnmanagedType.Interface)] [In, Out] ref ApField oApField, [Optional] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sKey);
        
        /// <summary>
        /// The key is marshalled as a VARIANT, so a number or a string can be passed, with no type
        /// check at compile time.
        /// </summary>
        [DispId(1610809352)]
        void Remove([MarshalAs(UnmanagedType.Struct)] [In, Out] ref object vntIndexKey);
        
        /// <summary>
        /// DispId -4 is the standard COM id for a collection enumerator. The custom marshaler wraps
        /// the returned COM enumerator as an IEnumerator.
        /// </summary>
        [DispId(-4)]
        [TypeLibFunc(0x40)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();
        
        /// <summary>
        /// Singular lookups return one ApField, and the plural forms return a VBA.Collection of all
        /// matches; the same pairing repeats for alias, tag name and description.
        /// </summary>
        [DispId(1610809355)]
        ApField GetApFieldByName([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sName);
        
        [DispId(1610809356)]
        VBA.Collection GetApFieldsByName([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sName);
        
        [DispId(1610809357)]
        ApField GetApFieldByAlias([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sAlias);
        
        [DispId(1610809358)]
        VBA.Collection GetApFieldsByAlias([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sAlias);
        
        [DispId(1610809359)]
        VBA.Collection GetApFieldsByTagName([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sTagName);
        
        [DispId(1610809360)]
        ApField GetApFieldByTagName([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sTagName);
        
        [DispId(1610809361)]
        VBA.Collection GetApFieldsByDesc([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sDesc);
        
        [DispId(1610809362)]
        ApField GetApFieldByDesc([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sDesc);
        
        [DispId(1610809363)]
        VBA.Collection GetTagNames();
        
        [DispId(1610809364)]
        VBA.Collection GetNames();
        
        [DispId(1610809365)]
        VBA.Collection GetDescs();
        
        [DispId(1610809366)]
        VBA.Collection GetAliases();
        
        /// <summary>
        /// Only TagName and MustExist are required. An omitted FieldType is sent as
        /// esriFieldTypeString, and an omitted AllowNull as 1.
        /// </summary>
        [DispId(1610809367)]
        ApField Create([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string TagName, [In, Out] ref ApFieldMustExist MustExist, [Optional, DefaultParameterValue(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString)] [In, Out] ref ESRI.ArcGIS.Geodatabase.esriFieldType FieldType, [Optional] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string Name, [Optional] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string Desc, [Optional] [In, Out] ref System.Int16 FieldWidth, [Optional] [In, Out] ref System.Int16 Decimals, [Optional] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string Alias, [Optional, DefaultParameterValue(((short)(1)))] [In, Out] ref System.Int16 AllowNull);
        
        [DispId(1610809368)]
        string toString();
        
        [DispId(1610809369)]
        System.Int16 UpdateFieldsIndex([MarshalAs(UnmanagedType.Interface)] [In, Out] ref ESRI.ArcGIS.Geodatabase.IFeatureClass pFeatureClass);

        /// <summary>
        /// Counterpart of UpdateFieldsIndex that takes an ITable instead of an IFeatureClass and
        /// also returns an Int16.
        /// </summary>
        [DispId(1610809370)]
        System.Int16 UpdateFieldsIndex2([MarshalAs(UnmanagedType.Interface)] [In, Out] ref ESRI.ArcGIS.Geodatabase.ITable pTable);

        [DispId(1610809371)]
        System.Int16 GetValues([MarshalAs(UnmanagedType.Interface)] [In, Out] ref ESRI.ArcGIS.Geodatabase.IRow pRow);
    }
    
    [Guid("C5751A30-9304-45C0-A2D3-AF2EA19AF97A")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    public interface _ApLayer {
        [DispId(1610809374)]
        System.Int16 Save2XML([MarshalAs(UnmanagedType.Interface)] [In, Out] ref ApXmlMgr oXMLMgr);
        
        [DispId(1745027090)]
        ApFields get_Fields();
        
        /// <summary>
        /// The setter takes a VARIANT rather than the ApFields type that the getter returns, so the
        /// compiler does not check what is assigned.
        /// </summary>
        [DispId(1745027090)]
        void set_Fields([In] [MarshalAs(UnmanagedType.Struct)] object p0);
        
        [DispId(1610809375)]
        string toString([Optional, DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string LeadingSpaces);
        
        [DispId(1745027084)]
        ApLayerCreation get_CanCreate();
        
        /// <summary>
        /// Passed by reference like the other setters, so callers must pass a variable of type
        /// ApLayerCreation.
        /// </summary>
        [DispId(1745027084)]
        void set_CanCreate([In, Out] ref ApLayerCreation p0);
        
        [DispId(1610809376)]
        ApLayers FindCandidateLayersInMap([MarshalAs(UnmanagedType.Interface)] [In, Out] ref ESRI.ArcGIS.Carto.IMap pMap);
        
        [DispId(1610809379)]
        MSXML2.IXMLDOMNode AsXmlNode();
        
        [DispId(1610809380)]
        MSXML2.IXMLDOMNode UpdateNode();
        
        /// <summary>
        /// Unlike most members here, both strings are In-only and passed by value, so literals can
        /// be passed directly.
        /// </summary>
        [DispId(1610809382)]
        bool SetTagValue([MarshalAs(UnmanagedType.BStr)] [In] string sKey, [MarshalAs(UnmanagedType.BStr)] [In] string sValue);
        
        [DispId(1610809383)]
        string GetTagValue([MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sKey);
        
        /// <summary>
        /// When omitted, ByName is sent as "Name" and bTable as false; the utilities object must
        /// always be supplied.
        /// </summary>
        [DispId(1610809384)]
        bool FindpLayerInMap([MarshalAs(UnmanagedType.Interface)] [In, Out] ref ESRI.ArcGIS.Carto.IMap pMap, [MarshalAs(UnmanagedType.Interface)] [In, Out] ref ApFramework9.ApUtilsGen pUtils, [Optional, DefaultParameterValue("Name")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string ByName, [Optional, DefaultParameterValue(false)] [In, Out] ref bool bTable);
        
        [DispId(1610809385)]
        dCollection GetAdditionalParams([Optional, DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string sParams, [Optional, DefaultParameterValue(";")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string ParameterSep, [Optional, DefaultParameterValue("=")] [MarshalAs(UnmanagedType.BStr)] [In, Out] ref string KeyValueSep, [Optional, DefaultParameterValue(false)] [In, Out] ref bool bRecalculate);
    }
}
