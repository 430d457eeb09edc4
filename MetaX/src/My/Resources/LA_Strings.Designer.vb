Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class LA_Strings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MetaX.LA_Strings", GetType(LA_Strings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property LA_String0() As String
            Get
                Return ResourceManager.GetString("LA_String0", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String1() As String
            Get
                Return ResourceManager.GetString("LA_String1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String10() As String
            Get
                Return ResourceManager.GetString("LA_String10", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String100() As String
            Get
                Return ResourceManager.GetString("LA_String100", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String101() As String
            Get
                Return ResourceManager.GetString("LA_String101", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String102() As String
            Get
                Return ResourceManager.GetString("LA_String102", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String103() As String
            Get
                Return ResourceManager.GetString("LA_String103", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String104() As String
            Get
                Return ResourceManager.GetString("LA_String104", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String105() As String
            Get
                Return ResourceManager.GetString("LA_String105", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String106() As String
            Get
                Return ResourceManager.GetString("LA_String106", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String107() As String
            Get
                Return ResourceManager.GetString("LA_String107", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String108() As String
            Get
                Return ResourceManager.GetString("LA_String108", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String109() As String
            Get
                Return ResourceManager.GetString("LA_String109", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String11() As String
            Get
                Return ResourceManager.GetString("LA_String11", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String110() As String
            Get
                Return ResourceManager.GetString("LA_String110", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String111() As String
            Get
                Return ResourceManager.GetString("LA_String111", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String112() As String
            Get
                Return ResourceManager.GetString("LA_String112", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String113() As String
            Get
                Return ResourceManager.GetString("LA_String113", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String114() As String
            Get
                Return ResourceManager.GetString("LA_String114", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String115() As String
            Get
                Return ResourceManager.GetString("LA_String115", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String116() As String
            Get
                Return ResourceManager.GetString("LA_String116", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String117() As String
            Get
                Return ResourceManager.GetString("LA_String117", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String118() As String
            Get
                Return ResourceManager.GetString("LA_String118", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String119() As String
            Get
                Return ResourceManager.GetString("LA_String119", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String12() As String
            Get
                Return ResourceManager.GetString("LA_String12", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String120() As String
            Get
                Return ResourceManager.GetString("LA_String120", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String121() As String
            Get
                Return ResourceManager.GetString("LA_String121", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String122() As String
            Get
                Return ResourceManager.GetString("LA_String122", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String123() As String
            Get
                Return ResourceManager.GetString("LA_String123", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String124() As String
            Get
                Return ResourceManager.GetString("LA_String124", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String125() As String
            Get
                Return ResourceManager.GetString("LA_String125", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String126() As String
            Get
                Return ResourceManager.GetString("LA_String126", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String127() As String
            Get
                Return ResourceManager.GetString("LA_String127", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String128() As String
            Get
                Return ResourceManager.GetString("LA_String128", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String129() As String
            Get
                Return ResourceManager.GetString("LA_String129", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String13() As String
            Get
                Return ResourceManager.GetString("LA_String13", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String130() As String
            Get
                Return ResourceManager.GetString("LA_String130", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String131() As String
            Get
                Return ResourceManager.GetString("LA_String131", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String132() As String
            Get
                Return ResourceManager.GetString("LA_String132", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String133() As String
            Get
                Return ResourceManager.GetString("LA_String133", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String134() As String
            Get
                Return ResourceManager.GetString("LA_String134", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String135() As String
            Get
                Return ResourceManager.GetString("LA_String135", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String136() As String
            Get
                Return ResourceManager.GetString("LA_String136", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String137() As String
            Get
                Return ResourceManager.GetString("LA_String137", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String138() As String
            Get
                Return ResourceManager.GetString("LA_String138", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String139() As String
            Get
                Return ResourceManager.GetString("LA_String139", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String14() As String
            Get
                Return ResourceManager.GetString("LA_String14", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String140() As String
            Get
                Return ResourceManager.GetString("LA_String140", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String141() As String
            Get
                Return ResourceManager.GetString("LA_String141", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String142() As String
            Get
                Return ResourceManager.GetString("LA_String142", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String143() As String
            Get
                Return ResourceManager.GetString("LA_String143", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String144() As String
            Get
                Return ResourceManager.GetString("LA_String144", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String145() As String
            Get
                Return ResourceManager.GetString("LA_String145", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String146() As String
            Get
                Return ResourceManager.GetString("LA_String146", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String147() As String
            Get
                Return ResourceManager.GetString("LA_String147", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String148() As String
            Get
                Return ResourceManager.GetString("LA_String148", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String149() As String
            Get
                Return ResourceManager.GetString("LA_String149", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String15() As String
            Get
                Return ResourceManager.GetString("LA_String15", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String150() As String
            Get
                Return ResourceManager.GetString("LA_String150", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String151() As String
            Get
                Return ResourceManager.GetString("LA_String151", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String152() As String
            Get
                Return ResourceManager.GetString("LA_String152", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String153() As String
            Get
                Return ResourceManager.GetString("LA_String153", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String154() As String
            Get
                Return ResourceManager.GetString("LA_String154", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String155() As String
            Get
                Return ResourceManager.GetString("LA_String155", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String156() As String
            Get
                Return ResourceManager.GetString("LA_String156", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String157() As String
            Get
                Return ResourceManager.GetString("LA_String157", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String158() As String
            Get
                Return ResourceManager.GetString("LA_String158", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String159() As String
            Get
                Return ResourceManager.GetString("LA_String159", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String16() As String
            Get
                Return ResourceManager.GetString("LA_String16", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String160() As String
            Get
                Return ResourceManager.GetString("LA_String160", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String161() As String
            Get
                Return ResourceManager.GetString("LA_String161", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String162() As String
            Get
                Return ResourceManager.GetString("LA_String162", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String163() As String
            Get
                Return ResourceManager.GetString("LA_String163", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String164() As String
            Get
                Return ResourceManager.GetString("LA_String164", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String165() As String
            Get
                Return ResourceManager.GetString("LA_String165", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String166() As String
            Get
                Return ResourceManager.GetString("LA_String166", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String167() As String
            Get
                Return ResourceManager.GetString("LA_String167", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String168() As String
            Get
                Return ResourceManager.GetString("LA_String168", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String169() As String
            Get
                Return ResourceManager.GetString("LA_String169", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String17() As String
            Get
                Return ResourceManager.GetString("LA_String17", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String170() As String
            Get
                Return ResourceManager.GetString("LA_String170", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String171() As String
            Get
                Return ResourceManager.GetString("LA_String171", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String172() As String
            Get
                Return ResourceManager.GetString("LA_String172", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String173() As String
            Get
                Return ResourceManager.GetString("LA_String173", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String174() As String
            Get
                Return ResourceManager.GetString("LA_String174", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String175() As String
            Get
                Return ResourceManager.GetString("LA_String175", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String176() As String
            Get
                Return ResourceManager.GetString("LA_String176", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String177() As String
            Get
                Return ResourceManager.GetString("LA_String177", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String178() As String
            Get
                Return ResourceManager.GetString("LA_String178", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String179() As String
            Get
                Return ResourceManager.GetString("LA_String179", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String18() As String
            Get
                Return ResourceManager.GetString("LA_String18", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String180() As String
            Get
                Return ResourceManager.GetString("LA_String180", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String181() As String
            Get
                Return ResourceManager.GetString("LA_String181", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String182() As String
            Get
                Return ResourceManager.GetString("LA_String182", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String183() As String
            Get
                Return ResourceManager.GetString("LA_String183", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String184() As String
            Get
                Return ResourceManager.GetString("LA_String184", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String185() As String
            Get
                Return ResourceManager.GetString("LA_String185", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String186() As String
            Get
                Return ResourceManager.GetString("LA_String186", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String187() As String
            Get
                Return ResourceManager.GetString("LA_String187", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String188() As String
            Get
                Return ResourceManager.GetString("LA_String188", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String189() As String
            Get
                Return ResourceManager.GetString("LA_String189", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String19() As String
            Get
                Return ResourceManager.GetString("LA_String19", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String190() As String
            Get
                Return ResourceManager.GetString("LA_String190", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String191() As String
            Get
                Return ResourceManager.GetString("LA_String191", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String192() As String
            Get
                Return ResourceManager.GetString("LA_String192", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String193() As String
            Get
                Return ResourceManager.GetString("LA_String193", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String194() As String
            Get
                Return ResourceManager.GetString("LA_String194", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String195() As String
            Get
                Return ResourceManager.GetString("LA_String195", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String196() As String
            Get
                Return ResourceManager.GetString("LA_String196", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String197() As String
            Get
                Return ResourceManager.GetString("LA_String197", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String198() As String
            Get
                Return ResourceManager.GetString("LA_String198", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String199() As String
            Get
                Return ResourceManager.GetString("LA_String199", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String2() As String
            Get
                Return ResourceManager.GetString("LA_String2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String20() As String
            Get
                Return ResourceManager.GetString("LA_String20", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String200() As String
            Get
                Return ResourceManager.GetString("LA_String200", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String201() As String
            Get
                Return ResourceManager.GetString("LA_String201", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String202() As String
            Get
                Return ResourceManager.GetString("LA_String202", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String203() As String
            Get
                Return ResourceManager.GetString("LA_String203", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String204() As String
            Get
                Return ResourceManager.GetString("LA_String204", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String205() As String
            Get
                Return ResourceManager.GetString("LA_String205", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String206() As String
            Get
                Return ResourceManager.GetString("LA_String206", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String207() As String
            Get
                Return ResourceManager.GetString("LA_String207", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String208() As String
            Get
                Return ResourceManager.GetString("LA_String208", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String209() As String
            Get
                Return ResourceManager.GetString("LA_String209", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String21() As String
            Get
                Return ResourceManager.GetString("LA_String21", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String210() As String
            Get
                Return ResourceManager.GetString("LA_String210", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String211() As String
            Get
                Return ResourceManager.GetString("LA_String211", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String212() As String
            Get
                Return ResourceManager.GetString("LA_String212", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String213() As String
            Get
                Return ResourceManager.GetString("LA_String213", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String214() As String
            Get
                Return ResourceManager.GetString("LA_String214", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String215() As String
            Get
                Return ResourceManager.GetString("LA_String215", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String216() As String
            Get
                Return ResourceManager.GetString("LA_String216", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String217() As String
            Get
                Return ResourceManager.GetString("LA_String217", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String218() As String
            Get
                Return ResourceManager.GetString("LA_String218", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String219() As String
            Get
                Return ResourceManager.GetString("LA_String219", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String22() As String
            Get
                Return ResourceManager.GetString("LA_String22", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String220() As String
            Get
                Return ResourceManager.GetString("LA_String220", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String221() As String
            Get
                Return ResourceManager.GetString("LA_String221", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String222() As String
            Get
                Return ResourceManager.GetString("LA_String222", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String223() As String
            Get
                Return ResourceManager.GetString("LA_String223", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String224() As String
            Get
                Return ResourceManager.GetString("LA_String224", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String225() As String
            Get
                Return ResourceManager.GetString("LA_String225", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String226() As String
            Get
                Return ResourceManager.GetString("LA_String226", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String227() As String
            Get
                Return ResourceManager.GetString("LA_String227", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String228() As String
            Get
                Return ResourceManager.GetString("LA_String228", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String229() As String
            Get
                Return ResourceManager.GetString("LA_String229", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String23() As String
            Get
                Return ResourceManager.GetString("LA_String23", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String230() As String
            Get
                Return ResourceManager.GetString("LA_String230", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String231() As String
            Get
                Return ResourceManager.GetString("LA_String231", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String232() As String
            Get
                Return ResourceManager.GetString("LA_String232", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String233() As String
            Get
                Return ResourceManager.GetString("LA_String233", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String234() As String
            Get
                Return ResourceManager.GetString("LA_String234", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String235() As String
            Get
                Return ResourceManager.GetString("LA_String235", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String236() As String
            Get
                Return ResourceManager.GetString("LA_String236", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String237() As String
            Get
                Return ResourceManager.GetString("LA_String237", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String238() As String
            Get
                Return ResourceManager.GetString("LA_String238", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String239() As String
            Get
                Return ResourceManager.GetString("LA_String239", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String24() As String
            Get
                Return ResourceManager.GetString("LA_String24", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String240() As String
            Get
                Return ResourceManager.GetString("LA_String240", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String241() As String
            Get
                Return ResourceManager.GetString("LA_String241", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String242() As String
            Get
                Return ResourceManager.GetString("LA_String242", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String243() As String
            Get
                Return ResourceManager.GetString("LA_String243", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String244() As String
            Get
                Return ResourceManager.GetString("LA_String244", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String245() As String
            Get
                Return ResourceManager.GetString("LA_String245", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String246() As String
            Get
                Return ResourceManager.GetString("LA_String246", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String247() As String
            Get
                Return ResourceManager.GetString("LA_String247", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String248() As String
            Get
                Return ResourceManager.GetString("LA_String248", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String249() As String
            Get
                Return ResourceManager.GetString("LA_String249", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String25() As String
            Get
                Return ResourceManager.GetString("LA_String25", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String250() As String
            Get
                Return ResourceManager.GetString("LA_String250", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String251() As String
            Get
                Return ResourceManager.GetString("LA_String251", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String252() As String
            Get
                Return ResourceManager.GetString("LA_String252", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String253() As String
            Get
                Return ResourceManager.GetString("LA_String253", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String254() As String
            Get
                Return ResourceManager.GetString("LA_String254", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String255() As String
            Get
                Return ResourceManager.GetString("LA_String255", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String256() As String
            Get
                Return ResourceManager.GetString("LA_String256", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String257() As String
            Get
                Return ResourceManager.GetString("LA_String257", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String258() As String
            Get
                Return ResourceManager.GetString("LA_String258", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String259() As String
            Get
                Return ResourceManager.GetString("LA_String259", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String26() As String
            Get
                Return ResourceManager.GetString("LA_String26", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String260() As String
            Get
                Return ResourceManager.GetString("LA_String260", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String261() As String
            Get
                Return ResourceManager.GetString("LA_String261", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String262() As String
            Get
                Return ResourceManager.GetString("LA_String262", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String263() As String
            Get
                Return ResourceManager.GetString("LA_String263", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String264() As String
            Get
                Return ResourceManager.GetString("LA_String264", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String265() As String
            Get
                Return ResourceManager.GetString("LA_String265", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String266() As String
            Get
                Return ResourceManager.GetString("LA_String266", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String267() As String
            Get
                Return ResourceManager.GetString("LA_String267", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String268() As String
            Get
                Return ResourceManager.GetString("LA_String268", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String269() As String
            Get
                Return ResourceManager.GetString("LA_String269", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String27() As String
            Get
                Return ResourceManager.GetString("LA_String27", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String270() As String
            Get
                Return ResourceManager.GetString("LA_String270", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String271() As String
            Get
                Return ResourceManager.GetString("LA_String271", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String272() As String
            Get
                Return ResourceManager.GetString("LA_String272", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String273() As String
            Get
                Return ResourceManager.GetString("LA_String273", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String274() As String
            Get
                Return ResourceManager.GetString("LA_String274", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String275() As String
            Get
                Return ResourceManager.GetString("LA_String275", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String276() As String
            Get
                Return ResourceManager.GetString("LA_String276", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String277() As String
            Get
                Return ResourceManager.GetString("LA_String277", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String278() As String
            Get
                Return ResourceManager.GetString("LA_String278", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String279() As String
            Get
                Return ResourceManager.GetString("LA_String279", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String28() As String
            Get
                Return ResourceManager.GetString("LA_String28", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String280() As String
            Get
                Return ResourceManager.GetString("LA_String280", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String281() As String
            Get
                Return ResourceManager.GetString("LA_String281", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String282() As String
            Get
                Return ResourceManager.GetString("LA_String282", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String283() As String
            Get
                Return ResourceManager.GetString("LA_String283", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String284() As String
            Get
                Return ResourceManager.GetString("LA_String284", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String285() As String
            Get
                Return ResourceManager.GetString("LA_String285", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String286() As String
            Get
                Return ResourceManager.GetString("LA_String286", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String287() As String
            Get
                Return ResourceManager.GetString("LA_String287", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String288() As String
            Get
                Return ResourceManager.GetString("LA_String288", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String289() As String
            Get
                Return ResourceManager.GetString("LA_String289", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String29() As String
            Get
                Return ResourceManager.GetString("LA_String29", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String290() As String
            Get
                Return ResourceManager.GetString("LA_String290", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String291() As String
            Get
                Return ResourceManager.GetString("LA_String291", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String292() As String
            Get
                Return ResourceManager.GetString("LA_String292", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String293() As String
            Get
                Return ResourceManager.GetString("LA_String293", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String294() As String
            Get
                Return ResourceManager.GetString("LA_String294", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String295() As String
            Get
                Return ResourceManager.GetString("LA_String295", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String296() As String
            Get
                Return ResourceManager.GetString("LA_String296", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String297() As String
            Get
                Return ResourceManager.GetString("LA_String297", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String298() As String
            Get
                Return ResourceManager.GetString("LA_String298", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String299() As String
            Get
                Return ResourceManager.GetString("LA_String299", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String3() As String
            Get
                Return ResourceManager.GetString("LA_String3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String30() As String
            Get
                Return ResourceManager.GetString("LA_String30", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String300() As String
            Get
                Return ResourceManager.GetString("LA_String300", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String301() As String
            Get
                Return ResourceManager.GetString("LA_String301", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String302() As String
            Get
                Return ResourceManager.GetString("LA_String302", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String303() As String
            Get
                Return ResourceManager.GetString("LA_String303", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String304() As String
            Get
                Return ResourceManager.GetString("LA_String304", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String305() As String
            Get
                Return ResourceManager.GetString("LA_String305", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String306() As String
            Get
                Return ResourceManager.GetString("LA_String306", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String307() As String
            Get
                Return ResourceManager.GetString("LA_String307", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String308() As String
            Get
                Return ResourceManager.GetString("LA_String308", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String309() As String
            Get
                Return ResourceManager.GetString("LA_String309", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String31() As String
            Get
                Return ResourceManager.GetString("LA_String31", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String310() As String
            Get
                Return ResourceManager.GetString("LA_String310", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String311() As String
            Get
                Return ResourceManager.GetString("LA_String311", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String312() As String
            Get
                Return ResourceManager.GetString("LA_String312", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String313() As String
            Get
                Return ResourceManager.GetString("LA_String313", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String314() As String
            Get
                Return ResourceManager.GetString("LA_String314", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String315() As String
            Get
                Return ResourceManager.GetString("LA_String315", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String316() As String
            Get
                Return ResourceManager.GetString("LA_String316", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String317() As String
            Get
                Return ResourceManager.GetString("LA_String317", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String318() As String
            Get
                Return ResourceManager.GetString("LA_String318", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String319() As String
            Get
                Return ResourceManager.GetString("LA_String319", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String32() As String
            Get
                Return ResourceManager.GetString("LA_String32", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String320() As String
            Get
                Return ResourceManager.GetString("LA_String320", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String321() As String
            Get
                Return ResourceManager.GetString("LA_String321", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String322() As String
            Get
                Return ResourceManager.GetString("LA_String322", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String323() As String
            Get
                Return ResourceManager.GetString("LA_String323", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String324() As String
            Get
                Return ResourceManager.GetString("LA_String324", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String325() As String
            Get
                Return ResourceManager.GetString("LA_String325", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String326() As String
            Get
                Return ResourceManager.GetString("LA_String326", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String327() As String
            Get
                Return ResourceManager.GetString("LA_String327", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String328() As String
            Get
                Return ResourceManager.GetString("LA_String328", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String329() As String
            Get
                Return ResourceManager.GetString("LA_String329", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String33() As String
            Get
                Return ResourceManager.GetString("LA_String33", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String330() As String
            Get
                Return ResourceManager.GetString("LA_String330", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String331() As String
            Get
                Return ResourceManager.GetString("LA_String331", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String332() As String
            Get
                Return ResourceManager.GetString("LA_String332", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String333() As String
            Get
                Return ResourceManager.GetString("LA_String333", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String334() As String
            Get
                Return ResourceManager.GetString("LA_String334", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String335() As String
            Get
                Return ResourceManager.GetString("LA_String335", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String336() As String
            Get
                Return ResourceManager.GetString("LA_String336", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String337() As String
            Get
                Return ResourceManager.GetString("LA_String337", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String338() As String
            Get
                Return ResourceManager.GetString("LA_String338", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String339() As String
            Get
                Return ResourceManager.GetString("LA_String339", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String34() As String
            Get
                Return ResourceManager.GetString("LA_String34", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String340() As String
            Get
                Return ResourceManager.GetString("LA_String340", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String341() As String
            Get
                Return ResourceManager.GetString("LA_String341", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String342() As String
            Get
                Return ResourceManager.GetString("LA_String342", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String343() As String
            Get
                Return ResourceManager.GetString("LA_String343", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String344() As String
            Get
                Return ResourceManager.GetString("LA_String344", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String345() As String
            Get
                Return ResourceManager.GetString("LA_String345", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String346() As String
            Get
                Return ResourceManager.GetString("LA_String346", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String347() As String
            Get
                Return ResourceManager.GetString("LA_String347", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String348() As String
            Get
                Return ResourceManager.GetString("LA_String348", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String349() As String
            Get
                Return ResourceManager.GetString("LA_String349", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String35() As String
            Get
                Return ResourceManager.GetString("LA_String35", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String350() As String
            Get
                Return ResourceManager.GetString("LA_String350", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String351() As String
            Get
                Return ResourceManager.GetString("LA_String351", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String352() As String
            Get
                Return ResourceManager.GetString("LA_String352", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String353() As String
            Get
                Return ResourceManager.GetString("LA_String353", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String354() As String
            Get
                Return ResourceManager.GetString("LA_String354", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String355() As String
            Get
                Return ResourceManager.GetString("LA_String355", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String356() As String
            Get
                Return ResourceManager.GetString("LA_String356", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String357() As String
            Get
                Return ResourceManager.GetString("LA_String357", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String358() As String
            Get
                Return ResourceManager.GetString("LA_String358", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String359() As String
            Get
                Return ResourceManager.GetString("LA_String359", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String36() As String
            Get
                Return ResourceManager.GetString("LA_String36", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String360() As String
            Get
                Return ResourceManager.GetString("LA_String360", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String361() As String
            Get
                Return ResourceManager.GetString("LA_String361", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String362() As String
            Get
                Return ResourceManager.GetString("LA_String362", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String363() As String
            Get
                Return ResourceManager.GetString("LA_String363", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String364() As String
            Get
                Return ResourceManager.GetString("LA_String364", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String365() As String
            Get
                Return ResourceManager.GetString("LA_String365", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String366() As String
            Get
                Return ResourceManager.GetString("LA_String366", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String367() As String
            Get
                Return ResourceManager.GetString("LA_String367", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String368() As String
            Get
                Return ResourceManager.GetString("LA_String368", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String369() As String
            Get
                Return ResourceManager.GetString("LA_String369", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String37() As String
            Get
                Return ResourceManager.GetString("LA_String37", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String370() As String
            Get
                Return ResourceManager.GetString("LA_String370", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String371() As String
            Get
                Return ResourceManager.GetString("LA_String371", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String372() As String
            Get
                Return ResourceManager.GetString("LA_String372", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String373() As String
            Get
                Return ResourceManager.GetString("LA_String373", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String374() As String
            Get
                Return ResourceManager.GetString("LA_String374", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String375() As String
            Get
                Return ResourceManager.GetString("LA_String375", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String376() As String
            Get
                Return ResourceManager.GetString("LA_String376", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String377() As String
            Get
                Return ResourceManager.GetString("LA_String377", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String378() As String
            Get
                Return ResourceManager.GetString("LA_String378", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String379() As String
            Get
                Return ResourceManager.GetString("LA_String379", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String38() As String
            Get
                Return ResourceManager.GetString("LA_String38", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String380() As String
            Get
                Return ResourceManager.GetString("LA_String380", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String381() As String
            Get
                Return ResourceManager.GetString("LA_String381", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String382() As String
            Get
                Return ResourceManager.GetString("LA_String382", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String383() As String
            Get
                Return ResourceManager.GetString("LA_String383", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String384() As String
            Get
                Return ResourceManager.GetString("LA_String384", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String385() As String
            Get
                Return ResourceManager.GetString("LA_String385", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String386() As String
            Get
                Return ResourceManager.GetString("LA_String386", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String387() As String
            Get
                Return ResourceManager.GetString("LA_String387", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String388() As String
            Get
                Return ResourceManager.GetString("LA_String388", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String389() As String
            Get
                Return ResourceManager.GetString("LA_String389", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String39() As String
            Get
                Return ResourceManager.GetString("LA_String39", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String390() As String
            Get
                Return ResourceManager.GetString("LA_String390", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String391() As String
            Get
                Return ResourceManager.GetString("LA_String391", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String392() As String
            Get
                Return ResourceManager.GetString("LA_String392", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String393() As String
            Get
                Return ResourceManager.GetString("LA_String393", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String394() As String
            Get
                Return ResourceManager.GetString("LA_String394", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String395() As String
            Get
                Return ResourceManager.GetString("LA_String395", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String396() As String
            Get
                Return ResourceManager.GetString("LA_String396", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String397() As String
            Get
                Return ResourceManager.GetString("LA_String397", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String398() As String
            Get
                Return ResourceManager.GetString("LA_String398", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String399() As String
            Get
                Return ResourceManager.GetString("LA_String399", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String4() As String
            Get
                Return ResourceManager.GetString("LA_String4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String40() As String
            Get
                Return ResourceManager.GetString("LA_String40", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String400() As String
            Get
                Return ResourceManager.GetString("LA_String400", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String401() As String
            Get
                Return ResourceManager.GetString("LA_String401", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String402() As String
            Get
                Return ResourceManager.GetString("LA_String402", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String403() As String
            Get
                Return ResourceManager.GetString("LA_String403", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String404() As String
            Get
                Return ResourceManager.GetString("LA_String404", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String405() As String
            Get
                Return ResourceManager.GetString("LA_String405", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String406() As String
            Get
                Return ResourceManager.GetString("LA_String406", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String407() As String
            Get
                Return ResourceManager.GetString("LA_String407", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String408() As String
            Get
                Return ResourceManager.GetString("LA_String408", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String409() As String
            Get
                Return ResourceManager.GetString("LA_String409", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String41() As String
            Get
                Return ResourceManager.GetString("LA_String41", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String410() As String
            Get
                Return ResourceManager.GetString("LA_String410", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String411() As String
            Get
                Return ResourceManager.GetString("LA_String411", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String412() As String
            Get
                Return ResourceManager.GetString("LA_String412", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String413() As String
            Get
                Return ResourceManager.GetString("LA_String413", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String414() As String
            Get
                Return ResourceManager.GetString("LA_String414", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String415() As String
            Get
                Return ResourceManager.GetString("LA_String415", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String416() As String
            Get
                Return ResourceManager.GetString("LA_String416", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String417() As String
            Get
                Return ResourceManager.GetString("LA_String417", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String418() As String
            Get
                Return ResourceManager.GetString("LA_String418", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String419() As String
            Get
                Return ResourceManager.GetString("LA_String419", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String42() As String
            Get
                Return ResourceManager.GetString("LA_String42", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String420() As String
            Get
                Return ResourceManager.GetString("LA_String420", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String421() As String
            Get
                Return ResourceManager.GetString("LA_String421", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String422() As String
            Get
                Return ResourceManager.GetString("LA_String422", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String423() As String
            Get
                Return ResourceManager.GetString("LA_String423", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String424() As String
            Get
                Return ResourceManager.GetString("LA_String424", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String425() As String
            Get
                Return ResourceManager.GetString("LA_String425", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String426() As String
            Get
                Return ResourceManager.GetString("LA_String426", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String427() As String
            Get
                Return ResourceManager.GetString("LA_String427", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String428() As String
            Get
                Return ResourceManager.GetString("LA_String428", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String429() As String
            Get
                Return ResourceManager.GetString("LA_String429", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String43() As String
            Get
                Return ResourceManager.GetString("LA_String43", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String430() As String
            Get
                Return ResourceManager.GetString("LA_String430", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String431() As String
            Get
                Return ResourceManager.GetString("LA_String431", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String432() As String
            Get
                Return ResourceManager.GetString("LA_String432", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String433() As String
            Get
                Return ResourceManager.GetString("LA_String433", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String434() As String
            Get
                Return ResourceManager.GetString("LA_String434", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String435() As String
            Get
                Return ResourceManager.GetString("LA_String435", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String436() As String
            Get
                Return ResourceManager.GetString("LA_String436", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String437() As String
            Get
                Return ResourceManager.GetString("LA_String437", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String438() As String
            Get
                Return ResourceManager.GetString("LA_String438", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String439() As String
            Get
                Return ResourceManager.GetString("LA_String439", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String44() As String
            Get
                Return ResourceManager.GetString("LA_String44", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String440() As String
            Get
                Return ResourceManager.GetString("LA_String440", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String441() As String
            Get
                Return ResourceManager.GetString("LA_String441", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String442() As String
            Get
                Return ResourceManager.GetString("LA_String442", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String443() As String
            Get
                Return ResourceManager.GetString("LA_String443", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String444() As String
            Get
                Return ResourceManager.GetString("LA_String444", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String445() As String
            Get
                Return ResourceManager.GetString("LA_String445", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String446() As String
            Get
                Return ResourceManager.GetString("LA_String446", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String447() As String
            Get
                Return ResourceManager.GetString("LA_String447", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String448() As String
            Get
                Return ResourceManager.GetString("LA_String448", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String449() As String
            Get
                Return ResourceManager.GetString("LA_String449", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String45() As String
            Get
                Return ResourceManager.GetString("LA_String45", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String450() As String
            Get
                Return ResourceManager.GetString("LA_String450", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String451() As String
            Get
                Return ResourceManager.GetString("LA_String451", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String452() As String
            Get
                Return ResourceManager.GetString("LA_String452", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String453() As String
            Get
                Return ResourceManager.GetString("LA_String453", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String454() As String
            Get
                Return ResourceManager.GetString("LA_String454", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String455() As String
            Get
                Return ResourceManager.GetString("LA_String455", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String456() As String
            Get
                Return ResourceManager.GetString("LA_String456", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String457() As String
            Get
                Return ResourceManager.GetString("LA_String457", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String458() As String
            Get
                Return ResourceManager.GetString("LA_String458", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String459() As String
            Get
                Return ResourceManager.GetString("LA_String459", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String46() As String
            Get
                Return ResourceManager.GetString("LA_String46", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String460() As String
            Get
                Return ResourceManager.GetString("LA_String460", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String461() As String
            Get
                Return ResourceManager.GetString("LA_String461", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String462() As String
            Get
                Return ResourceManager.GetString("LA_String462", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String463() As String
            Get
                Return ResourceManager.GetString("LA_String463", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String464() As String
            Get
                Return ResourceManager.GetString("LA_String464", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String465() As String
            Get
                Return ResourceManager.GetString("LA_String465", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String466() As String
            Get
                Return ResourceManager.GetString("LA_String466", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String467() As String
            Get
                Return ResourceManager.GetString("LA_String467", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String468() As String
            Get
                Return ResourceManager.GetString("LA_String468", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String469() As String
            Get
                Return ResourceManager.GetString("LA_String469", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String47() As String
            Get
                Return ResourceManager.GetString("LA_String47", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String470() As String
            Get
                Return ResourceManager.GetString("LA_String470", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String471() As String
            Get
                Return ResourceManager.GetString("LA_String471", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String472() As String
            Get
                Return ResourceManager.GetString("LA_String472", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String473() As String
            Get
                Return ResourceManager.GetString("LA_String473", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String474() As String
            Get
                Return ResourceManager.GetString("LA_String474", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String475() As String
            Get
                Return ResourceManager.GetString("LA_String475", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String476() As String
            Get
                Return ResourceManager.GetString("LA_String476", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String477() As String
            Get
                Return ResourceManager.GetString("LA_String477", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String478() As String
            Get
                Return ResourceManager.GetString("LA_String478", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String479() As String
            Get
                Return ResourceManager.GetString("LA_String479", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String48() As String
            Get
                Return ResourceManager.GetString("LA_String48", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String480() As String
            Get
                Return ResourceManager.GetString("LA_String480", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String481() As String
            Get
                Return ResourceManager.GetString("LA_String481", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String482() As String
            Get
                Return ResourceManager.GetString("LA_String482", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String483() As String
            Get
                Return ResourceManager.GetString("LA_String483", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String484() As String
            Get
                Return ResourceManager.GetString("LA_String484", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String485() As String
            Get
                Return ResourceManager.GetString("LA_String485", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String486() As String
            Get
                Return ResourceManager.GetString("LA_String486", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String487() As String
            Get
                Return ResourceManager.GetString("LA_String487", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String488() As String
            Get
                Return ResourceManager.GetString("LA_String488", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String489() As String
            Get
                Return ResourceManager.GetString("LA_String489", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String49() As String
            Get
                Return ResourceManager.GetString("LA_String49", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String490() As String
            Get
                Return ResourceManager.GetString("LA_String490", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String491() As String
            Get
                Return ResourceManager.GetString("LA_String491", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String492() As String
            Get
                Return ResourceManager.GetString("LA_String492", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String493() As String
            Get
                Return ResourceManager.GetString("LA_String493", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String494() As String
            Get
                Return ResourceManager.GetString("LA_String494", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String495() As String
            Get
                Return ResourceManager.GetString("LA_String495", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String496() As String
            Get
                Return ResourceManager.GetString("LA_String496", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String497() As String
            Get
                Return ResourceManager.GetString("LA_String497", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String498() As String
            Get
                Return ResourceManager.GetString("LA_String498", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String499() As String
            Get
                Return ResourceManager.GetString("LA_String499", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String5() As String
            Get
                Return ResourceManager.GetString("LA_String5", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String50() As String
            Get
                Return ResourceManager.GetString("LA_String50", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String500() As String
            Get
                Return ResourceManager.GetString("LA_String500", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String501() As String
            Get
                Return ResourceManager.GetString("LA_String501", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String502() As String
            Get
                Return ResourceManager.GetString("LA_String502", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String503() As String
            Get
                Return ResourceManager.GetString("LA_String503", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String504() As String
            Get
                Return ResourceManager.GetString("LA_String504", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String505() As String
            Get
                Return ResourceManager.GetString("LA_String505", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String506() As String
            Get
                Return ResourceManager.GetString("LA_String506", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String507() As String
            Get
                Return ResourceManager.GetString("LA_String507", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String508() As String
            Get
                Return ResourceManager.GetString("LA_String508", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String509() As String
            Get
                Return ResourceManager.GetString("LA_String509", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String51() As String
            Get
                Return ResourceManager.GetString("LA_String51", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String510() As String
            Get
                Return ResourceManager.GetString("LA_String510", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String511() As String
            Get
                Return ResourceManager.GetString("LA_String511", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String512() As String
            Get
                Return ResourceManager.GetString("LA_String512", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String513() As String
            Get
                Return ResourceManager.GetString("LA_String513", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String514() As String
            Get
                Return ResourceManager.GetString("LA_String514", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String515() As String
            Get
                Return ResourceManager.GetString("LA_String515", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String516() As String
            Get
                Return ResourceManager.GetString("LA_String516", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String517() As String
            Get
                Return ResourceManager.GetString("LA_String517", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String518() As String
            Get
                Return ResourceManager.GetString("LA_String518", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String519() As String
            Get
                Return ResourceManager.GetString("LA_String519", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String52() As String
            Get
                Return ResourceManager.GetString("LA_String52", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String520() As String
            Get
                Return ResourceManager.GetString("LA_String520", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String521() As String
            Get
                Return ResourceManager.GetString("LA_String521", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String522() As String
            Get
                Return ResourceManager.GetString("LA_String522", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String523() As String
            Get
                Return ResourceManager.GetString("LA_String523", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String524() As String
            Get
                Return ResourceManager.GetString("LA_String524", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String525() As String
            Get
                Return ResourceManager.GetString("LA_String525", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String526() As String
            Get
                Return ResourceManager.GetString("LA_String526", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String527() As String
            Get
                Return ResourceManager.GetString("LA_String527", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String528() As String
            Get
                Return ResourceManager.GetString("LA_String528", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String529() As String
            Get
                Return ResourceManager.GetString("LA_String529", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String53() As String
            Get
                Return ResourceManager.GetString("LA_String53", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String530() As String
            Get
                Return ResourceManager.GetString("LA_String530", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String531() As String
            Get
                Return ResourceManager.GetString("LA_String531", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String532() As String
            Get
                Return ResourceManager.GetString("LA_String532", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String533() As String
            Get
                Return ResourceManager.GetString("LA_String533", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String534() As String
            Get
                Return ResourceManager.GetString("LA_String534", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String535() As String
            Get
                Return ResourceManager.GetString("LA_String535", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String536() As String
            Get
                Return ResourceManager.GetString("LA_String536", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String537() As String
            Get
                Return ResourceManager.GetString("LA_String537", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String538() As String
            Get
                Return ResourceManager.GetString("LA_String538", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String539() As String
            Get
                Return ResourceManager.GetString("LA_String539", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String54() As String
            Get
                Return ResourceManager.GetString("LA_String54", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String540() As String
            Get
                Return ResourceManager.GetString("LA_String540", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String541() As String
            Get
                Return ResourceManager.GetString("LA_String541", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String542() As String
            Get
                Return ResourceManager.GetString("LA_String542", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String543() As String
            Get
                Return ResourceManager.GetString("LA_String543", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String544() As String
            Get
                Return ResourceManager.GetString("LA_String544", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String545() As String
            Get
                Return ResourceManager.GetString("LA_String545", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String546() As String
            Get
                Return ResourceManager.GetString("LA_String546", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String547() As String
            Get
                Return ResourceManager.GetString("LA_String547", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String548() As String
            Get
                Return ResourceManager.GetString("LA_String548", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String549() As String
            Get
                Return ResourceManager.GetString("LA_String549", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String55() As String
            Get
                Return ResourceManager.GetString("LA_String55", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String550() As String
            Get
                Return ResourceManager.GetString("LA_String550", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String551() As String
            Get
                Return ResourceManager.GetString("LA_String551", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String552() As String
            Get
                Return ResourceManager.GetString("LA_String552", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String553() As String
            Get
                Return ResourceManager.GetString("LA_String553", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String554() As String
            Get
                Return ResourceManager.GetString("LA_String554", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String555() As String
            Get
                Return ResourceManager.GetString("LA_String555", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String556() As String
            Get
                Return ResourceManager.GetString("LA_String556", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String557() As String
            Get
                Return ResourceManager.GetString("LA_String557", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String558() As String
            Get
                Return ResourceManager.GetString("LA_String558", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String559() As String
            Get
                Return ResourceManager.GetString("LA_String559", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String56() As String
            Get
                Return ResourceManager.GetString("LA_String56", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String560() As String
            Get
                Return ResourceManager.GetString("LA_String560", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String561() As String
            Get
                Return ResourceManager.GetString("LA_String561", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String562() As String
            Get
                Return ResourceManager.GetString("LA_String562", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String563() As String
            Get
                Return ResourceManager.GetString("LA_String563", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String564() As String
            Get
                Return ResourceManager.GetString("LA_String564", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String565() As String
            Get
                Return ResourceManager.GetString("LA_String565", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String566() As String
            Get
                Return ResourceManager.GetString("LA_String566", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String567() As String
            Get
                Return ResourceManager.GetString("LA_String567", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String568() As String
            Get
                Return ResourceManager.GetString("LA_String568", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String569() As String
            Get
                Return ResourceManager.GetString("LA_String569", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String57() As String
            Get
                Return ResourceManager.GetString("LA_String57", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String570() As String
            Get
                Return ResourceManager.GetString("LA_String570", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String571() As String
            Get
                Return ResourceManager.GetString("LA_String571", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String572() As String
            Get
                Return ResourceManager.GetString("LA_String572", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String573() As String
            Get
                Return ResourceManager.GetString("LA_String573", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String574() As String
            Get
                Return ResourceManager.GetString("LA_String574", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String575() As String
            Get
                Return ResourceManager.GetString("LA_String575", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String576() As String
            Get
                Return ResourceManager.GetString("LA_String576", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String577() As String
            Get
                Return ResourceManager.GetString("LA_String577", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String578() As String
            Get
                Return ResourceManager.GetString("LA_String578", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String579() As String
            Get
                Return ResourceManager.GetString("LA_String579", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String58() As String
            Get
                Return ResourceManager.GetString("LA_String58", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String580() As String
            Get
                Return ResourceManager.GetString("LA_String580", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String581() As String
            Get
                Return ResourceManager.GetString("LA_String581", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String582() As String
            Get
                Return ResourceManager.GetString("LA_String582", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String583() As String
            Get
                Return ResourceManager.GetString("LA_String583", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String584() As String
            Get
                Return ResourceManager.GetString("LA_String584", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String585() As String
            Get
                Return ResourceManager.GetString("LA_String585", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String586() As String
            Get
                Return ResourceManager.GetString("LA_String586", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String587() As String
            Get
                Return ResourceManager.GetString("LA_String587", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String588() As String
            Get
                Return ResourceManager.GetString("LA_String588", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String589() As String
            Get
                Return ResourceManager.GetString("LA_String589", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String59() As String
            Get
                Return ResourceManager.GetString("LA_String59", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String590() As String
            Get
                Return ResourceManager.GetString("LA_String590", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String591() As String
            Get
                Return ResourceManager.GetString("LA_String591", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String592() As String
            Get
                Return ResourceManager.GetString("LA_String592", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String593() As String
            Get
                Return ResourceManager.GetString("LA_String593", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String594() As String
            Get
                Return ResourceManager.GetString("LA_String594", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String595() As String
            Get
                Return ResourceManager.GetString("LA_String595", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String596() As String
            Get
                Return ResourceManager.GetString("LA_String596", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String597() As String
            Get
                Return ResourceManager.GetString("LA_String597", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String598() As String
            Get
                Return ResourceManager.GetString("LA_String598", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String599() As String
            Get
                Return ResourceManager.GetString("LA_String599", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String6() As String
            Get
                Return ResourceManager.GetString("LA_String6", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String60() As String
            Get
                Return ResourceManager.GetString("LA_String60", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String600() As String
            Get
                Return ResourceManager.GetString("LA_String600", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String601() As String
            Get
                Return ResourceManager.GetString("LA_String601", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String602() As String
            Get
                Return ResourceManager.GetString("LA_String602", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String603() As String
            Get
                Return ResourceManager.GetString("LA_String603", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String604() As String
            Get
                Return ResourceManager.GetString("LA_String604", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String605() As String
            Get
                Return ResourceManager.GetString("LA_String605", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String606() As String
            Get
                Return ResourceManager.GetString("LA_String606", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String607() As String
            Get
                Return ResourceManager.GetString("LA_String607", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String608() As String
            Get
                Return ResourceManager.GetString("LA_String608", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String609() As String
            Get
                Return ResourceManager.GetString("LA_String609", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String61() As String
            Get
                Return ResourceManager.GetString("LA_String61", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String610() As String
            Get
                Return ResourceManager.GetString("LA_String610", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String611() As String
            Get
                Return ResourceManager.GetString("LA_String611", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String612() As String
            Get
                Return ResourceManager.GetString("LA_String612", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String613() As String
            Get
                Return ResourceManager.GetString("LA_String613", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String614() As String
            Get
                Return ResourceManager.GetString("LA_String614", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String615() As String
            Get
                Return ResourceManager.GetString("LA_String615", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String616() As String
            Get
                Return ResourceManager.GetString("LA_String616", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String617() As String
            Get
                Return ResourceManager.GetString("LA_String617", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String618() As String
            Get
                Return ResourceManager.GetString("LA_String618", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String619() As String
            Get
                Return ResourceManager.GetString("LA_String619", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String62() As String
            Get
                Return ResourceManager.GetString("LA_String62", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String620() As String
            Get
                Return ResourceManager.GetString("LA_String620", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String621() As String
            Get
                Return ResourceManager.GetString("LA_String621", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String622() As String
            Get
                Return ResourceManager.GetString("LA_String622", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String623() As String
            Get
                Return ResourceManager.GetString("LA_String623", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String624() As String
            Get
                Return ResourceManager.GetString("LA_String624", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String625() As String
            Get
                Return ResourceManager.GetString("LA_String625", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String626() As String
            Get
                Return ResourceManager.GetString("LA_String626", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String627() As String
            Get
                Return ResourceManager.GetString("LA_String627", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String628() As String
            Get
                Return ResourceManager.GetString("LA_String628", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String629() As String
            Get
                Return ResourceManager.GetString("LA_String629", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String63() As String
            Get
                Return ResourceManager.GetString("LA_String63", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String630() As String
            Get
                Return ResourceManager.GetString("LA_String630", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String631() As String
            Get
                Return ResourceManager.GetString("LA_String631", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String632() As String
            Get
                Return ResourceManager.GetString("LA_String632", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String633() As String
            Get
                Return ResourceManager.GetString("LA_String633", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String634() As String
            Get
                Return ResourceManager.GetString("LA_String634", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String635() As String
            Get
                Return ResourceManager.GetString("LA_String635", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String636() As String
            Get
                Return ResourceManager.GetString("LA_String636", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String637() As String
            Get
                Return ResourceManager.GetString("LA_String637", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String638() As String
            Get
                Return ResourceManager.GetString("LA_String638", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String639() As String
            Get
                Return ResourceManager.GetString("LA_String639", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String64() As String
            Get
                Return ResourceManager.GetString("LA_String64", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String640() As String
            Get
                Return ResourceManager.GetString("LA_String640", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String641() As String
            Get
                Return ResourceManager.GetString("LA_String641", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String642() As String
            Get
                Return ResourceManager.GetString("LA_String642", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String643() As String
            Get
                Return ResourceManager.GetString("LA_String643", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String644() As String
            Get
                Return ResourceManager.GetString("LA_String644", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String645() As String
            Get
                Return ResourceManager.GetString("LA_String645", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String646() As String
            Get
                Return ResourceManager.GetString("LA_String646", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String647() As String
            Get
                Return ResourceManager.GetString("LA_String647", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String648() As String
            Get
                Return ResourceManager.GetString("LA_String648", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String649() As String
            Get
                Return ResourceManager.GetString("LA_String649", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String65() As String
            Get
                Return ResourceManager.GetString("LA_String65", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String650() As String
            Get
                Return ResourceManager.GetString("LA_String650", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String651() As String
            Get
                Return ResourceManager.GetString("LA_String651", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String652() As String
            Get
                Return ResourceManager.GetString("LA_String652", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String653() As String
            Get
                Return ResourceManager.GetString("LA_String653", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String654() As String
            Get
                Return ResourceManager.GetString("LA_String654", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String655() As String
            Get
                Return ResourceManager.GetString("LA_String655", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String656() As String
            Get
                Return ResourceManager.GetString("LA_String656", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String657() As String
            Get
                Return ResourceManager.GetString("LA_String657", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String658() As String
            Get
                Return ResourceManager.GetString("LA_String658", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String659() As String
            Get
                Return ResourceManager.GetString("LA_String659", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String66() As String
            Get
                Return ResourceManager.GetString("LA_String66", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String67() As String
            Get
                Return ResourceManager.GetString("LA_String67", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String68() As String
            Get
                Return ResourceManager.GetString("LA_String68", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String69() As String
            Get
                Return ResourceManager.GetString("LA_String69", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String7() As String
            Get
                Return ResourceManager.GetString("LA_String7", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String70() As String
            Get
                Return ResourceManager.GetString("LA_String70", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String71() As String
            Get
                Return ResourceManager.GetString("LA_String71", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String72() As String
            Get
                Return ResourceManager.GetString("LA_String72", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String73() As String
            Get
                Return ResourceManager.GetString("LA_String73", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String74() As String
            Get
                Return ResourceManager.GetString("LA_String74", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String75() As String
            Get
                Return ResourceManager.GetString("LA_String75", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String76() As String
            Get
                Return ResourceManager.GetString("LA_String76", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String77() As String
            Get
                Return ResourceManager.GetString("LA_String77", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String78() As String
            Get
                Return ResourceManager.GetString("LA_String78", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String79() As String
            Get
                Return ResourceManager.GetString("LA_String79", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String8() As String
            Get
                Return ResourceManager.GetString("LA_String8", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String80() As String
            Get
                Return ResourceManager.GetString("LA_String80", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String81() As String
            Get
                Return ResourceManager.GetString("LA_String81", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String82() As String
            Get
                Return ResourceManager.GetString("LA_String82", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String83() As String
            Get
                Return ResourceManager.GetString("LA_String83", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String84() As String
            Get
                Return ResourceManager.GetString("LA_String84", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String85() As String
            Get
                Return ResourceManager.GetString("LA_String85", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String86() As String
            Get
                Return ResourceManager.GetString("LA_String86", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String87() As String
            Get
                Return ResourceManager.GetString("LA_String87", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String88() As String
            Get
                Return ResourceManager.GetString("LA_String88", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String89() As String
            Get
                Return ResourceManager.GetString("LA_String89", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String9() As String
            Get
                Return ResourceManager.GetString("LA_String9", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String90() As String
            Get
                Return ResourceManager.GetString("LA_String90", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String91() As String
            Get
                Return ResourceManager.GetString("LA_String91", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String92() As String
            Get
                Return ResourceManager.GetString("LA_String92", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String93() As String
            Get
                Return ResourceManager.GetString("LA_String93", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String94() As String
            Get
                Return ResourceManager.GetString("LA_String94", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String95() As String
            Get
                Return ResourceManager.GetString("LA_String95", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String96() As String
            Get
                Return ResourceManager.GetString("LA_String96", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String97() As String
            Get
                Return ResourceManager.GetString("LA_String97", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String98() As String
            Get
                Return ResourceManager.GetString("LA_String98", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LA_String99() As String
            Get
                Return ResourceManager.GetString("LA_String99", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
