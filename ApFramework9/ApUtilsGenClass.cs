/*
 * Declares a managed wrapper for a COM utility class identified by the CLSID below, so .NET code
 * can call it through its _ApUtilsGen and ApUtilsGen interfaces. Every member is an extern
 * InternalCall method with no managed body: the runtime forwards each call to the registered COM
 * object and marshals the arguments both ways. The methods work on maps, layers, workspaces,
 * rasters, feature classes, tables, graphics, coded and range domains, and editor sessions. Nearly
 * all parameters are [In, Out] by reference, so callers must pass variables, and the COM code may
 * overwrite them. Any state between calls lives only in the COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.GeoAnalyst;
using VBA;
using VBRUN;

namespace ApFramework9
{
	/// <summary>
	/// Because of ComImport and this Guid, `new ApUtilsGenClass()` asks COM to create the coclass
	/// with this CLSID. The class must be registered on the machine, or construction fails with a
	/// COMException before any method can run.
	/// </summary>
	[ComImport]
	[Guid("AE2795A5-E123-4506-BEB5-22AD5490219F")]
	[TypeLibType(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FPreDeclId)]
	[ClassInterface(ClassInterfaceType.None)]
	public class ApUtilsGenClass : _ApUtilsGen, ApUtilsGen
	{
		/// <summary>
		/// esriProductCode is passed by reference with [In, Out], so the COM method receives the
		/// caller's value and may write a different code back into the same variable. The bool
		/// result is returned separately from that parameter.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809344)]
		public virtual extern bool IsLicensed([In] [Out] ref esriProductCode pEsriProductCode);

		/// <summary>
		/// The last two bools are optional and [In, Out] by reference, with no default declared.
		/// Pass variables for them to read any values the COM side writes back. If they are
		/// omitted, nothing written back reaches the caller. pApp and sName are required interface
		/// and BSTR references.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809345)]
		public virtual extern bool IsExtensionLoadedByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] ref bool bExtensionExist, [In] [Out] [Optional] ref bool bExtensionLoaded);

		/// <summary>
		/// Same shape as the by-name variant above, but it identifies the target by a UID interface
		/// pointer instead of a BSTR. The two optional by-reference bools again come back only when
		/// the caller supplies variables for them.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809346)]
		public virtual extern bool IsExtensionLoadedByUID([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref UID pUID, [In] [Out] [Optional] ref bool bExtensionExist, [In] [Out] [Optional] ref bool bExtensionLoaded);

		/// <summary>
		/// The result is a 16-bit short, so callers compare it with short constants. The layer
		/// reference is [In, Out], so the COM side may replace the caller's pLayer variable during
		/// the call.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809347)]
		public virtual extern short GetLayerType([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ILayer pLayer);

		/// <summary>
		/// hwnd is the only plain by-value window handle in this class, marshaled as a 32-bit int
		/// with no OLE_HANDLE alias. HelpTopic is an optional BSTR reference with no declared
		/// default.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809348)]
		public virtual extern void OpenHelpFile([In] int hwnd, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string HelpFileFullName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string HelpTopic);

		/// <summary>
		/// Takes no arguments and returns an ApError interface. Any error details it exposes are
		/// held by the COM object, not by this wrapper, so repeated calls go to the same COM
		/// instance.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809349)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ApError GetApError();

		/// <summary>
		/// sPath is an [In, Out] BSTR reference, so the caller's string variable may hold a changed
		/// value after the call. The result comes back as a generic IWorkspace pointer.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809350)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace SetRasterWorkspace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sPath);

		/// <summary>
		/// Same marshaling as the raster counterpart above: a by-reference path string in and an
		/// IWorkspace out. The caller casts the result if a more specific interface is needed, and
		/// that cast queries the COM object.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809351)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace SetFeatureShapeWorkspace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sPath);

		/// <summary>
		/// FileName and Path are both required by-reference BSTRs. The optional pRasterWK lets a
		/// caller supply an IRasterWorkspace reference. Because it is by reference, the COM side
		/// may also assign a workspace into the caller's variable.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809352)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IRasterDataset OpenRasterDataset([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string FileName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string Path, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IRasterWorkspace pRasterWK);

		/// <summary>
		/// Returns IRasterWorkspace directly rather than the generic IWorkspace that
		/// SetRasterWorkspace returns for a path. Callers that need raster-specific members avoid a
		/// cast this way.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809353)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IRasterWorkspace OpenRasterWorkspace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sPath);

		/// <summary>
		/// Reads from an application reference and returns an IRasterAnalysisEnvironment. Pair it
		/// with SetSpatialAnalysisSettings below to move settings from one environment onto
		/// another.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809354)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IRasterAnalysisEnvironment GetSpatialAnalystSettings([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp);

		/// <summary>
		/// Both environments are passed by reference: pEnvToBeSet is the target and pEnvSource the
		/// source, going by their names. There is no return value, so any effect shows only on the
		/// objects themselves.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809355)]
		public virtual extern void SetSpatialAnalysisSettings([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRasterAnalysisEnvironment pEnvToBeSet, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRasterAnalysisEnvironment pEnvSource);

		/// <summary>
		/// Both arguments are [In, Out] BSTR references, and the generated name comes back as the
		/// BSTR result. The input Name variable may also be rewritten by the COM side.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809356)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetUniqueName([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string Name, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string folderPath);

		/// <summary>
		/// Works like GetUniqueName, but checks names against an application reference instead of a
		/// folder path. The result is a new BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809357)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetUniqueLayerName([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string Name, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp);

		/// <summary>
		/// lLineStyle is an int and lLineWidth is a double, whatever the prefixes suggest; all four
		/// arguments are by reference. The element comes back as an ILineElement interface.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809358)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ILineElement CreateLineElement([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pLine, [In] [Out] ref int lLineStyle, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRgbColor pColor, [In] [Out] ref double lLineWidth);

		/// <summary>
		/// The marker style is passed as the esriSimpleMarkerStyle enum. CreateMarkerElement2 below
		/// takes the same arguments but passes the style as a short instead.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809359)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IMarkerElement CreateMarkerElement([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPoint pPnt, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRgbColor pClr, [In] [Out] ref int lSize, [In] [Out] ref esriSimpleMarkerStyle esriSMS);

		/// <summary>
		/// Same as CreateMarkerElement except that intEsriSimpleMarkerStyle is a 16-bit short. This
		/// suits callers that hold the style as a number rather than as the enum; the value must
		/// fit in a short.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809360)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IMarkerElement CreateMarkerElement2([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPoint pPnt, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRgbColor pClr, [In] [Out] ref int lSize, [In] [Out] ref short intEsriSimpleMarkerStyle);

		/// <summary>
		/// The count is a 16-bit short, so it cannot represent more than 32767. pMap is passed by
		/// reference, as in most methods here.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809361)]
		public virtual extern short CountOfRasterLayer([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap);

		/// <summary>
		/// cboBox is marshaled as a VARIANT (UnmanagedType.Struct). Any object can be passed boxed
		/// in that VARIANT, unlike the two variants below, which require an IDispatch pointer.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809362)]
		public virtual extern void AddRasterLayerToComboBox([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object cboBox, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap);

		/// <summary>
		/// cboBox is marshaled as a raw IDispatch pointer, so the object passed must support
		/// IDispatch. sText is an extra by-reference BSTR that this combo method alone takes.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809363)]
		public virtual extern void AddRasterLayerToComboBoxEdit([In] [Out] [MarshalAs(UnmanagedType.IDispatch)] ref object cboBox, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sText);

		/// <summary>
		/// Same IDispatch marshaling for cboBox as AddRasterLayerToComboBoxEdit, but it has no text
		/// argument. It returns nothing, so results show only on the passed control.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809364)]
		public virtual extern void AddDirectionRasterLayerToComboBox([In] [Out] [MarshalAs(UnmanagedType.IDispatch)] ref object cboBox, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap);

		/// <summary>
		/// bVisible and bRefreshView default to true when omitted. sName is optional with no
		/// declared default. All five are by reference, so a caller-supplied variable may be
		/// changed.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809365)]
		public virtual extern void AddRasterLayer([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRaster pRaster, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bVisible, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bRefreshView);

		/// <summary>
		/// Same parameter pattern as AddRasterLayer, but it takes an IFeatureClass. bVisible and
		/// bRefresh both default to true.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809366)]
		public virtual extern void AddFeatureLayer([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureClass pFClass, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bVisible, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bRefresh);

		/// <summary>
		/// Takes an already-built ILayer, unlike AddRasterLayer and AddFeatureLayer, which take a
		/// raster or a feature class. It has no visibility or refresh flags.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809367)]
		public virtual extern void AddLayer([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ILayer pLayer);

		/// <summary>
		/// Returns a 16-bit short, so a result above 32767 cannot be represented by this signature.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809368)]
		public virtual extern short NumOfRow([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRaster pRaster);

		/// <summary>
		/// sName and sLocation are in/out BSTRs that can carry values back to the caller, and the
		/// bool result is separate from them. hParentHwnd is a window handle, typed as int through
		/// the stdole OLE_HANDLE alias.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809369)]
		public virtual extern bool BrowseForOutputName([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLocation, [In] [Out] ref esriDatasetType eType, [In] [Out] [ComAliasName("stdole.OLE_HANDLE")] ref int hParentHwnd);

		/// <summary>
		/// sPrefix is an optional VARIANT, not a string, so any value can be passed boxed. It is
		/// the only prefix argument here typed that way; GetUniqueFileName below uses a BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809370)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetUniqueFeatureClassName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pWS, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object sPrefix);

		/// <summary>
		/// When omitted, sPrefix defaults to "ai" and sSuffix to "". For example, passing only a
		/// directory sends "ai" and "" to the COM method. The directory string is also by
		/// reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809371)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetUniqueFileName([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDir, [In] [Out] [Optional] [DefaultParameterValue("ai")] [MarshalAs(UnmanagedType.BStr)] ref string sPrefix, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sSuffix);

		/// <summary>
		/// Takes one by-reference BSTR and returns a BSTR. The input variable may also be modified
		/// by the COM side.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809372)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string SplitFileName([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sWholeName);

		/// <summary>
		/// All four arguments are required [In, Out] BSTR references, so literals cannot be passed
		/// directly; use variables. The bool result is the only value declared as an output.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809373)]
		public virtual extern bool CanCreateFile([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sInString, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sType, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sOutDir, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sOutName);

		/// <summary>
		/// Takes a raster plus an output path and name, both by reference, and returns an
		/// IRasterDataset.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809374)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IRasterDataset MakePermanentGrid([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRaster pRaster, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sOutPath, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sOutName);

		/// <summary>
		/// One of only two methods in this class with no arguments (GetApError is the other). It
		/// returns a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809375)]
		public virtual extern bool CheckSpatialAnalystLicense();

		/// <summary>
		/// Takes the layer path as a by-reference BSTR and returns a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809376)]
		public virtual extern bool DeleteLayerOnDisk([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string LayerPath);

		/// <summary>
		/// Takes the map and the layer, both by reference. It returns void, so callers see no
		/// success flag.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809377)]
		public virtual extern void RemoveLayerInArcMap([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ILayer pLayer);

		/// <summary>
		/// The returned path is a new BSTR, and the ILayer reference may be rewritten because it is
		/// [In, Out].
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809378)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetLayerPath([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ILayer pLayer);

		/// <summary>
		/// bExist is a required by-reference bool, separate from the bool result. Pass a variable
		/// to receive whatever value the COM side leaves in it.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809379)]
		public virtual extern bool MakeSureDirectoryExist([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sPath, [In] [Out] ref bool bExist);

		/// <summary>
		/// Has the same sPath and bExist pair as MakeSureDirectoryExist, but returns an
		/// IRasterWorkspace instead of a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809380)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IRasterWorkspace CreateRasterWorkspace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sPath, [In] [Out] ref bool bExist);

		/// <summary>
		/// sName is passed by value here ([In] only), so it is never written back. sPath is an
		/// optional reference defaulting to "". GetMDBWorkspace further down takes sName by
		/// reference instead.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809381)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace CreateMDBWorkSpace([In] [MarshalAs(UnmanagedType.BStr)] string sName, [In] [Out] ref bool bExist, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sPath);

		/// <summary>
		/// The result is marshaled as a bare IUnknown and surfaces as object. Callers must cast it
		/// to the workspace interface they need; the cast performs a COM QueryInterface and throws
		/// InvalidCastException if the interface is not supported.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809382)]
		[return: MarshalAs(UnmanagedType.IUnknown)]
		public virtual extern object OpenSDEWorkSpace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLocation);

		/// <summary>
		/// Like OpenSDEWorkSpace, it returns an IUnknown-typed object, but it adds a parent window
		/// handle marshaled as an OLE_HANDLE int by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809383)]
		[return: MarshalAs(UnmanagedType.IUnknown)]
		public virtual extern object OpenShapeFileWorkSpace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLocation, [In] [Out] [ComAliasName("stdole.OLE_HANDLE")] ref int hParentHwnd);

		/// <summary>
		/// Same signature as OpenShapeFileWorkSpace: a location string and a window handle in, an
		/// untyped COM object out.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809384)]
		[return: MarshalAs(UnmanagedType.IUnknown)]
		public virtual extern object OpenAccessWorkSpace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLocation, [In] [Out] [ComAliasName("stdole.OLE_HANDLE")] ref int hParentHwnd);

		/// <summary>
		/// Shares the signature of the two methods above. Callers cast the returned object.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809385)]
		[return: MarshalAs(UnmanagedType.IUnknown)]
		public virtual extern object OpenVectorWorkSpace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLocation, [In] [Out] [ComAliasName("stdole.OLE_HANDLE")] ref int hParentHwnd);

		/// <summary>
		/// The connection string is a by-reference BSTR, and the result is already typed as
		/// IFeatureWorkspace, unlike the object-returning Open…WorkSpace methods above.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809386)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureWorkspace OpenFeatureWorkspace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sConnect);

		/// <summary>
		/// This and the next three LocationSupports methods share one shape: one by-reference
		/// container string in, a bool out.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809387)]
		public virtual extern bool LocationSupportsAccess([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sContainer);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809388)]
		public virtual extern bool LocationSupportsSDE([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sContainer);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809389)]
		public virtual extern bool LocationSupportsRasters([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sContainer);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809390)]
		public virtual extern bool LocationSupportsTins([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sContainer);

		/// <summary>
		/// Takes two by-reference BSTRs, a database name and a dataset name, and returns a bool.
		/// IsSDEDataset below has the same shape.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809391)]
		public virtual extern bool IsAccessDataset([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDBName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDSName);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809392)]
		public virtual extern bool IsSDEDataset([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDBName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDSName);

		/// <summary>
		/// The container is passed as a VARIANT (UnmanagedType.Struct), not as a BSTR like the
		/// LocationSupports methods, so a boxed string or another value can be given.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809393)]
		public virtual extern bool IsCoverage([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object sContainer);

		/// <summary>
		/// Returns IWorkspace typed, in contrast to OpenSDEWorkSpace, which returns an untyped
		/// IUnknown object.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809394)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace OpenSDEWorkspaceWithConnection([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sConnect);

		/// <summary>
		/// bAsActiveView defaults to false and MapViewName to "". So a call with only the document
		/// and map name sends false and an empty view name.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809395)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IMap CreateMap([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sMapName, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bAsActiveView, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string MapViewName);

		/// <summary>
		/// IsRaster is a required by-reference bool. sTitle is optional with no default. pHwnd is
		/// an OLE_HANDLE int passed by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809396)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace BrowseForWorkSpace([In] [Out] [ComAliasName("stdole.OLE_HANDLE")] ref int pHwnd, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLocation, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] ref bool IsRaster, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sTitle);

		/// <summary>
		/// Returns a dCollection interface built from the document and a dataset name.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809397)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern dCollection GetAllLayersByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDatasetName);

		/// <summary>
		/// sName is by value here and cannot be written back, unlike most string arguments in this
		/// class.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809398)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IMap GetMapByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [MarshalAs(UnmanagedType.BStr)] string sName);

		/// <summary>
		/// bCreate is a required by-reference bool. Pass a variable, since the COM side may update
		/// it.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809399)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IMap GetMapByElementName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string MapElementName, [In] [Out] ref bool bCreate);

		/// <summary>
		/// Both arguments are by reference and the method returns void, so any effect shows only on
		/// the element object.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809400)]
		public virtual extern void SetElementName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IElement pElement, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName);

		/// <summary>
		/// sName is by value. The short result is limited to 16 bits.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809401)]
		public virtual extern short RemoveElementsByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [MarshalAs(UnmanagedType.BStr)] string sName);

		/// <summary>
		/// Like RemoveElementsByName, it returns a short, but it works on the whole document and
		/// takes sName by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809402)]
		public virtual extern short RemoveAllLayersByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName);

		/// <summary>
		/// The first two table names are optional with no default. The three field names default to
		/// "LAYERKEY", "HYDROID" and "LAYERNAME". For example, passing only pWorkspace sends those
		/// three literal field names.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809403)]
		public virtual extern bool CreateUniqueIdTables([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string UniqueIdTableName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string LayerKeyTableName, [In] [Out] [Optional] [DefaultParameterValue("LAYERKEY")] [MarshalAs(UnmanagedType.BStr)] ref string LayerKeyFld, [In] [Out] [Optional] [DefaultParameterValue("HYDROID")] [MarshalAs(UnmanagedType.BStr)] ref string UniqueIdFld, [In] [Out] [Optional] [DefaultParameterValue("LAYERNAME")] [MarshalAs(UnmanagedType.BStr)] ref string LayerNameFld);

		/// <summary>
		/// sMsg defaults to "" and is by reference, so a message can come back in the caller's
		/// variable when one is passed. pSchemaWorkspace is optional. The result is a short, not a
		/// bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809404)]
		public virtual extern short AllFieldsOk([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ApLayer oLayerIn, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ApFields cFields, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pSchemaWorkspace, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sMsg);

		/// <summary>
		/// DatasetName alone is by value. DatasetType defaults to esriDTAny, and pWorkspace is an
		/// optional by-reference slot.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809406)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IGeoDataset GetDatasetByName([In] [Out] [ComAliasName("stdole.OLE_HANDLE")] ref int hParentHwnd, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string WorkSpaceName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string DatasetsName, [In] [MarshalAs(UnmanagedType.BStr)] string DatasetName, [In] [Out] [Optional] [DefaultParameterValue(esriDatasetType.esriDTAny)] ref esriDatasetType DatasetType, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace);

		/// <summary>
		/// pSR is an optional ISpatialReference with no default. The workspace and name are
		/// required and by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809407)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureDataset CreateDataset([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string Name, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace WorkSpace, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref ISpatialReference pSR);

		/// <summary>
		/// pCLSID and pCLSEXT carry IDispatchConstant, marking their default as an IDispatch
		/// constant when omitted. intFeatureType defaults to the short 1, shpFieldName to "SHAPE",
		/// and ConfigKeyWord to "".
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809408)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureClass CreateWorkspaceFeatureClass([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pFeatureWorkspace, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFields pFields, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref UID pCLSID, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref UID pCLSEXT, [In] [Out] [Optional] [DefaultParameterValue((short)1)] ref short intFeatureType, [In] [Out] [Optional] [DefaultParameterValue("SHAPE")] [MarshalAs(UnmanagedType.BStr)] ref string shpFieldName, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string ConfigKeyWord);

		/// <summary>
		/// The longest signature here. geomType defaults to esriGeometryPoint, OIDFldName to "OID",
		/// ShpFldName to "Shape" (a different casing from the "SHAPE" default above), bHasM and
		/// bHasZ to false, and GridSize to 0.0. featType has no default and must be supplied.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809410)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureClass CreateDatasetFeatureClass([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureDataset pFDS, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string strName, [In] [Out] ref esriFeatureType featType, [In] [Out] [Optional] [DefaultParameterValue(esriGeometryType.esriGeometryPoint)] ref esriGeometryType geomType, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IFields pFields, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref UID pCLSID, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref UID pCLSEXT, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string strConfigWord, [In] [Out] [Optional] [DefaultParameterValue("OID")] [MarshalAs(UnmanagedType.BStr)] ref string OIDFldName, [In] [Out] [Optional] [DefaultParameterValue("Shape")] [MarshalAs(UnmanagedType.BStr)] ref string ShpFldName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref ISpatialReference SpatialRef, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bHasM, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bHasZ, [In] [Out] [Optional] [DefaultParameterValue(0.0)] ref double GridSize);

		/// <summary>
		/// TargetName and pExcludedFields are optional with no defaults. The excluded list is an
		/// ApFields interface, not a collection of strings.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809412)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureClass CopyFeatureClass2Dataset([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureDataset pFeatureDatasetTarget, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureClass pFeatureClassSource, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string TargetName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref ApFields pExcludedFields);

		/// <summary>
		/// Takes a by-reference BSTR and returns a new BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809413)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetLastName([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName);

		/// <summary>
		/// Like CopyFeatureClass2Dataset, but it targets a feature workspace and returns a bare
		/// IUnknown object. Callers cast the result.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809414)]
		[return: MarshalAs(UnmanagedType.IUnknown)]
		public virtual extern object CopyFeatureClass2Workspace([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pWorkspace, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureClass pFeatureClassSource, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string TargetName);

		/// <summary>
		/// GridSize defaults to 0.0, avgNumPts to short 0, hasM and hasZ to false, and ShpFldName
		/// to "Shape". Only geomType is required.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809415)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IField CreateGeometryField([In] [Out] ref esriGeometryType geomType, [In] [Out] [Optional] [DefaultParameterValue(0.0)] ref double GridSize, [In] [Out] [Optional] [DefaultParameterValue((short)0)] ref short avgNumPts, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool hasM, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool hasZ, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref ISpatialReference SpatialRef, [In] [Out] [Optional] [DefaultParameterValue("Shape")] [MarshalAs(UnmanagedType.BStr)] ref string ShpFldName);

		/// <summary>
		/// sName is passed by value. Compare OpenFeatureClass further down, which takes the name by
		/// reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809416)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureClass GetpFeatureClassInWorkspace([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pFeatureWorkspace, [In] [MarshalAs(UnmanagedType.BStr)] string sName);

		/// <summary>
		/// Takes an IDataset rather than a workspace, with a by-value name.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809417)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureClass GetpFeatureClass([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IDataset pDataset, [In] [MarshalAs(UnmanagedType.BStr)] string sName);

		/// <summary>
		/// Both the field and the new name are by reference, and a new IField comes back as the
		/// result.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809418)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IField RenamepField([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IField pField, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName);

		/// <summary>
		/// Same parameters as CreateMDBWorkSpace, except that sName is by reference here and can be
		/// written back. sPath defaults to "".
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809419)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace GetMDBWorkspace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] ref bool bExist, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sPath);

		/// <summary>
		/// blnNullable defaults to true. intLength and intPrecision are optional shorts with no
		/// declared default. CreateIField further down adds a scale and a domain.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809420)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IField CreateField([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string strName, [In] [Out] ref esriFieldType FieldType, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string strAliasName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IGeometryDef geoDef, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool blnNullable, [In] [Out] [Optional] ref short intLength, [In] [Out] [Optional] ref short intPrecision);

		/// <summary>
		/// Takes a coded-value domain and a by-value string, and returns a BSTR. pDomainGetValue
		/// further down has the matching shape.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809421)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string pDomainGetName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ICodedValueDomain pDomain, [In] [MarshalAs(UnmanagedType.BStr)] string sValue);

		/// <summary>
		/// Takes the document and a by-reference map name, and returns nothing.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809422)]
		public virtual extern void AddNewMap([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sMapName);

		/// <summary>
		/// Takes the document and a by-reference name, and returns a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809423)]
		public virtual extern bool ElementNameExist([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName);

		/// <summary>
		/// pMap is an optional by-reference IMap with no default, so a caller that passes a
		/// variable may get a map written back into it.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809424)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetMapElementName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap);

		/// <summary>
		/// Takes only the document and returns all results in one BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809425)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetMapElementNames([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc);

		/// <summary>
		/// WorkspacePath is a by-value string with a C# default of "", so it can be left out
		/// without any COM optional handling.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809426)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ILayer GetpLayerByDatasetName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDataSetNameIn, [In] [MarshalAs(UnmanagedType.BStr)] string WorkspacePath = "");

		/// <summary>
		/// sLayerName is by value and bCaseSensitive is a required by-reference bool. The index
		/// comes back as a short.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809427)]
		public virtual extern short GetLayerIndex([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [MarshalAs(UnmanagedType.BStr)] string sLayerName, [In] [Out] ref bool bCaseSensitive);

		/// <summary>
		/// iSubType is a 32-bit int by reference, and sLayerName is a by-reference BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809428)]
		public virtual extern void SetEditLayerByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IEditor pEditor, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLayerName, [In] [Out] ref int iSubType);

		/// <summary>
		/// whereClause defaults to "". The spatial relation is an esriSpatialRelEnum passed by
		/// reference. The cursor is returned, not written into an argument.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809429)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureCursor SpatialQuery([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureClass pFeatureClassIN, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry searchGeometry, [In] [Out] ref esriSpatialRelEnum spatialRelation, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string whereClause);

		/// <summary>
		/// Takes the map and a polygon by reference and returns void.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809430)]
		public virtual extern void DrawPolygonXOR([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPolygon m_pPolygon);

		/// <summary>
		/// pMap is passed by value here, unlike most map parameters in this class, so the caller's
		/// map variable cannot be replaced. bCaseSensitive is still by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809431)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureLayer GetpFeatureLayer([In] [MarshalAs(UnmanagedType.Interface)] IMap pMap, [In] [MarshalAs(UnmanagedType.BStr)] string LayerName, [In] [Out] ref bool bCaseSensitive);

		/// <summary>
		/// Mirrors GetpFeatureLayer (by-value map, by-reference case flag) and returns
		/// IRasterLayer.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809432)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IRasterLayer GetpRasterLayer([In] [MarshalAs(UnmanagedType.Interface)] IMap pMap, [In] [MarshalAs(UnmanagedType.BStr)] string LayerName, [In] [Out] ref bool bCaseSensitive);

		/// <summary>
		/// strDatasetName is by value, and intDataType defaults to esriDTAny when omitted.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809433)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IDataset GetpDataset([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [MarshalAs(UnmanagedType.BStr)] string strDatasetName, [In] [Out] [Optional] [DefaultParameterValue(esriDatasetType.esriDTAny)] ref esriDatasetType intDataType);

		/// <summary>
		/// Both the feature workspace and the table name are by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809434)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITable GetpTableInWorkspace([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pWorkspace, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string strTableName);

		/// <summary>
		/// iDataType defaults to esriDTAny, and WorkspacePath is a by-value string with a C#
		/// default of "".
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809435)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITable GetpTable([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string strTableName, [In] [Out] [Optional] [DefaultParameterValue(esriDatasetType.esriDTAny)] ref esriDatasetType iDataType, [In] [MarshalAs(UnmanagedType.BStr)] string WorkspacePath = "");

		/// <summary>
		/// FlashLine, FlashPolygon and FlashPoint share one signature: screen display, geometry,
		/// nTimes as a short, and lInterval as an int, all by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809436)]
		public virtual extern void FlashLine([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IScreenDisplay pDisplay, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pGeometry, [In] [Out] ref short nTimes, [In] [Out] ref int lInterval);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809437)]
		public virtual extern void FlashPolygon([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IScreenDisplay pDisplay, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pGeometry, [In] [Out] ref short nTimes, [In] [Out] ref int lInterval);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809438)]
		public virtual extern void FlashPoint([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IScreenDisplay pDisplay, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pGeometry, [In] [Out] ref short nTimes, [In] [Out] ref int lInterval);

		/// <summary>
		/// Unlike the three Flash methods above, it takes a feature and a document instead of a
		/// display and a geometry. It still takes nTimes and lInterval.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809439)]
		public virtual extern void FlashFeature([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeature pFeature, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] ref short nTimes, [In] [Out] ref int lInterval);

		/// <summary>
		/// Both arguments are VARIANTs. Forms is optional with no declared default.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809440)]
		public virtual extern bool IsFormLoaded([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object TheFormToFind, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object Forms);

		/// <summary>
		/// Takes a map by reference and returns an IWorkspace.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809441)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace GetWorkSpace([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap);

		/// <summary>
		/// Both points are by reference and the result is a double.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809442)]
		public virtual extern double GetPointDistance([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPoint pPointA, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPoint pPointB);

		/// <summary>
		/// DrawPoint, DrawPolygon and DrawPolyline take the document, a symbol and a geometry of
		/// the matching type, and return void.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809443)]
		public virtual extern void DrawPoint([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ISymbol pSymbol, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPoint pPoint);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809444)]
		public virtual extern void DrawPolygon([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ISymbol pSymbol, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPolygon pPolygon);

		/// <summary>
		/// bRefresh defaults to false, sName to "ExtentRect", and bOnlyOne to false. The envelope
		/// is typed as IEnvelope2.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809445)]
		public virtual extern void DrawExtent([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IEnvelope2 pEnv, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bRefresh, [In] [Out] [Optional] [DefaultParameterValue("ExtentRect")] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bOnlyOne);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809446)]
		public virtual extern void DrawPolyline([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ISymbol pSymbol, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPolyline pPolyLine);

		/// <summary>
		/// lOutLineWidth is a double. The line and fill styles are the esriSimpleLineStyle and
		/// esriSimpleFillStyle enums, and all six arguments are required.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809447)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IPolygonElement CreatePolygonElement([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pPolygon, [In] [Out] ref esriSimpleLineStyle lOutLineStyle, [In] [Out] ref double lOutLineWidth, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRgbColor pColorOutLine, [In] [Out] ref esriSimpleFillStyle lFillStyle, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRgbColor pColorFill);

		/// <summary>
		/// All six arguments are optional VARIANTs with no declared defaults, so a caller can pass
		/// a boxed value for any subset and omit the rest.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809448)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ISimpleMarkerSymbol CreateSimpleMarkerSymbol([In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourColor, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourAngle, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourSize, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourStyle, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourXoffset, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourYOffset);

		/// <summary>
		/// The three arguments are optional VARIANTs, following the same pattern as
		/// CreateSimpleMarkerSymbol.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809449)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ISimpleLineSymbol CreateSimpleLineSymbol([In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourColor, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourStyle, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourWidth);

		/// <summary>
		/// yourOutLine is a VARIANT like the others, so any outline object must be passed boxed.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809450)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ISimpleFillSymbol CreateSimpleFillSymbol([In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourColor, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourOutLine, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object yourStyle);

		/// <summary>
		/// The three color components are 32-bit ints passed by reference, and the result is an
		/// IRgbColor.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809451)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IRgbColor GetRGBColor([In] [Out] ref int yourRed, [In] [Out] ref int yourGreen, [In] [Out] ref int yourBlue);

		/// <summary>
		/// bCaseSensitive is a VARIANT whose declared default is false. GetpFeatureLayer and
		/// GetpRasterLayer type the same flag as a plain bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809452)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ILayer GetpLayerByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [MarshalAs(UnmanagedType.BStr)] string LayerName, [In] [Out] [Optional] [DefaultParameterValue(false)] [MarshalAs(UnmanagedType.Struct)] ref object bCaseSensitive);

		/// <summary>
		/// pPoints is an IPointCollection by reference and is separate from the bool result.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809453)]
		public virtual extern bool GetIntersectPoints([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureLayer pInLayer, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ILine pInLine, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPointCollection pPoints);

		/// <summary>
		/// Takes a map by reference and returns a double.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809454)]
		public virtual extern double GetSizeOfOnePixel([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap);

		/// <summary>
		/// Returns a dCollection built from a feature layer and a domain name. ReturnRangeDomain
		/// below has the same shape.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809455)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern dCollection ReturnCodedDomain([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureLayer pFeatLayer, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDomainName);

		/// <summary>
		/// bUseKey defaults to true and sDefaultValue to "". cboBox is a VARIANT here, unlike the
		/// IDispatch-marshaled combo parameters above.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809456)]
		public virtual extern bool AddtoCombo([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref dCollection dCol, [In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object cboBox, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bUseKey, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sDefaultValue);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809457)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern dCollection ReturnRangeDomain([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureLayer pFeatLayer, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDomainName);

		/// <summary>
		/// chkBox is a VARIANT, and the result is also returned as a VARIANT (object).
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809458)]
		[return: MarshalAs(UnmanagedType.Struct)]
		public virtual extern object AddtoCheck([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref dCollection dCollDomain, [In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object chkBox);

		/// <summary>
		/// Takes a dCollection and a text box boxed in a VARIANT, and returns a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809459)]
		public virtual extern bool textCheck([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref dCollection dCollDomain, [In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object txtBox);

		/// <summary>
		/// Same arguments as textCheck, but it returns void.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809460)]
		public virtual extern void SetTxtToolTip([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref dCollection dCollDomain, [In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object txtBox);

		/// <summary>
		/// Takes the control as a VARIANT and an IRangeDomain, rather than the dCollection that
		/// SetTxtToolTip uses.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809461)]
		public virtual extern void SetTextBoxToolTip([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object oCtl, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRangeDomain pDomain);

		/// <summary>
		/// sDefaultValue is optional with no declared default. The result is a 32-bit int.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809462)]
		public virtual extern int pDomainSetCboBox([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object oBox, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ICodedValueDomain pDomain, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sDefaultValue);

		/// <summary>
		/// The reverse lookup of pDomainGetName: a by-value string in, a BSTR out.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809463)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string pDomainGetValue([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ICodedValueDomain pDomain, [In] [MarshalAs(UnmanagedType.BStr)] string sName);

		/// <summary>
		/// ErasePoints, ErasePoint, ErasePolygon and ErasePolyline each default nPixels to short
		/// 10. For example, ErasePoint(ref map, ref pt) sends 10.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809464)]
		public virtual extern void ErasePoints([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPointCollection pPoints, [In] [Out] [Optional] [DefaultParameterValue((short)10)] ref short nPixels);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809465)]
		public virtual extern void ErasePoint([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPoint pPoint, [In] [Out] [Optional] [DefaultParameterValue((short)10)] ref short nPixels);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809466)]
		public virtual extern void ErasePolygon([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPolygon pPolygon, [In] [Out] [Optional] [DefaultParameterValue((short)10)] ref short nPixels);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809467)]
		public virtual extern void ErasePolyline([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPolyline pPolyLine, [In] [Out] [Optional] [DefaultParameterValue((short)10)] ref short nPixels);

		/// <summary>
		/// The year, month and day shorts and the separator string are all optional with no
		/// declared default. They are by reference, so values can come back through them.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809468)]
		public virtual extern bool ChkDate([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string strDate, [In] [Out] [Optional] ref short iYear, [In] [Out] [Optional] ref short iMonth, [In] [Out] [Optional] ref short iDay, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string strSep);

		/// <summary>
		/// pApp is a VARIANT here, while most other methods take the application as an AppRef
		/// interface.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809469)]
		public virtual extern bool ChkEditState([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object pApp);

		/// <summary>
		/// Takes a feature layer by reference and returns an IWorkspace.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809470)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace GetWorkSpaceOfFeatureLayer([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureLayer pFeatureLayer);

		/// <summary>
		/// Takes a feature layer and a by-reference table name, and returns an ITable.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809471)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITable GetpTableViaFeatureLayer([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureLayer pFeatureLayer, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sTableName);

		/// <summary>
		/// cFields is an optional VBA Collection. CreatepTableWithApFields below takes an ApFields
		/// interface instead.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809472)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITable CreatepTable([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pWorkspace, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sTableName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref Collection cFields);

		/// <summary>
		/// Same as CreatepTable, but the field list is a required ApFields interface.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809473)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITable CreatepTableWithApFields([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pWorkspace, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sTableName, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ApFields pApFields);

		/// <summary>
		/// Takes an ApFields interface and returns a VBA Collection. That Collection is the type
		/// CreatepTable's optional cFields parameter accepts.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809474)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern Collection ApFields2cFields([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ApFields pApFields);

		/// <summary>
		/// GetMxdFullName, GetMxdName and GetMxdPath each take an application reference and return
		/// a BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809475)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetMxdFullName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809476)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetMxdName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809477)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetMxdPath([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp);

		/// <summary>
		/// pField is optional with no declared default, while pTable is required.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809478)]
		public virtual extern bool AddField2ITable([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ITable pTable, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IField pField);

		/// <summary>
		/// OIDFieldName defaults to "OBJECTID", shpFieldName to "SHAPE", and GridSize to 0.0.
		/// bLayerExist is an optional by-reference bool with no default. The short result is
		/// separate from that flag.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809479)]
		public virtual extern short CreateFeatureLayerFromApLayer([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ApLayer oApLayer, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [Out] [Optional] [DefaultParameterValue("OBJECTID")] [MarshalAs(UnmanagedType.BStr)] ref string OIDFieldName, [In] [Out] [Optional] [DefaultParameterValue("SHAPE")] [MarshalAs(UnmanagedType.BStr)] ref string shpFieldName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref ISpatialReference pSpatialRef, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pSchemaWorkspace, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref UID CLSID, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref UID extCLSID, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string ConfigKeyWord, [In] [Out] [Optional] [DefaultParameterValue(0.0)] ref double GridSize, [In] [Out] [Optional] ref bool bLayerExist);

		/// <summary>
		/// pQF carries IDispatchConstant, so omitting it supplies an IDispatch constant default.
		/// The count comes back as a 32-bit int.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809480)]
		public virtual extern int Try2RemoveRecords([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ITable pTable, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref IQueryFilter pQF);

		/// <summary>
		/// Extends CreateField with intScale and an optional IDomain. blnNullable still defaults to
		/// true.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809481)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IField CreateIField([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string strName, [In] [Out] ref esriFieldType FieldType, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string strAliasName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IGeometryDef geoDef, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool blnNullable, [In] [Out] [Optional] ref short intLength, [In] [Out] [Optional] ref short intPrecision, [In] [Out] [Optional] ref short intScale, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IDomain pDomain);

		/// <summary>
		/// All three arguments are required and by reference, and the result is a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809482)]
		public virtual extern bool RemoveAllRecords([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ITable pTable, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace);

		/// <summary>
		/// UseExistingLayer is a short defaulting to 0, not a bool. TargetFeatureClassName,
		/// pTargetWorkSpace and pExcludedFields are optional with no defaults.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809483)]
		public virtual extern int CopyFeatureClassWithData([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureClass pSourceFeatureClass, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string TargetDataSetName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string TargetFeatureClassName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pTargetWorkSpace, [In] [Out] [Optional] [DefaultParameterValue((short)0)] ref short UseExistingLayer, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref ApFields pExcludedFields);

		/// <summary>
		/// sName is passed by value, so the caller's string is unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809484)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetLayerBaseName([In] [MarshalAs(UnmanagedType.BStr)] string sName);

		/// <summary>
		/// Qualifier defaults to "." and OwnerName to "". For example, passing only a dataset name
		/// sends "." and "" as the other two values.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809485)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetDatasetBaseName([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string DatasetName, [In] [Out] [Optional] [DefaultParameterValue(".")] [MarshalAs(UnmanagedType.BStr)] ref string Qualifier, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string OwnerName);

		/// <summary>
		/// Both names are by value, and the method returns a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809486)]
		public virtual extern bool HasSameBaseName([In] [MarshalAs(UnmanagedType.BStr)] string sName, [In] [MarshalAs(UnmanagedType.BStr)] string sNameToCompare);

		/// <summary>
		/// bMainNameOnly defaults to false, and sName is by value.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809487)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureLayer GetpLayerByFeatureClassName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [MarshalAs(UnmanagedType.BStr)] string sName, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bMainNameOnly);

		/// <summary>
		/// Takes a source and a target workspace by reference and returns a short.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809488)]
		public virtual extern short CopyDomains([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pFromWorkSpace, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pToWorkSpace);

		/// <summary>
		/// Takes an IWorkspaceEdit by reference and returns a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809489)]
		public virtual extern bool GetWorkspaceEditStatus([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspaceEdit pWorkSpaceEdit);

		/// <summary>
		/// Takes an IDataset by reference and returns a BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809490)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetFeatureDatasetName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IDataset pDataset);

		/// <summary>
		/// Takes the dataset by reference, so the caller's variable may be changed by the COM side.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809491)]
		public virtual extern bool DeleteDataset([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IDataset pDataset);

		/// <summary>
		/// pExt carries IDispatchConstant, so omitting it supplies an IDispatch constant default.
		/// The result is an IRasterAnalysisEnvironment.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809493)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IRasterAnalysisEnvironment SetAnalysisEnvironment([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeoDataset pGeoGrid, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref IEnvelope pExt);

		/// <summary>
		/// AsVersioned defaults to true when omitted.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809494)]
		public virtual extern bool Try2RegisterAsVersioned([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IDataset TargetDataset, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool AsVersioned);

		/// <summary>
		/// Same as IsFormLoaded, except that the form is identified by a by-reference BSTR name.
		/// Forms is still an optional VARIANT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809495)]
		public virtual extern bool IsFormLoadedByName([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string FormName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object Forms);

		/// <summary>
		/// Takes a geometry by reference and returns a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809496)]
		public virtual extern bool bGeometryOK([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pGeoShape);

		/// <summary>
		/// ServerName and UserName are by-value strings with C# defaults of "". GetWorkSpaceViaMap
		/// and WorkspaceOK below share them.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809497)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace GetWorkspaceViaApp([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [MarshalAs(UnmanagedType.BStr)] string ServerName = "", [In] [MarshalAs(UnmanagedType.BStr)] string UserName = "");

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809498)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace GetWorkSpaceViaMap([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [MarshalAs(UnmanagedType.BStr)] string ServerName = "", [In] [MarshalAs(UnmanagedType.BStr)] string UserName = "");

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809499)]
		public virtual extern bool WorkspaceOK([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [MarshalAs(UnmanagedType.BStr)] string ServerName = "", [In] [MarshalAs(UnmanagedType.BStr)] string UserName = "");

		/// <summary>
		/// The feature class name is a by-reference BSTR, and both arguments are required.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809500)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureClass OpenFeatureClass([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pFeatureWorkspace, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string FeatureClassName);

		/// <summary>
		/// dExpandRatio and dRatioOfShpExt default to 0.0, bRefresh to true, and ZoomScale to 0f.
		/// ZoomScale is a float, not a double.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809501)]
		public virtual extern void Zoom2Geometry([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pGeom, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [Optional] [DefaultParameterValue(0.0)] ref double dExpandRatio, [In] [Out] [Optional] [DefaultParameterValue(0.0)] ref double dRatioOfShpExt, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bRefresh, [In] [Out] [Optional] [DefaultParameterValue(0f)] ref float ZoomScale);

		/// <summary>
		/// dExpandRatio is a required by-reference double, and a new IEnvelope is returned.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809503)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IEnvelope EnvelopeExpand([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IEnvelope pEnv, [In] [Out] ref double dExpandRatio);

		/// <summary>
		/// Takes the document and a by-reference map name, and returns an IEnvelope.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809506)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IEnvelope GetMapExtentByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string MapName);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809507)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IEnvelope GetMapExtent([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pSourceMap);

		/// <summary>
		/// bFromBeginning defaults to true and bCaseSensitive to false. sName is by value.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809508)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IElement FindElementByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGraphicsContainer pGraphicsContainer, [In] [MarshalAs(UnmanagedType.BStr)] string sName, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bFromBeginning, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bCaseSensitive);

		/// <summary>
		/// Takes the document, the target map and a source extent, all by reference, and returns an
		/// IEnvelope.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809509)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IEnvelope GetPlotExtent([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pTargetMap, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IEnvelope pSourceExtent);

		/// <summary>
		/// sDataPath is optional with no declared default.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809510)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITable OpenTable([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sTableName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sDataPath);

		/// <summary>
		/// Both arguments are by value, so neither caller variable can be replaced.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809511)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IPoint SnapToCellCenter([In] [MarshalAs(UnmanagedType.Interface)] IPoint pPoint, [In] [MarshalAs(UnmanagedType.Interface)] IRaster pRaster);

		/// <summary>
		/// sMsg and sTitle are by-value strings defaulting to "". bSilent is a VARIANT defaulting
		/// to true.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809512)]
		public virtual extern bool IsDocumentSaved([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] string sMsg, [In] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] string sTitle, [In] [Out] [Optional] [DefaultParameterValue(true)] [MarshalAs(UnmanagedType.Struct)] ref object bSilent);

		/// <summary>
		/// size defaults to int 6, style and zOrder to short 0, sName to "pnt", and bOnlyOne and
		/// bRefresh to false. pColor carries IDispatchConstant.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809513)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IMarkerElement AddGraphicPoint([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IPoint pPoint, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [Optional] [DefaultParameterValue(6)] ref int size, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref IColor pColor, [In] [Out] [Optional] [DefaultParameterValue((short)0)] ref short style, [In] [Out] [Optional] [DefaultParameterValue("pnt")] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bOnlyOne, [In] [Out] [Optional] [DefaultParameterValue((short)0)] ref short zOrder, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bRefresh);

		/// <summary>
		/// Like AddGraphicPoint, but it takes an ICurve. size is a short defaulting to 2, and sName
		/// defaults to "line".
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809514)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ILineElement AddGraphicLine([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ICurve pCurve, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [Optional] [DefaultParameterValue((short)2)] ref short size, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref IColor pColor, [In] [Out] [Optional] [DefaultParameterValue((short)0)] ref short style, [In] [Out] [Optional] [DefaultParameterValue("line")] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bOnlyOne, [In] [Out] [Optional] [DefaultParameterValue((short)0)] ref short zOrder, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bRefresh);

		/// <summary>
		/// The outline style defaults to esriSLSSolid, the width to short 2, the fill to
		/// esriSFSDiagonalCross, and sName to "poly". zOrder is optional with no declared default,
		/// unlike the two AddGraphic methods above.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809515)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IPolygonElement AddGraphicPolygon([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pPolygon, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [Optional] [DefaultParameterValue(esriSimpleLineStyle.esriSLSSolid)] ref esriSimpleLineStyle lOutLineStyle, [In] [Out] [Optional] [DefaultParameterValue((short)2)] ref short lOutLineWidth, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref IRgbColor pColorOutLine, [In] [Out] [Optional] [DefaultParameterValue(esriSimpleFillStyle.esriSFSDiagonalCross)] ref esriSimpleFillStyle lFillStyle, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref IRgbColor pColorFill, [In] [Out] [Optional] [DefaultParameterValue("poly")] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bOnlyOne, [In] [Out] [Optional] ref short zOrder, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bRefresh);

		/// <summary>
		/// pRasterWorkspace carries IDispatchConstant and sNameFilter defaults to "". The short
		/// result holds at most 32767.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809516)]
		public virtual extern short try2RemoveTempRasters([In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref IRasterWorkspace pRasterWorkspace, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sNameFilter);

		/// <summary>
		/// sDir and sNameFilter both default to "".
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809517)]
		public virtual extern short try2RemoveTempFiles([In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sDir, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sNameFilter);

		/// <summary>
		/// sNamePrefix and sFeatureDatasetName default to "". pWorkspace is optional with no
		/// declared default.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809518)]
		public virtual extern short try2RemoveTempFeatureClasses([In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sNamePrefix, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sFeatureDatasetName);

		/// <summary>
		/// sFileNames is a System.Array passed by reference, so the COM side can assign a different
		/// array into the caller's variable. sDir and sNameFilter default to "".
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809520)]
		public virtual extern short getFileNames([In] [Out] ref Array sFileNames, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sDir, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sNameFilter);

		/// <summary>
		/// WorkspaceType defaults to "VECTOR". sPath is optional with no declared default.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809521)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IWorkspace OpenTempWorkspace([In] [Out] [Optional] [DefaultParameterValue("VECTOR")] [MarshalAs(UnmanagedType.BStr)] ref string WorkspaceType, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sPath);

		/// <summary>
		/// strArray is a by-reference Array, and pApp is optional. The result is a BSTR.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809522)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetInputList([In] [Out] ref Array strArray, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp);

		/// <summary>
		/// bExist and dParams are both required by-reference arguments.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809523)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFeatureClass CopyFeatureClass([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureClass pFeatureClass, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [Out] ref bool bExist, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref dCollection dParams);

		/// <summary>
		/// bCopyData and bCleanRecs default to false. sTargetName, sConfigKey and bExist are
		/// optional with no default. cExcludedFields carries IDispatchConstant.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809524)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITable CopyTable([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ITable pTableSource, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pWorkspaceTarget, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bCopyData, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sTargetName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sConfigKey, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bCleanRecs, [In] [Out] [Optional] ref bool bExist, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref ApFields cExcludedFields);

		/// <summary>
		/// Takes one by-reference BSTR and returns nothing.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809525)]
		public virtual extern void SetMsg([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string strMsg);

		/// <summary>
		/// sTitle defaults to "". OwnerForm is an optional IDispatch, and ShowModal defaults to
		/// FormShowConstants.vbModal.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809526)]
		public virtual extern void ShowMsgBox([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string strMsg, [In] [Out] [Optional] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sTitle, [In] [Out] [Optional] [MarshalAs(UnmanagedType.IDispatch)] ref object OwnerForm, [In] [Out] [Optional] [DefaultParameterValue(FormShowConstants.vbModal)] ref FormShowConstants ShowModal);

		/// <summary>
		/// The method returns void, so the cursor can only reach the caller through the
		/// by-reference pCursor argument. Pass a variable and read it after the call.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809527)]
		public virtual extern void GetCursor([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ITable pTbl, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sWhere, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ICursor pCursor);

		/// <summary>
		/// pFCursor and nSelected are by reference, so the cursor and the count both come back
		/// through arguments. SelType defaults to esriSelectionResultAdd.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809528)]
		public virtual extern void GetSelectionFCursor([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureLayer pFL, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sWhere, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureCursor pFCursor, [In] [Out] ref int nSelected, [In] [Out] [Optional] [DefaultParameterValue(esriSelectionResultEnum.esriSelectionResultAdd)] ref esriSelectionResultEnum SelType);

		/// <summary>
		/// The four doubles are by reference, so the extent bounds come back through them. The bool
		/// result is separate.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809529)]
		public virtual extern bool GetMapExtentFull([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] ref double xMin, [In] [Out] ref double xMax, [In] [Out] ref double yMin, [In] [Out] ref double yMax);

		/// <summary>
		/// Has the same four by-reference double bounds as GetMapExtentFull, but reads them from an
		/// ISpatialReference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809530)]
		public virtual extern bool GetSpatialDomain([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ISpatialReference pSpRef, [In] [Out] ref double xMin, [In] [Out] ref double xMax, [In] [Out] ref double yMin, [In] [Out] ref double yMax);

		/// <summary>
		/// HYDROIDFLD defaults to "HYDROID", and the result is a 32-bit int.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809531)]
		public virtual extern int GetHydroID([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRow pRow, [In] [Out] [Optional] [DefaultParameterValue("HYDROID")] [MarshalAs(UnmanagedType.BStr)] ref string HYDROIDFLD);

		/// <summary>
		/// The field name is a by-reference BSTR, and the value comes back as a BSTR string,
		/// whatever the field's type.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809532)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetValue([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRow pRow, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string FieldName);

		/// <summary>
		/// pMap is optional with no declared default, and bRefresh defaults to false.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809533)]
		public virtual extern void ReApplySelection([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureLayer pFeatureLayer, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ISelectionSet pSelectionSet, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [Optional] [DefaultParameterValue(false)] ref bool bRefresh);

		/// <summary>
		/// sValue is a VARIANT, so any boxed value can be passed, although GetValue returns only
		/// strings.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809534)]
		public virtual extern bool SetValue([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRow pRow, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string FieldName, [In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object sValue);

		/// <summary>
		/// UniqueIdFld defaults to "HYDROID" and bOverwrite to true. pApp is optional, and the
		/// result is a 32-bit int.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809535)]
		public virtual extern int SetHydroID([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IRow pRow, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref ITable pTable, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp, [In] [Out] [Optional] [DefaultParameterValue("HYDROID")] [MarshalAs(UnmanagedType.BStr)] ref string UniqueIdFld, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bOverwrite);

		/// <summary>
		/// pDataset carries IDispatchConstant, and sVersion is optional with no default. Both are
		/// by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809536)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string getWorkspacePath([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref IDataset pDataset, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string sVersion);

		/// <summary>
		/// Every parameter is by value. nBufferDist is a short with a C# default of 6, and
		/// ThresholdPCT defaults to 0.0.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809537)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IGeoDataset extractByPolygon([In] [MarshalAs(UnmanagedType.Interface)] IGeoDataset pRaster, [In] [MarshalAs(UnmanagedType.Interface)] IPolygon pPolygon, [In] short nBufferDist = 6, [In] double ThresholdPCT = 0.0);

		/// <summary>
		/// pPolygon is by value, but indexOfMaxPoly is a by-reference BSTR, so it can carry a value
		/// back. ThresholdPCT defaults to 0.0.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809538)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern Collection getPolygons([In] [MarshalAs(UnmanagedType.Interface)] IPolygon pPolygon, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string indexOfMaxPoly, [In] [Out] [Optional] [DefaultParameterValue(0.0)] ref double ThresholdPCT);

		/// <summary>
		/// pGeom is by value and the geometry comes back as the result. PolygonCleanUpInternal at
		/// the end takes it by reference instead.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809547)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IGeometry PolygonCleanUp([In] [MarshalAs(UnmanagedType.Interface)] IGeometry pGeom);

		/// <summary>
		/// pFC is by value, optional, and carries IDispatchConstant. The editor and workspace are
		/// by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809548)]
		public virtual extern bool startEditor([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IEditor pEditor, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] IFeatureClass pFC);

		/// <summary>
		/// bSave and sMsg are by value, so the flag and the message go in only and never come back.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809549)]
		public virtual extern bool stopEditor([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IEditor pEditor, [In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IWorkspace pWorkspace, [In] bool bSave, [In] [MarshalAs(UnmanagedType.BStr)] string sMsg);

		/// <summary>
		/// Takes an application reference and returns an IEditor.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809550)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IEditor GetEditor([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp);

		/// <summary>
		/// pPolygon is by reference, so the COM side can replace the caller's geometry variable.
		/// The short result is separate from that geometry.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809559)]
		public virtual extern short PolygonCleanUpInternal([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IGeometry pPolygon);
	}
}
