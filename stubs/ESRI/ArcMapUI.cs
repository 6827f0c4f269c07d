// Stand-in for ArcObjects ESRI.ArcGIS.ArcMapUI (the ArcMap document), see README.md.
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.ArcMapUI
{
    public interface IMxDocument
    {
        IMap FocusMap { get; }
        IMaps Maps { get; }
        void UpdateContents();
    }

    /// <summary>An ArcMap document: its maps (the first is the focus map) and its command bars.</summary>
    public class MxDocument : IDocument, IMxDocument, IMaps
    {
        private readonly List<Map> maps = new List<Map>();
        private readonly BuiltInCommandBars commandBars;

        /// <summary>Stand-in: raised by UpdateContents (the host refreshes its table of contents).</summary>
        public event EventHandler ContentsChanged;

        internal MxDocument(Map focusMap)
        {
            maps.Add(focusMap);
            commandBars = new BuiltInCommandBars(this);
        }

        /// <summary>
        /// FocusMap is always the first map and cannot be set in this stub, unlike ArcObjects,
        /// where IMxDocument.FocusMap is writable and setting it changes the active data frame.
        /// </summary>
        public IMap FocusMap { get { return maps[0]; } }

        public IMaps Maps { get { return this; } }

        int IMaps.Count { get { return maps.Count; } }

        IMap IMaps.Item(int index) { return maps[index]; }

        public void UpdateContents()
        {
            EventHandler handler = ContentsChanged;
            if (handler != null)
                handler(this, EventArgs.Empty);
        }

        public ICommandBars CommandBars { get { return commandBars; } }

        /// <summary>The built-in commands that the plug-in runs by UID; both act on the focus map.</summary>
        private class BuiltInCommandBars : ICommandBars
        {
            private const string ZoomToSelectedFeatures = "{AB073B49-DE5E-11D1-AA80-00C04FA37860}";
            private const string FullExtent = "{0830FB35-7EE6-11D0-87EC-080009EC732A}";
            private readonly MxDocument document;

            public BuiltInCommandBars(MxDocument document) { this.document = document; }

            /// <summary>
            /// noRecurse and noCreate are ignored in this stub, and only the two UIDs above give an
            /// item; in ArcMap, Find looks up any command or bar on the application's command bars.
            /// </summary>
            public ICommandItem Find(UID identifier, bool noRecurse, bool noCreate)
            {
                string id = identifier == null ? null : Convert.ToString(identifier.Value);
                if (string.Equals(id, ZoomToSelectedFeatures, StringComparison.OrdinalIgnoreCase))
                    return new CommandItem(() => document.maps[0].ZoomToSelectedFeatures());
                if (string.Equals(id, FullExtent, StringComparison.OrdinalIgnoreCase))
                    return new CommandItem(() => document.maps[0].ZoomToFullExtent());
                return null;
            }
        }

        private class CommandItem : ICommandItem
        {
            private readonly Action action;
            public CommandItem(Action action) { this.action = action; }
            public void Execute() { action(); }
        }
    }
}
