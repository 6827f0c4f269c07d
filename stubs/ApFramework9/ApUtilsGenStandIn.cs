// Stand-in for the ApFramework9 COM server's ApUtilsGen: the eleven utilities IxtaZa calls (workspaces,
// datasets and layers by name, the document's folder, colours) over the ArcObjects stand-in; see README.md.
using System;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.DataSourcesFile;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;

namespace ApFramework9
{
    public class ApUtilsGenStandIn : ApUtilsGen
    {
        static bool Same(string a, string b, bool caseSensitive = false) =>
            !string.IsNullOrEmpty(a) && string.Equals(a, b, caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase);

        /// <summary>The raster dataset FileName of the workspace (opened from Path when none is given); Nothing when missing.</summary>
        public IRasterDataset OpenRasterDataset(ref string FileName, ref string Path, ref IRasterWorkspace pRasterWK)
        {
            if (pRasterWK == null && !string.IsNullOrEmpty(Path)) pRasterWK = OpenRasterWorkspace(ref Path);
            try { return pRasterWK?.OpenRasterDataset(FileName); }
            catch (Exception) { return null; }
        }

        /// <summary>A folder of ESRI ASCII grids; Nothing when it cannot be opened.</summary>
        public IRasterWorkspace OpenRasterWorkspace(ref string sPath)
        {
            try { return new RasterWorkspaceFactoryClass().OpenFromFile(sPath, 0) as IRasterWorkspace; }
            catch (Exception) { return null; }
        }

        /// <summary>A personal geodatabase (.mdb) has no reader here, so it cannot be opened: Nothing, as on failure.</summary>
        public object OpenAccessWorkSpace(ref string sLocation, ref int hParentHwnd) => null;

        /// <summary>A folder of shapefiles and tables; Nothing when it cannot be opened.</summary>
        public object OpenVectorWorkSpace(ref string sLocation, ref int hParentHwnd)
        {
            try { return new ShapefileWorkspaceFactoryClass().OpenFromFile(sLocation, hParentHwnd); }
            catch (Exception) { return null; }
        }

        /// <summary>The name of the map element (data frame) that shows the map named sName (or pMap); "" when the document has none.</summary>
        public string GetMapElementName(ref IMxDocument pMxDoc, ref string sName, ref IMap pMap)
        {
            string name = pMap != null ? pMap.Name : sName;
            IMaps maps = pMxDoc?.Maps;
            for (int i = 0; maps != null && i < maps.Count; i++)
                if (Same(maps.Item(i).Name, name, true)) return maps.Item(i).Name;
            return "";
        }

        static IDataset Dataset(ILayer layer) => (layer as IFeatureLayer)?.FeatureClass as IDataset ?? layer as IDataset;

        /// <summary>The first layer whose dataset has that name (and lies in WorkspacePath when one is given).</summary>
        public ILayer GetpLayerByDatasetName(ref IMap pMap, ref string sDataSetNameIn, string WorkspacePath = "")
        {
            for (int i = 0; pMap != null && i < pMap.LayerCount; i++)
            {
                IDataset ds = Dataset(pMap.Layer(i));
                if (!Same(ds?.Name, sDataSetNameIn)) continue;
                if (string.IsNullOrEmpty(WorkspacePath) || Same(ds.Workspace?.PathName?.TrimEnd('\\', '/'), WorkspacePath.TrimEnd('\\', '/')))
                    return pMap.Layer(i);
            }
            return null;
        }

        public IRgbColor GetRGBColor(ref int yourRed, ref int yourGreen, ref int yourBlue) =>
            new RgbColorClass { Red = yourRed, Green = yourGreen, Blue = yourBlue };

        /// <summary>The first layer of the map with that name.</summary>
        public ILayer GetpLayerByName(ref IMap pMap, string LayerName, ref object bCaseSensitive)
        {
            bool cs = bCaseSensitive != null && Convert.ToBoolean(bCaseSensitive);
            for (int i = 0; pMap != null && i < pMap.LayerCount; i++)
                if (Same(pMap.Layer(i).Name, LayerName, cs)) return pMap.Layer(i);
            return null;
        }

        /// <summary>The folder of the map document, with a trailing backslash.</summary>
        public string GetMxdPath(ref AppRef pApp) => pApp.DocumentFolder.TrimEnd('\\', '/') + "\\";

        /// <summary>Only ArcSDE datasets can be registered as versioned, and there are none here: always False.</summary>
        public bool Try2RegisterAsVersioned(ref IDataset TargetDataset, ref bool AsVersioned) => false;

        /// <summary>The feature class of the workspace; Nothing when it is missing.</summary>
        public IFeatureClass OpenFeatureClass(ref IFeatureWorkspace pFeatureWorkspace, ref string FeatureClassName)
        {
            try { return pFeatureWorkspace?.OpenFeatureClass(FeatureClassName); }
            catch (Exception) { return null; }
        }
    }
}
