// Stand-in for ArcObjects ESRI.ArcGIS.DataSourcesFile: the shapefile and ArcInfo (coverage) workspace
// factories over folders, see README.md and Shapefile.cs.
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.DataSourcesFile
{
    /// <summary>Opens a folder of shapefiles and dBASE tables; throws when the folder does not exist.</summary>
    public class ShapefileWorkspaceFactoryClass : IWorkspaceFactory
    {
        public IWorkspace OpenFromFile(string fileName, int hWnd) => FileWorkspace.OpenShapefileFolder(fileName);
    }

    /// <summary>Opens a folder of coverages (sub-folders with one shapefile per feature class, named by alias).</summary>
    public class ArcInfoWorkspaceFactoryClass : IWorkspaceFactory
    {
        public IWorkspace OpenFromFile(string fileName, int hWnd) => CoverageWorkspace.OpenFolder(fileName);
    }
}
