Namespace My.Resources
''' <summary>
''' Gives typed access to the strings in the MelsaRio resources. StronglyTypedResourceBuilder
''' rewrites this class, so hand edits do not last.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Friend Class MelsaRio
    
    ''' <summary>
    ''' Created on first use of ResourceManager and then reused for every lookup.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    ''' <summary>
    ''' Nothing by default, which makes each GetString use the current UI culture.
    ''' </summary>
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    ''' <summary>
    ''' Every member is Shared, so no instance is ever needed. The explicit Friend constructor takes
    ''' the place of a default Public one, so code outside the assembly cannot create an instance.
    ''' The attribute stops the analyzer from reporting that the constructor is never called.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub New()
        ' Only Object's constructor runs here, because the manager and the culture live in Shared
        ' fields and there is no per-instance state to set up.
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' EditorBrowsableState.Advanced hides this property from IntelliSense unless advanced members
    ''' are shown, but it stays callable. Callers can use it to read keys directly, so
    ''' ResourceManager.GetString("_#0001", Culture) returns the same string as __0001.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' Built only on first access. Later calls return the same manager.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' The base name must equal the name of the embedded resources in this assembly. If
                ' it stops matching, every GetString below throws
                ' MissingManifestResourceException.
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MelsaRio.MelsaRio", GetType(MelsaRio).Assembly)
                ' Because the manager is built in temp first, resourceMan is set only after the
                ' constructor has finished. There is no lock, so two threads arriving together may
                ' each build a manager. The later assignment is kept, and both managers read the
                ' same embedded resources.
                resourceMan = temp
            End If
            ' Every typed property below goes through this getter, so the first of them to be
            ' read, whichever it is, triggers the construction above.
            Return resourceMan
        End Get
    End Property
    
    ''' <summary>
    ''' Hidden from IntelliSense like ResourceManager. The value applies to every lookup in this
    ''' class and on every thread, because it is held in one Shared field rather than per thread.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            ' Returns Nothing until a caller assigns a culture. In that case each lookup uses the
            ' current UI culture of the calling thread.
            Return resourceCulture
        End Get
        Set
            ' Takes effect on the next property read, because each getter passes resourceCulture
            ' at call time; strings already read are not refreshed. Assigning Nothing brings back
            ' the per-thread current UI culture.
            resourceCulture = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each property reads the key formed by putting # after the first underscore of its name, so
    ''' __0001 reads _#0001. A VB identifier cannot contain #, which is why the names differ. The
    ''' keys run from _#0001 to _#0167 with no gaps. GetString returns Nothing when a key is absent
    ''' from the culture and all its fallbacks.
    ''' </summary>
    Friend Shared ReadOnly Property __0001() As String
        Get
            ' GetString searches the given culture, then its parent cultures, then the neutral
            ' resources embedded in the assembly. If no resource set can be found at all, it
            ' throws MissingManifestResourceException instead of returning Nothing. If the entry
            ' exists but is not a string, it throws InvalidOperationException.
            Return ResourceManager.GetString("_#0001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0002() As String
        Get
            ' Nothing is cached in this class, so every read of this or any other property here
            ' does a fresh lookup. The ResourceManager keeps its own resource sets per culture,
            ' which keeps repeated reads cheap.
            Return ResourceManager.GetString("_#0002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0003() As String
        Get
            Return ResourceManager.GetString("_#0003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0004() As String
        Get
            Return ResourceManager.GetString("_#0004", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0005() As String
        Get
            Return ResourceManager.GetString("_#0005", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0006() As String
        Get
            Return ResourceManager.GetString("_#0006", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0007() As String
        Get
            Return ResourceManager.GetString("_#0007", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0008() As String
        Get
            Return ResourceManager.GetString("_#0008", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0009() As String
        Get
            Return ResourceManager.GetString("_#0009", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0010() As String
        Get
            Return ResourceManager.GetString("_#0010", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0011() As String
        Get
            Return ResourceManager.GetString("_#0011", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0012() As String
        Get
            Return ResourceManager.GetString("_#0012", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0013() As String
        Get
            Return ResourceManager.GetString("_#0013", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0014() As String
        Get
            Return ResourceManager.GetString("_#0014", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0015() As String
        Get
            Return ResourceManager.GetString("_#0015", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0016() As String
        Get
            Return ResourceManager.GetString("_#0016", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0017() As String
        Get
            Return ResourceManager.GetString("_#0017", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0018() As String
        Get
            Return ResourceManager.GetString("_#0018", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0019() As String
        Get
            Return ResourceManager.GetString("_#0019", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0020() As String
        Get
            Return ResourceManager.GetString("_#0020", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0021() As String
        Get
            Return ResourceManager.GetString("_#0021", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0022() As String
        Get
            Return ResourceManager.GetString("_#0022", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0023() As String
        Get
            Return ResourceManager.GetString("_#0023", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0024() As String
        Get
            Return ResourceManager.GetString("_#0024", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0025() As String
        Get
            Return ResourceManager.GetString("_#0025", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0026() As String
        Get
            Return ResourceManager.GetString("_#0026", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0027() As String
        Get
            Return ResourceManager.GetString("_#0027", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0028() As String
        Get
            Return ResourceManager.GetString("_#0028", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0029() As String
        Get
            Return ResourceManager.GetString("_#0029", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0030() As String
        Get
            Return ResourceManager.GetString("_#0030", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0031() As String
        Get
            Return ResourceManager.GetString("_#0031", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0032() As String
        Get
            Return ResourceManager.GetString("_#0032", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0033() As String
        Get
            Return ResourceManager.GetString("_#0033", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0034() As String
        Get
            Return ResourceManager.GetString("_#0034", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0035() As String
        Get
            Return ResourceManager.GetString("_#0035", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0036() As String
        Get
            Return ResourceManager.GetString("_#0036", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0037() As String
        Get
            Return ResourceManager.GetString("_#0037", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0038() As String
        Get
            Return ResourceManager.GetString("_#0038", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0039() As String
        Get
            Return ResourceManager.GetString("_#0039", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0040() As String
        Get
            Return ResourceManager.GetString("_#0040", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0041() As String
        Get
            Return ResourceManager.GetString("_#0041", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0042() As String
        Get
            Return ResourceManager.GetString("_#0042", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0043() As String
        Get
            Return ResourceManager.GetString("_#0043", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0044() As String
        Get
            Return ResourceManager.GetString("_#0044", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0045() As String
        Get
            Return ResourceManager.GetString("_#0045", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0046() As String
        Get
            Return ResourceManager.GetString("_#0046", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0047() As String
        Get
            Return ResourceManager.GetString("_#0047", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0048() As String
        Get
            Return ResourceManager.GetString("_#0048", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0049() As String
        Get
            Return ResourceManager.GetString("_#0049", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0050() As String
        Get
            Return ResourceManager.GetString("_#0050", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0051() As String
        Get
            Return ResourceManager.GetString("_#0051", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0052() As String
        Get
            Return ResourceManager.GetString("_#0052", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0053() As String
        Get
            Return ResourceManager.GetString("_#0053", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0054() As String
        Get
            Return ResourceManager.GetString("_#0054", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0055() As String
        Get
            Return ResourceManager.GetString("_#0055", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0056() As String
        Get
            Return ResourceManager.GetString("_#0056", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0057() As String
        Get
            Return ResourceManager.GetString("_#0057", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0058() As String
        Get
            Return ResourceManager.GetString("_#0058", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0059() As String
        Get
            Return ResourceManager.GetString("_#0059", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0060() As String
        Get
            Return ResourceManager.GetString("_#0060", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0061() As String
        Get
            Return ResourceManager.GetString("_#0061", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0062() As String
        Get
            Return ResourceManager.GetString("_#0062", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0063() As String
        Get
            Return ResourceManager.GetString("_#0063", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0064() As String
        Get
            Return ResourceManager.GetString("_#0064", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0065() As String
        Get
            Return ResourceManager.GetString("_#0065", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0066() As String
        Get
            Return ResourceManager.GetString("_#0066", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0067() As String
        Get
            Return ResourceManager.GetString("_#0067", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0068() As String
        Get
            Return ResourceManager.GetString("_#0068", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0069() As String
        Get
            Return ResourceManager.GetString("_#0069", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0070() As String
        Get
            Return ResourceManager.GetString("_#0070", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0071() As String
        Get
            Return ResourceManager.GetString("_#0071", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0072() As String
        Get
            Return ResourceManager.GetString("_#0072", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0073() As String
        Get
            Return ResourceManager.GetString("_#0073", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0074() As String
        Get
            Return ResourceManager.GetString("_#0074", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0075() As String
        Get
            Return ResourceManager.GetString("_#0075", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0076() As String
        Get
            Return ResourceManager.GetString("_#0076", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0077() As String
        Get
            Return ResourceManager.GetString("_#0077", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0078() As String
        Get
            Return ResourceManager.GetString("_#0078", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0079() As String
        Get
            Return ResourceManager.GetString("_#0079", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0080() As String
        Get
            Return ResourceManager.GetString("_#0080", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0081() As String
        Get
            Return ResourceManager.GetString("_#0081", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0082() As String
        Get
            Return ResourceManager.GetString("_#0082", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0083() As String
        Get
            Return ResourceManager.GetString("_#0083", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0084() As String
        Get
            Return ResourceManager.GetString("_#0084", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0085() As String
        Get
            Return ResourceManager.GetString("_#0085", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0086() As String
        Get
            Return ResourceManager.GetString("_#0086", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0087() As String
        Get
            Return ResourceManager.GetString("_#0087", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0088() As String
        Get
            Return ResourceManager.GetString("_#0088", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0089() As String
        Get
            Return ResourceManager.GetString("_#0089", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0090() As String
        Get
            Return ResourceManager.GetString("_#0090", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0091() As String
        Get
            Return ResourceManager.GetString("_#0091", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0092() As String
        Get
            Return ResourceManager.GetString("_#0092", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0093() As String
        Get
            Return ResourceManager.GetString("_#0093", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0094() As String
        Get
            Return ResourceManager.GetString("_#0094", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0095() As String
        Get
            Return ResourceManager.GetString("_#0095", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0096() As String
        Get
            Return ResourceManager.GetString("_#0096", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0097() As String
        Get
            Return ResourceManager.GetString("_#0097", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0098() As String
        Get
            Return ResourceManager.GetString("_#0098", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0099() As String
        Get
            Return ResourceManager.GetString("_#0099", resourceCulture)
        End Get
    End Property
    
    ''' <summary>
    ''' Key numbers are zero-padded to four digits, so __0100 reads _#0100 and not _#100. An entry
    ''' stored under a shorter key would not be found by this property.
    ''' </summary>
    Friend Shared ReadOnly Property __0100() As String
        Get
            Return ResourceManager.GetString("_#0100", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0101() As String
        Get
            Return ResourceManager.GetString("_#0101", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0102() As String
        Get
            Return ResourceManager.GetString("_#0102", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0103() As String
        Get
            Return ResourceManager.GetString("_#0103", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0104() As String
        Get
            Return ResourceManager.GetString("_#0104", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0105() As String
        Get
            Return ResourceManager.GetString("_#0105", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0106() As String
        Get
            Return ResourceManager.GetString("_#0106", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0107() As String
        Get
            Return ResourceManager.GetString("_#0107", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0108() As String
        Get
            Return ResourceManager.GetString("_#0108", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0109() As String
        Get
            Return ResourceManager.GetString("_#0109", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0110() As String
        Get
            Return ResourceManager.GetString("_#0110", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0111() As String
        Get
            Return ResourceManager.GetString("_#0111", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0112() As String
        Get
            Return ResourceManager.GetString("_#0112", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0113() As String
        Get
            Return ResourceManager.GetString("_#0113", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0114() As String
        Get
            Return ResourceManager.GetString("_#0114", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0115() As String
        Get
            Return ResourceManager.GetString("_#0115", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0116() As String
        Get
            Return ResourceManager.GetString("_#0116", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0117() As String
        Get
            Return ResourceManager.GetString("_#0117", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0118() As String
        Get
            Return ResourceManager.GetString("_#0118", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0119() As String
        Get
            Return ResourceManager.GetString("_#0119", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0120() As String
        Get
            Return ResourceManager.GetString("_#0120", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0121() As String
        Get
            Return ResourceManager.GetString("_#0121", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0122() As String
        Get
            Return ResourceManager.GetString("_#0122", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0123() As String
        Get
            Return ResourceManager.GetString("_#0123", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0124() As String
        Get
            Return ResourceManager.GetString("_#0124", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0125() As String
        Get
            Return ResourceManager.GetString("_#0125", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0126() As String
        Get
            Return ResourceManager.GetString("_#0126", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0127() As String
        Get
            Return ResourceManager.GetString("_#0127", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0128() As String
        Get
            Return ResourceManager.GetString("_#0128", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0129() As String
        Get
            Return ResourceManager.GetString("_#0129", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0130() As String
        Get
            Return ResourceManager.GetString("_#0130", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0131() As String
        Get
            Return ResourceManager.GetString("_#0131", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0132() As String
        Get
            Return ResourceManager.GetString("_#0132", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0133() As String
        Get
            Return ResourceManager.GetString("_#0133", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0134() As String
        Get
            Return ResourceManager.GetString("_#0134", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0135() As String
        Get
            Return ResourceManager.GetString("_#0135", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0136() As String
        Get
            Return ResourceManager.GetString("_#0136", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0137() As String
        Get
            Return ResourceManager.GetString("_#0137", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0138() As String
        Get
            Return ResourceManager.GetString("_#0138", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0139() As String
        Get
            Return ResourceManager.GetString("_#0139", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0140() As String
        Get
            Return ResourceManager.GetString("_#0140", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0141() As String
        Get
            Return ResourceManager.GetString("_#0141", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0142() As String
        Get
            Return ResourceManager.GetString("_#0142", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0143() As String
        Get
            Return ResourceManager.GetString("_#0143", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0144() As String
        Get
            Return ResourceManager.GetString("_#0144", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0145() As String
        Get
            Return ResourceManager.GetString("_#0145", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0146() As String
        Get
            Return ResourceManager.GetString("_#0146", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0147() As String
        Get
            Return ResourceManager.GetString("_#0147", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0148() As String
        Get
            Return ResourceManager.GetString("_#0148", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0149() As String
        Get
            Return ResourceManager.GetString("_#0149", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0150() As String
        Get
            Return ResourceManager.GetString("_#0150", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0151() As String
        Get
            Return ResourceManager.GetString("_#0151", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0152() As String
        Get
            Return ResourceManager.GetString("_#0152", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0153() As String
        Get
            Return ResourceManager.GetString("_#0153", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0154() As String
        Get
            Return ResourceManager.GetString("_#0154", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0155() As String
        Get
            Return ResourceManager.GetString("_#0155", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0156() As String
        Get
            Return ResourceManager.GetString("_#0156", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0157() As String
        Get
            Return ResourceManager.GetString("_#0157", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0158() As String
        Get
            Return ResourceManager.GetString("_#0158", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0159() As String
        Get
            Return ResourceManager.GetString("_#0159", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0160() As String
        Get
            Return ResourceManager.GetString("_#0160", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0161() As String
        Get
            Return ResourceManager.GetString("_#0161", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0162() As String
        Get
            Return ResourceManager.GetString("_#0162", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0163() As String
        Get
            Return ResourceManager.GetString("_#0163", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0164() As String
        Get
            Return ResourceManager.GetString("_#0164", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0165() As String
        Get
            Return ResourceManager.GetString("_#0165", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property __0166() As String
        Get
            Return ResourceManager.GetString("_#0166", resourceCulture)
        End Get
    End Property
    
    ''' <summary>
    ''' Last key in the sequence. A new key in the resources has no typed property until one is
    ''' added after this one, following the same name-to-key pattern. Until then it can be read only
    ''' through ResourceManager.GetString.
    ''' </summary>
    Friend Shared ReadOnly Property __0167() As String
        Get
            ' When Culture is Nothing, this and every other getter here can return different
            ' strings on different threads, because each thread's own current UI culture is then
            ' used.
            Return ResourceManager.GetString("_#0167", resourceCulture)
        End Get
    End Property
