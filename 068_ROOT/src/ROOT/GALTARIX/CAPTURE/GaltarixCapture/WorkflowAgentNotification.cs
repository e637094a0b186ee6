/*
 * Wraps one instance of the WMI class GaltarixCapture_WorkflowAgentNotification in the
 * root\galtarix\capture namespace as a component with typed properties. Reads and writes go
 * through curObj, which is either a bound ManagementObject or an embedded ManagementBaseObject. On
 * a bound object, a write is sent to WMI at once with Put when AutoCommit is true, and otherwise
 * waits for CommitObject. Constructors check that the object or path names this class or a class
 * derived from it, and dispose the component if construction fails. Static GetInstances and
 * CreateInstance use the given scope, else the shared StaticScope, else a new scope on the
 * namespace. Nested types wrap query results, adapt value display for property grids and expose
 * WMI system properties.
 */
namespace ROOT.GALTARIX.CAPTURE.GaltarixCapture {
    
    
    public partial class WorkflowAgentNotification : System.ComponentModel.Component {
        
        /// <summary>
        /// Read-only view of the WMI system properties (__CLASS, __PATH and the like) of the object
        /// that curObj also refers to; every successful constructor path sets it together with
        /// curObj.
        /// </summary>
        private WorkflowAgentNotification.ManagementSystemProperties PrivateSystemProperties;
        
        // Private property to hold the WMI namespace in which the class resides.
        private static string CreatedWmiNamespace = "root\\galtarix\\capture";
        
        // Private property to hold the name of WMI class which created this class.
        private static string CreatedClassName = "GaltarixCapture_WorkflowAgentNotification";
        
        // Private member variable to hold the ManagementScope which is used by the various methods.
        private static System.Management.ManagementScope statMgmtScope = null;
        
        /// <summary>
        /// The bound WMI object, left null when the wrapper was built from an embedded object;
        /// Scope, Path, the property setters, the Reset methods and CommitObject test isEmbedded
        /// before touching it.
        /// </summary>
        private System.Management.ManagementObject PrivateLateBoundObject;
        
        /// <summary>
        /// Initialize sets this to true. While true, each property setter and Reset method on a
        /// bound object calls Put right after changing the value. While false, changes stay in the
        /// local copy until CommitObject.
        /// </summary>
        private bool AutoCommitProp;
        
        // The hosting ManagementBaseObject, if exists.
        private System.Management.ManagementBaseObject embeddedObj;
        
        // The hosting ManagementBaseObject, if exists, or the bound ManagementObject.
        private System.Management.ManagementBaseObject curObj;
        
        /// <summary>
        /// True only after the ManagementBaseObject constructor succeeds. Then Scope and Path
        /// return null, their setters do nothing, and no member here calls Put, so changes live
        /// only in the hosting object.
        /// </summary>
        private bool isEmbedded;
        
