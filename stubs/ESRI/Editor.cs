// Stand-in for ArcObjects ESRI.ArcGIS.Editor (the ArcMap editor extension, ProgID esriCore.editor), see README.md.
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Editor
{
    public enum esriEditState
    {
        esriStateNotEditing = 0,
        esriStateEditing = 1
    }

    public interface IEditor
    {
        esriEditState EditState { get; }
        void StartEditing(IWorkspace workspace);
        void StartOperation();
        void StopOperation(string menuText);
        void StopEditing(bool saveChanges);
    }

    /// <summary>The editor's state machine: one edit session on one workspace, and inside it one
    /// operation at a time. Calls out of order raise an error, as ArcObjects does.</summary>
    [ProgId("esriCore.editor")]
    public class EditorClass : IEditor, IExtension
    {
        private IWorkspace editWorkspace;
        private bool operationOpen;

        public esriEditState EditState
        {
            get { return editWorkspace == null ? esriEditState.esriStateNotEditing : esriEditState.esriStateEditing; }
        }

        public string Name { get { return "ESRI Object Editor"; } }

        public void StartEditing(IWorkspace workspace)
        {
            if (workspace == null)
                throw new ArgumentNullException("workspace");
            if (editWorkspace != null)
                throw new InvalidOperationException("An edit session is already running.");
            editWorkspace = workspace;
        }

        public void StartOperation()
        {
            if (editWorkspace == null)
                throw new InvalidOperationException("StartOperation: no edit session is running.");
            if (operationOpen)
                throw new InvalidOperationException("StartOperation: an edit operation is already open.");
            operationOpen = true;
        }

        /// <summary>
        /// menuText is ignored in this stub; in ArcMap it names the operation on the Undo and Redo
        /// menu items.
        /// </summary>
        public void StopOperation(string menuText)
        {
            if (!operationOpen)
                throw new InvalidOperationException("StopOperation: no edit operation is open.");
            operationOpen = false;
        }

        /// <summary>
        /// saveChanges is ignored in this stub, which just ends the session, whereas ArcObjects
        /// saves or discards the session's edits according to it.
        /// </summary>
        public void StopEditing(bool saveChanges)
        {
            if (editWorkspace == null)
                throw new InvalidOperationException("StopEditing: no edit session is running.");
            if (operationOpen)
                throw new InvalidOperationException("StopEditing: an edit operation is still open.");
            editWorkspace = null;
        }

        public void Startup(ref object initializationData)
        {
        }

        public void Shutdown()
        {
            editWorkspace = null;
            operationOpen = false;
        }
    }
}