End Class
End Namespace
Namespace My
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    ''' <summary>
    ''' Synchronized wraps the single settings instance so that concurrent reads and writes through
    ''' it are serialized.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
    ''' <summary>
    ''' The one instance every caller gets, also reachable as My.Settings.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            ' defaultInstance is assigned when the type is initialised, so the first access to
            ' Default creates it. Every later call returns that same wrapped object, so values
            ' loaded or changed through it are seen by all callers.
            Return defaultInstance
        End Get
    End Property
    
    ''' <summary>
    ''' Application-scoped, so the value comes from the application config and cannot be changed or
    ''' saved at run time. When there is no entry, the DefaultSettingValue applies.
    ''' </summary>
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public ReadOnly Property Visibilite() As String
        Get
            ' The indexer returns Object, which CType converts to String.
            Return CType(Me("Visibilite"),String)
        End Get
    End Property
End Class
End Namespace
Namespace My
''' <summary>
''' HideModuleName lets callers write My.Settings without naming this module.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
Friend Module MySettingsProperty
    
    ''' <summary>
    ''' The help keyword ties F1 help on this member to the My.Settings topic and has no effect at
    ''' run time.
    ''' </summary>
    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
    Friend ReadOnly Property Settings() As Global.MelsaRio.My.MySettings
        Get
            ' Always the same shared instance, so values read here match MySettings.Default.
            Return Global.MelsaRio.My.MySettings.Default
        End Get
    End Property
End Module
End Namespace