        /// <summary>
        /// Wraps an object already in hand, such as an instance embedded in another object's
        /// property. Initialize runs first and sets isEmbedded to false; this constructor then sets
        /// it back to true only after the class check passes.
        /// </summary>
        public WorkflowAgentNotification(System.Management.ManagementBaseObject theObject) {
            // s is only the constant true that the check result is compared with; t records
            // whether construction finished.
            bool s = true;
            bool t = false;
            try {
                Initialize();
                // Initialize leaves curObj null, so ManagementClassName here yields the fixed
                // class name rather than a name read from the object being checked.
                if ((CheckIfProperClass(theObject) == s)) {
                    embeddedObj = theObject;
                    PrivateSystemProperties = new WorkflowAgentNotification.ManagementSystemProperties(theObject);
                    curObj = embeddedObj;
                    isEmbedded = true;
                    // Setting t last means an exception from any earlier step, including the class
                    // check, leaves it false.
                    t = true;
                }
                else {
                    // This throw also leaves t false, so the finally block disposes the component
                    // before the exception reaches the caller.
                    throw new System.ArgumentException("Class name does not match.");
                }
            }
            finally {
                if ((t == false)) {
                    // Disposing in finally rather than in a catch lets the original exception
                    // propagate unchanged.
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// Wraps an existing bound ManagementObject; isEmbedded stays false from Initialize, so
        /// Put, Scope, Path and Delete act on this object. A ManagementObject argument selects this
        /// overload at compile time, while a ManagementBaseObject-typed argument selects the
        /// embedded one even if it holds a ManagementObject.
        /// </summary>
        public WorkflowAgentNotification(System.Management.ManagementObject theObject) {
            bool s = true;
            bool t = false;
            try {
                Initialize();
                if ((CheckIfProperClass(theObject) == s)) {
                    PrivateLateBoundObject = theObject;
                    PrivateSystemProperties = new WorkflowAgentNotification.ManagementSystemProperties(PrivateLateBoundObject);
                    curObj = PrivateLateBoundObject;
                    t = true;
                }
                else {
                    throw new System.ArgumentException("Class name does not match.");
                }
            }
            finally {
                if ((t == false)) {
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// Binds to the instance at path through InitializeObject. Any exception inside
        /// InitializeObject, including a class mismatch, leaves s false, and the component is
        /// disposed before the exception propagates.
        /// </summary>
        public WorkflowAgentNotification(System.Management.ManagementScope mgmtScope, System.Management.ManagementPath path, System.Management.ObjectGetOptions getOptions) {
            bool s = false;
            try {
                InitializeObject(mgmtScope, path, getOptions);
                s = true;
            }
            finally {
                if ((s == false)) {
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// A null scope and null options are passed on to the ManagementObject constructor as they
        /// are.
        /// </summary>
        public WorkflowAgentNotification(System.Management.ManagementPath path) {
            bool s = false;
            try {
                InitializeObject(null, path, null);
                s = true;
            }
            finally {
                if ((s == false)) {
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// Same as the scope-and-path-with-options constructor, with null options.
        /// </summary>
        public WorkflowAgentNotification(System.Management.ManagementScope mgmtScope, System.Management.ManagementPath path) {
            bool s = false;
            try {
                InitializeObject(mgmtScope, path, null);
                s = true;
            }
            finally {
                if ((s == false)) {
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// Same as the path constructor, with caller-supplied get options and a null scope.
        /// </summary>
        public WorkflowAgentNotification(System.Management.ManagementPath path, System.Management.ObjectGetOptions getOptions) {
            bool s = false;
            try {
                InitializeObject(null, path, getOptions);
                s = true;
            }
            finally {
                if ((s == false)) {
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// Builds the path from keyid with ConstructPath, then binds as the path constructors do,
        /// under the caller's scope.
        /// </summary>
        public WorkflowAgentNotification(System.Management.ManagementScope mgmtScope, uint keyid) {
            bool s = false;
            try {
                InitializeObject(mgmtScope, new System.Management.ManagementPath(ConstructPath(keyid)), null);
                s = true;
            }
            finally {
                if ((s == false)) {
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// Same as the keyid constructor above, with a null scope.
        /// </summary>
        public WorkflowAgentNotification(uint keyid) {
            bool s = false;
            try {
                InitializeObject(null, new System.Management.ManagementPath(ConstructPath(keyid)), null);
                s = true;
            }
            finally {
                if ((s == false)) {
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// With a null path, InitializeObject skips the class check and creates a ManagementObject
        /// with no path.
        /// </summary>
        public WorkflowAgentNotification() {
            bool s = false;
            try {
                InitializeObject(null, null, null);
                s = true;
            }
            finally {
                if ((s == false)) {
                    base.Dispose(true);
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public string OriginatingNamespace {
            get {
                string s = "root\\galtarix\\capture"
;
                return s;
            }
        }
        
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public string ManagementClassName {
            get {
                string s = null;
                s = CreatedClassName;
                if (((null != curObj) 
                            && (null != curObj.ClassPath))) {
                    s = ((string)(curObj["__CLASS"]));
                    if (((s == null) 
                                || (s == string.Empty))) {
                        s = CreatedClassName;
                    }
                }
                string t = s;
                return t;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public WorkflowAgentNotification.ManagementSystemProperties SystemProperties {
            get {
                WorkflowAgentNotification.ManagementSystemProperties s = PrivateSystemProperties;
                return s;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(false)]
        public System.Management.ManagementBaseObject LateBoundObject {
            get {
                System.Management.ManagementBaseObject s = curObj;
                return s;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public System.Management.ManagementScope Scope {
            get {
                System.Management.ManagementScope s;
                if ((isEmbedded == false)) {
                    s = PrivateLateBoundObject.Scope;
                }
                else {
                    s = null;
                }
                return s;
            }
            set {
                if ((isEmbedded == false)) {
                    PrivateLateBoundObject.Scope = value;
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(false)]
        public bool AutoCommit {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get {
                bool s = AutoCommitProp;
                return s;
            }
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            set {
                AutoCommitProp = value;
            }
        }
        
        [System.ComponentModel.Browsable(true)]
        public System.Management.ManagementPath Path {
            get {
                System.Management.ManagementPath s;
                if ((isEmbedded == false)) {
                    s = PrivateLateBoundObject.Path;
                }
                else {
                    s = null;
                }
                return s;
            }
            set {
                bool s = true;
                if ((isEmbedded == false)) {
                    // If the new path's ClassName does not match, the check fetches the object at
                    // that path with a null scope and tests its __CLASS and __DERIVATION, which
                    // needs a reachable WMI server.
                    if ((CheckIfProperClass(null, value, null) != s)) {
                        throw new System.ArgumentException("Class name does not match.");
                    }
                    PrivateLateBoundObject.Path = value;
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public static System.Management.ManagementScope StaticScope {
            get {
                System.Management.ManagementScope s = statMgmtScope;
                return s;
            }
            set {
                statMgmtScope = value;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public string applicationActiveBatchName {
            get {
                string s = ((string)(curObj["applicationActiveBatchName"]));
                return s;
            }
            set {
                bool s = true;
                curObj["applicationActiveBatchName"] = value;
                if (((isEmbedded == false) 
                            && (AutoCommitProp == s))) {
                    PrivateLateBoundObject.Put();
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(false)]
        public bool IsapplicationIndexNull {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get {
                bool s;
                if ((curObj["applicationIndex"] == null)) {
                    s = true;
                }
                else {
                    s = false;
                }
                return s;
            }
        }
        
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.TypeConverterAttribute(typeof(WorkflowAgentNotification.WMIValueTypeConverter))]
        public uint applicationIndex {
            set {
                bool s = true;
                curObj["applicationIndex"] = value;
                if (((isEmbedded == false) 
                            && (AutoCommitProp == s))) {
                    PrivateLateBoundObject.Put();
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(false)]
        public bool IsapplicationLogIndexNull {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get {
                bool s;
                if ((curObj["applicationLogIndex"] == null)) {
                    s = true;
                }
                else {
                    s = false;
                }
                return s;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.TypeConverterAttribute(typeof(WorkflowAgentNotification.WMIValueTypeConverter))]
        public uint applicationLogIndex {
            set {
                bool s = true;
                curObj["applicationLogIndex"] = value;
                if (((isEmbedded == false) 
                            && (AutoCommitProp == s))) {
                    PrivateLateBoundObject.Put();
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public string applicationLogItem {
            get {
                string s = ((string)(curObj["applicationLogItem"]));
                return s;
            }
            set {
                bool s = true;
                curObj["applicationLogItem"] = value;
                if (((isEmbedded == false) 
                            && (AutoCommitProp == s))) {
                    PrivateLateBoundObject.Put();
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public string hrSWRunName {
            get {
                string s = ((string)(curObj["hrSWRunName"]));
                return s;
            }
            set {
                bool s = true;
                curObj["hrSWRunName"] = value;
                if (((isEmbedded == false) 
                            && (AutoCommitProp == s))) {
                    PrivateLateBoundObject.Put();
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(false)]
        public bool IsidNull {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get {
                bool s;
                if ((curObj["id"] == null)) {
                    s = true;
                }
                else {
                    s = false;
                }
                return s;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.TypeConverterAttribute(typeof(WorkflowAgentNotification.WMIValueTypeConverter))]
        public uint id {
            set {
                bool s = true;
                curObj["id"] = value;
                if (((isEmbedded == false) 
                            && (AutoCommitProp == s))) {
                    PrivateLateBoundObject.Put();
                }
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(false)]
        public bool IsqueueIndexNull {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get {
                bool s;
                if ((curObj["queueIndex"] == null)) {
                    s = true;
                }
                else {
                    s = false;
                }
                return s;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.TypeConverterAttribute(typeof(WorkflowAgentNotification.WMIValueTypeConverter))]
        public uint queueIndex {
            set {
                bool s = true;
                curObj["queueIndex"] = value;
                if (((isEmbedded == false) 
                            && (AutoCommitProp == s))) {
                    PrivateLateBoundObject.Put();
                }
            }
        }
        
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool CheckIfProperClass(System.Management.ManagementBaseObject theObj) {
            int s;
            System.Array t = null;
            bool @as;
            if (((theObj != null) 
                        && (string.Compare(((string)(theObj["__CLASS"])), this.ManagementClassName, true, System.Globalization.CultureInfo.InvariantCulture) == 0))) {
                @as = true;
            }
            else {
                // __DERIVATION can come back null; the loop runs only when an array is present,
                // and otherwise the result is false.
                t = ((System.Array)(theObj["__DERIVATION"]));
                if ((t != null)) {
                    for (s = 0; (s < t.Length); s = (s + 1)) {
                        if ((string.Compare(((string)(t.GetValue(s))), this.ManagementClassName, true, System.Globalization.CultureInfo.InvariantCulture) == 0)) {
                            return true;
                        }
                    }
                }
                @as = false;
            }
            return @as;
        }
        
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool CheckIfProperClass(System.Management.ManagementScope mgmtScope, System.Management.ManagementPath path, System.Management.ObjectGetOptions OptionsParam) {
            bool s;
            if (((path != null) 
                        && (string.Compare(path.ClassName, this.ManagementClassName, true, System.Globalization.CultureInfo.InvariantCulture) == 0))) {
                s = true;
            }
            else {
                s = CheckIfProperClass(new System.Management.ManagementObject(mgmtScope, path, OptionsParam));
            }
            return s;
        }
        
        /// <summary>
        /// Reset and ShouldSerialize methods follow the System.ComponentModel naming pattern that
        /// property descriptors find by reflection even when private, so a property grid can clear
        /// a value or tell whether it is set. Each Reset stores null in the property and, for a
        /// bound object with AutoCommit on, writes it with Put.
        /// </summary>
        private void ResetapplicationActiveBatchName() {
            bool s = true;
            curObj["applicationActiveBatchName"] = null;
            if (((isEmbedded == false) 
                        && (AutoCommitProp == s))) {
                PrivateLateBoundObject.Put();
            }
        }
        
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool ShouldSerializeapplicationIndex() {
            bool s;
            if ((IsapplicationIndexNull == false)) {
                s = true;
            }
            else {
                s = false;
            }
            return s;
        }
        
        /// <summary>
        /// Clears applicationIndex to null, the unset state that IsapplicationIndexNull detects.
        /// </summary>
        private void ResetapplicationIndex() {
            bool s = true;
            curObj["applicationIndex"] = null;
            if (((isEmbedded == false) 
                        && (AutoCommitProp == s))) {
                PrivateLateBoundObject.Put();
            }
        }
        
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool ShouldSerializeapplicationLogIndex() {
            bool s;
            if ((IsapplicationLogIndexNull == false)) {
                s = true;
            }
            else {
                s = false;
            }
            return s;
        }
        
        /// <summary>
        /// Clears applicationLogIndex to null under the same commit rule.
        /// </summary>
        private void ResetapplicationLogIndex() {
            bool s = true;
            curObj["applicationLogIndex"] = null;
            if (((isEmbedded == false) 
                        && (AutoCommitProp == s))) {
                PrivateLateBoundObject.Put();
            }
        }
        
        /// <summary>
        /// Clears applicationLogItem to null under the same commit rule.
        /// </summary>
        private void ResetapplicationLogItem() {
            bool s = true;
            curObj["applicationLogItem"] = null;
            if (((isEmbedded == false) 
                        && (AutoCommitProp == s))) {
                PrivateLateBoundObject.Put();
            }
        }
        
        /// <summary>
        /// Clears hrSWRunName to null under the same commit rule.
        /// </summary>
        private void ResethrSWRunName() {
            bool s = true;
            curObj["hrSWRunName"] = null;
            if (((isEmbedded == false) 
                        && (AutoCommitProp == s))) {
                PrivateLateBoundObject.Put();
            }
        }
        
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool ShouldSerializeid() {
            bool s;
            if ((IsidNull == false)) {
                s = true;
            }
            else {
                s = false;
            }
            return s;
        }
        
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool ShouldSerializequeueIndex() {
            bool s;
            if ((IsqueueIndexNull == false)) {
                s = true;
            }
            else {
                s = false;
            }
            return s;
        }
        
        /// <summary>
        /// Clears queueIndex to null under the same commit rule.
        /// </summary>
        private void ResetqueueIndex() {
            bool s = true;
            curObj["queueIndex"] = null;
            if (((isEmbedded == false) 
                        && (AutoCommitProp == s))) {
                PrivateLateBoundObject.Put();
            }
        }
        
        [System.ComponentModel.Browsable(true)]
        public void CommitObject(System.Management.PutOptions putOptions) {
            if ((isEmbedded == false)) {
                PrivateLateBoundObject.Put(putOptions);
            }
        }
        
        [System.ComponentModel.Browsable(true)]
        public void CommitObject() {
            if ((isEmbedded == false)) {
                PrivateLateBoundObject.Put();
            }
        }
        
        /// <summary>
        /// Resets the two flags to their defaults; every constructor calls it, directly or through
        /// InitializeObject, before setting anything else.
        /// </summary>
        private void Initialize() {
            AutoCommitProp = true;
            isEmbedded = false;
        }
        
        /// <summary>
        /// Runs the class check before creating the ManagementObject, so a mismatch throws before
        /// any field is set. A null path skips the check entirely.
        /// </summary>
        private void InitializeObject(System.Management.ManagementScope mgmtScope, System.Management.ManagementPath path, System.Management.ObjectGetOptions getOptions) {
            bool s = true;
            Initialize();
            if (((path != null) 
                        && (CheckIfProperClass(mgmtScope, path, getOptions) != s))) {
                throw new System.ArgumentException("Class name does not match.");
            }
            PrivateLateBoundObject = new System.Management.ManagementObject(mgmtScope, path, getOptions);
            PrivateSystemProperties = new WorkflowAgentNotification.ManagementSystemProperties(PrivateLateBoundObject);
            curObj = PrivateLateBoundObject;
        }
        
        /// <summary>
        /// Builds a WQL SELECT on the class through SelectQuery. A null condition means no WHERE
        /// clause, and null selectedProperties means all properties. A new scope made here on the
        /// namespace is used for this call only and is not stored in StaticScope. EnsureLocatable
        /// asks WMI to return location system properties such as __PATH, so each result carries a
        /// path for later Put or Delete.
        /// </summary>
        public static WorkflowAgentNotification.WorkflowAgentNotificationCollection GetInstances(System.Management.ManagementScope mgmtScope, string condition, string[] selectedProperties) {
            System.Management.EnumerationOptions s;
            System.Management.ManagementObjectSearcher t = null;
            s = null;
            if ((null == mgmtScope)) {
                if ((statMgmtScope == null)) {
                    mgmtScope = new System.Management.ManagementScope();
                    mgmtScope.Path.NamespacePath = "root\\galtarix\\capture"
;
                }
                else {
                    mgmtScope = statMgmtScope;
                }
            }
            t = new System.Management.ManagementObjectSearcher(mgmtScope, new System.Management.SelectQuery("GaltarixCapture_WorkflowAgentNotification", condition, selectedProperties));
            s = new System.Management.EnumerationOptions();
            s.EnsureLocatable = true;
            t.Options = s;
            // Get runs the query now; the returned collection is wrapped as it is, and each item
            // is wrapped only when enumerated or copied.
            WorkflowAgentNotification.WorkflowAgentNotificationCollection @as = new WorkflowAgentNotification.WorkflowAgentNotificationCollection(t.Get());
            return @as;
        }
        
        public static WorkflowAgentNotification.WorkflowAgentNotificationCollection GetInstances(System.Management.ManagementScope mgmtScope, string[] selectedProperties) {
            // Forwards with no condition.
            WorkflowAgentNotification.WorkflowAgentNotificationCollection s = GetInstances(mgmtScope, null, selectedProperties);
            return s;
        }
        
        public static WorkflowAgentNotification.WorkflowAgentNotificationCollection GetInstances(System.Management.ManagementScope mgmtScope, string condition) {
            // Forwards with all properties selected.
            WorkflowAgentNotification.WorkflowAgentNotificationCollection s = GetInstances(mgmtScope, condition, null);
            return s;
        }
        
        /// <summary>
        /// Enumerates through ManagementClass.GetInstances instead of a query, so there is no
        /// condition or property list. Caller options are used exactly as given; only a null
        /// argument is replaced by options with EnsureLocatable on.
        /// </summary>
        public static WorkflowAgentNotification.WorkflowAgentNotificationCollection GetInstances(System.Management.ManagementScope mgmtScope, System.Management.EnumerationOptions enumOptions) {
            System.Management.ManagementPath s = null;
            System.Management.ManagementClass t = null;
            if ((null == mgmtScope)) {
                if ((statMgmtScope == null)) {
                    mgmtScope = new System.Management.ManagementScope();
                    mgmtScope.Path.NamespacePath = "root\\galtarix\\capture"
;
                }
                else {
                    mgmtScope = statMgmtScope;
                }
            }
            s = new System.Management.ManagementPath();
            s.ClassName = "GaltarixCapture_WorkflowAgentNotification";
            s.NamespacePath = "root\\galtarix\\capture";
            t = new System.Management.ManagementClass(mgmtScope, s, null);
            if ((null == enumOptions)) {
                enumOptions = new System.Management.EnumerationOptions();
                enumOptions.EnsureLocatable = true;
            }
            WorkflowAgentNotification.WorkflowAgentNotificationCollection @as = new WorkflowAgentNotification.WorkflowAgentNotificationCollection(t.GetInstances(enumOptions));
            return @as;
        }
        
        public static WorkflowAgentNotification.WorkflowAgentNotificationCollection GetInstances(string condition, string[] selectedProperties) {
            // Forwards with a null scope, so StaticScope or a new scope is used.
            WorkflowAgentNotification.WorkflowAgentNotificationCollection s = GetInstances(null, condition, selectedProperties);
            return s;
        }
        
        public static WorkflowAgentNotification.WorkflowAgentNotificationCollection GetInstances(string[] selectedProperties) {
            // Forwards with a null scope and no condition.
            WorkflowAgentNotification.WorkflowAgentNotificationCollection s = GetInstances(null, null, selectedProperties);
            return s;
        }
        
        public static WorkflowAgentNotification.WorkflowAgentNotificationCollection GetInstances(string condition) {
            // Forwards with a null scope and all properties.
            WorkflowAgentNotification.WorkflowAgentNotificationCollection s = GetInstances(null, condition, null);
            return s;
        }
        
        public static WorkflowAgentNotification.WorkflowAgentNotificationCollection GetInstances() {
            // Returns all instances of the class under the default scope choice.
            WorkflowAgentNotification.WorkflowAgentNotificationCollection s = GetInstances(null, null, null);
            return s;
        }
        
        [System.ComponentModel.Browsable(true)]
        public static WorkflowAgentNotification CreateInstance() {
            System.Management.ManagementScope s = null;
            System.Management.ManagementClass t;
            System.Management.ManagementPath @as = null;
            t = null;
            s = null;
            if ((statMgmtScope == null)) {
                s = new System.Management.ManagementScope();
                s.Path.NamespacePath = CreatedWmiNamespace;
            }
            else {
                s = statMgmtScope;
            }
            @as = new System.Management.ManagementPath(CreatedClassName);
            t = new System.Management.ManagementClass(s, @as, null);
            WorkflowAgentNotification by = new WorkflowAgentNotification(t.CreateInstance());
            return by;
        }
        
        [System.ComponentModel.Browsable(true)]
        public void Delete() {
            PrivateLateBoundObject.Delete();
        }
        
        // Enumerator implementation for enumerating instances of the class.
        public class WorkflowAgentNotificationCollection : System.Collections.ICollection {
            
            /// <summary>
            /// The raw query or enumeration result; every member here forwards to it and wraps
            /// items on the way out.
            /// </summary>
            private System.Management.ManagementObjectCollection privColObj;
            
            public WorkflowAgentNotificationCollection(System.Management.ManagementObjectCollection objCollection) {
                privColObj = objCollection;
            }
            
            /// <summary>
            /// Forwards to the raw collection's Count.
            /// </summary>
            public virtual int Count {
                get {
                    int s = privColObj.Count;
                    return s;
                }
            }
            
            public virtual bool IsSynchronized {
                [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                get {
                    bool s = privColObj.IsSynchronized;
                    return s;
                }
            }
            
            /// <summary>
            /// Returns this wrapper rather than the raw collection's own SyncRoot.
            /// </summary>
            public virtual object SyncRoot {
                get {
                    object s = this;
                    return s;
                }
            }
            
            /// <summary>
            /// Copies the raw ManagementObjects first, then replaces each slot in place with a
            /// wrapper. Example: with index 2 and three results, slots 2, 3 and 4 get raw objects
            /// and are then overwritten with wrappers. The array's element type must therefore
            /// accept both ManagementObject and WorkflowAgentNotification values, as object[] does.
            /// </summary>
            public virtual void CopyTo(System.Array array, int index) {
                privColObj.CopyTo(array, index);
                int nCtr;
                for (nCtr = index; (nCtr < (index + privColObj.Count)); nCtr = (nCtr + 1)) {
                    array.SetValue(new WorkflowAgentNotification(((System.Management.ManagementObject)(array.GetValue(nCtr)))), nCtr);
                }
            }
            
            public virtual System.Collections.IEnumerator GetEnumerator() {
                // Each call wraps a fresh enumerator from the raw collection.
                System.Collections.IEnumerator s = new WorkflowAgentNotification.WorkflowAgentNotificationCollection.WorkflowAgentNotificationEnumerator(privColObj.GetEnumerator());
                return s;
            }
            
            public class WorkflowAgentNotificationEnumerator : System.Collections.IEnumerator {
                
                /// <summary>
                /// The underlying enumerator; MoveNext and Reset pass straight through to it.
                /// </summary>
                private System.Management.ManagementObjectCollection.ManagementObjectEnumerator privObjEnum;
                
                public WorkflowAgentNotificationEnumerator(System.Management.ManagementObjectCollection.ManagementObjectEnumerator objEnum) {
                    privObjEnum = objEnum;
                }
                
                public virtual object Current {
                    get {
                        // Builds a new wrapper on every read, so two reads at the same position
                        // give distinct WorkflowAgentNotification objects; each goes through the
                        // class check in the constructor.
                        object s = new WorkflowAgentNotification(((System.Management.ManagementObject)(privObjEnum.Current)));
                        return s;
                    }
                }
                
                [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                public virtual bool MoveNext() {
                    bool s = privObjEnum.MoveNext();
                    return s;
                }
                
                public virtual void Reset() {
                    privObjEnum.Reset();
                }
            }
        }
        
        // TypeConverter to handle null values for ValueType properties
        public class WMIValueTypeConverter : System.ComponentModel.TypeConverter {
            
            // Private member variable to hold the base converter
            private System.ComponentModel.TypeConverter baseConverter;
            
            // Private member variable to hold the base type which needs to be Converted
            private System.Type baseType;
            
            // Constructor
            public WMIValueTypeConverter(System.Type inBaseType) {
                // When the converter is attached through TypeConverterAttribute, the property
                // descriptor passes the property's type, here uint. The matching standard
                // converter is looked up once, and every override except ConvertTo returns its
                // answers unchanged.
                baseConverter = System.ComponentModel.TypeDescriptor.GetConverter(inBaseType);
                baseType = inBaseType;
            }
            
            // Overrides the base class method of TypeConverter
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool CanConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Type srcType) {
                // Pure pass-through, like the other CanConvert and GetStandardValues overrides
                // below.
                bool s = baseConverter.CanConvertFrom(context, srcType);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool CanConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Type destinationType) {
                bool s = baseConverter.CanConvertTo(context, destinationType);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value) {
                // Parsing is not changed, so text typed into a grid converts just as the standard
                // converter would.
                object s = baseConverter.ConvertFrom(context, culture, value);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            public override object CreateInstance(System.ComponentModel.ITypeDescriptorContext context, System.Collections.IDictionary dictionary) {
                // Pass-through to the standard converter.
                object s = baseConverter.CreateInstance(context, dictionary);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool GetCreateInstanceSupported(System.ComponentModel.ITypeDescriptorContext context) {
                bool s = baseConverter.GetCreateInstanceSupported(context);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            public override System.ComponentModel.PropertyDescriptorCollection GetProperties(System.ComponentModel.ITypeDescriptorContext context, object value, System.Attribute[] attributeVar) {
                // Pass-through to the standard converter.
                System.ComponentModel.PropertyDescriptorCollection s = baseConverter.GetProperties(context, value, attributeVar);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool GetPropertiesSupported(System.ComponentModel.ITypeDescriptorContext context) {
                bool s = baseConverter.GetPropertiesSupported(context);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context) {
                System.ComponentModel.TypeConverter.StandardValuesCollection s = baseConverter.GetStandardValues(context);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool GetStandardValuesExclusive(System.ComponentModel.ITypeDescriptorContext context) {
                bool s = baseConverter.GetStandardValuesExclusive(context);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool GetStandardValuesSupported(System.ComponentModel.ITypeDescriptorContext context) {
                bool s = baseConverter.GetStandardValuesSupported(context);
                return s;
            }
            
            // Overrides the base class method of TypeConverter
            public override object ConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, System.Type destinationType) {
                // Only this method changes behavior, choosing one of three cases by base type. An
                // enum property returns a value that already has the destination type unchanged,
                // and shows null as the NULL_ENUM_VALUE marker when the property reports nothing
                // to serialize. A bool shows a null value as an empty string in the same
                // situation.
                object s;
                if ((this.baseType.BaseType == typeof(System.Enum))) {
                    if ((value.GetType() == destinationType)) {
                        s = value;
                    }
                    else {
                        if (((null == value) 
                                    && ((null != context) 
                                    && (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) == false)))) {
                            s = "NULL_ENUM_VALUE";
                        }
                        else {
                            s = baseConverter.ConvertTo(context, culture, value, destinationType);
                        }
                    }
                }
                else {
                    if (((this.baseType == typeof(bool)) 
                                && (this.baseType.BaseType == typeof(System.ValueType)))) {
                        if (((null == value) 
                                    && ((null != context) 
                                    && (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) == false)))) {
                            s = "";
                        }
                        else {
                            s = baseConverter.ConvertTo(context, culture, value, destinationType);
                        }
                    }
                    else {
                        // For other value types, such as the uint properties here, an empty string
                        // is shown whenever the property reports nothing to serialize, whatever
                        // value is passed. Example: with id unset, IsidNull is true,
                        // ShouldSerializeid returns false, and the grid shows an empty string
                        // instead of 0.
                        if (((null != context) 
                                    && (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) == false))) {
                            s = "";
                        }
                        else {
                            s = baseConverter.ConvertTo(context, culture, value, destinationType);
                        }
                    }
                }
                return s;
            }
        }
        
        /// <summary>
        /// ExpandableObjectConverter lets a property grid open SystemProperties into its members.
        /// </summary>
        [System.ComponentModel.TypeConverterAttribute(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public class ManagementSystemProperties {
            
            /// <summary>
            /// The same object the outer wrapper holds in curObj when this view is built.
            /// </summary>
            private System.Management.ManagementBaseObject PrivateLateBoundObject;
            
            /// <summary>
            /// Stores the reference only; nothing is read until a property is accessed.
            /// </summary>
            public ManagementSystemProperties(System.Management.ManagementBaseObject ManagedObject) {
                PrivateLateBoundObject = ManagedObject;
            }
            
            [System.ComponentModel.Browsable(true)]
            public string CLASS {
                // Each getter here reads one double-underscore WMI system property from the held
                // object and casts it, returning null when the object carries no value for it.
                get {
                    string s = ((string)(PrivateLateBoundObject["__CLASS"]));
                    return s;
                }
            }
            
            [System.ComponentModel.Browsable(true)]
            public string SUPERCLASS {
                get {
                    string s = ((string)(PrivateLateBoundObject["__SUPERCLASS"]));
                    return s;
                }
            }
            
            [System.ComponentModel.Browsable(true)]
            public string DYNASTY {
                // Name of the top class in the inheritance chain of the held object.
                get {
                    string s = ((string)(PrivateLateBoundObject["__DYNASTY"]));
                    return s;
                }
            }
            
            [System.ComponentModel.Browsable(true)]
            public string RELPATH {
                // Instance path relative to the namespace; it is the class-qualified key form.
                get {
                    string s = ((string)(PrivateLateBoundObject["__RELPATH"]));
                    return s;
                }
            }
            
            [System.ComponentModel.Browsable(true)]
            public string[] DERIVATION {
                get {
                    // Cast to string[], the same list that CheckIfProperClass walks as a plain
                    // array.
                    string[] s = ((string[])(PrivateLateBoundObject["__DERIVATION"]));
                    return s;
                }
            }
            
            [System.ComponentModel.Browsable(true)]
            public string SERVER {
                get {
                    string s = ((string)(PrivateLateBoundObject["__SERVER"]));
                    return s;
                }
            }
            
            [System.ComponentModel.Browsable(true)]
            public string NAMESPACE {
                get {
                    string s = ((string)(PrivateLateBoundObject["__NAMESPACE"]));
                    return s;
                }
            }
            
            [System.ComponentModel.Browsable(true)]
            public string PATH {
                get {
                    // Full path including server and namespace; for query results it is filled
                    // because EnsureLocatable is set.
                    string s = ((string)(PrivateLateBoundObject["__PATH"]));
                    return s;
                }
            }
        }
    }
}
