// Stand-in for ArcObjects ESRI.ArcGIS.Geodatabase over shapefiles and dBASE files (read with
// NetTopologySuite.IO.Esri.Shapefile), see README.md. Interfaces carry the members the callers use.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriFeatureType { esriFTSimple = 1 }
    public enum esriFieldType
    {
        /// <summary>
        /// Only part of ArcObjects' esriFieldType is declared here. esriFieldTypeSingle (2) and the
        /// types after Blob, such as Raster, GUID and GlobalID, are absent, so those codes have no
        /// name in this stub.
        /// </summary>
        esriFieldTypeSmallInteger = 0, esriFieldTypeInteger = 1, esriFieldTypeDouble = 3,
        esriFieldTypeString = 4, esriFieldTypeDate = 5, esriFieldTypeOID = 6, esriFieldTypeGeometry = 7, esriFieldTypeBlob = 8
    }
    public enum esriWorkspaceType { esriFileSystemWorkspace = 0, esriLocalDatabaseWorkspace = 1 }
    public enum esriDatasetType { esriDTAny = 1 }
    /// <summary>Named only in a 002 signature (ApUtilsGen.SpatialQuery).</summary>
    public enum esriSpatialRelEnum { }

    public interface IWorkspace { string PathName { get; } esriWorkspaceType Type { get; } }
    public interface IWorkspaceFactory { IWorkspace OpenFromFile(string fileName, int hWnd); }
    public interface IFeatureWorkspace
    {
        IFeatureClass OpenFeatureClass(string name);
        ITable OpenTable(string name);
        IFeatureDataset OpenFeatureDataset(string name);
    }
    public interface IWorkspaceDomains
    {
        IEnumDomain Domains { get; }
        IDomain DomainByName(string domainName);
        int AddDomain(IDomain domain);
    }
    public interface IWorkspaceEdit { }
    public interface IDataset { string Name { get; } IWorkspace Workspace { get; } void Delete(); }
    public interface IEnumDataset { IDataset Next(); void Reset(); }
    public interface IDomain { string Name { get; set; } }
    public interface ICodedValueDomain : IDomain
    {
        int CodeCount { get; }
        void AddCode(object value, string name);
    }
    public interface IRangeDomain : IDomain { }
    public interface IEnumDomain { IDomain Next(); void Reset(); }
    public interface IGeometryDef { }

    public interface IField { string Name { get; } string AliasName { get; } esriFieldType Type { get; } }
    public interface IFields
    {
        int FieldCount { get; }
        IField Field(int index);
        int FindField(string name);
        int FindFieldByAliasName(string name);
    }
    public interface IRow { int OID { get; } object Value(int index); }
    public interface IFeature : IRow { IGeometry Shape { get; } }
    public interface ICursor { IFields Fields { get; } IRow NextRow(); }
    public interface IFeatureCursor : ICursor { }
    public interface IQueryFilter { string WhereClause { get; set; } }
    public interface ISelectionSet
    {
        int Count { get; }
        void Search(IQueryFilter queryFilter, bool recycling, out ICursor cursor);
    }
    public interface ITable
    {
        IFields Fields { get; }
        int FindField(string name);
        int RowCount(IQueryFilter queryFilter);
        ICursor Search(IQueryFilter queryFilter, bool recycling);
    }
    public interface IFeatureClass
    {
        string AliasName { get; }
        IFields Fields { get; }
        int FindField(string name);
        esriGeometryType ShapeType { get; }
        IFeatureDataset FeatureDataset { get; }
        int FeatureCount(IQueryFilter queryFilter);
        IFeatureCursor Search(IQueryFilter queryFilter, bool recycling);
        void DeleteField(IField field);
    }
    public interface IFeatureDataset { IEnumDataset Subsets { get; } }
    public interface IGeoDataset { IEnvelope Extent { get; } ISpatialReference SpatialReference { get; } }

    /// <summary>A query filter; WhereClause supports "FIELD = value" (value quoted or not) on one field.</summary>
    public class QueryFilterClass : IQueryFilter { public string WhereClause { get; set; } = ""; }

    /// <summary>A coded value domain held in memory.</summary>
    public class CodedValueDomainClass : ICodedValueDomain, IClone
    {
        readonly List<KeyValuePair<object, string>> codes = new List<KeyValuePair<object, string>>();
        public string Name { get; set; } = "";
        public int CodeCount => codes.Count;
        public void AddCode(object value, string name) => codes.Add(new KeyValuePair<object, string>(value, name));
        public IClone Clone()
        {
            var c = new CodedValueDomainClass { Name = Name };
            c.codes.AddRange(codes);
            return c;
        }
    }
}
