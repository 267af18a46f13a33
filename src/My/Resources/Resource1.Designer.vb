Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class Resource1
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PB_01_Updater_for_User.Resource1", GetType(Resource1).Assembly)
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
        
        '''<summary>
        '''  Looks up a localized string similar to ;PB-01 CPU APL (150624A)
        ''':10000000295000002C5800002C5800002C5800004E
        '''.
        '''</summary>
        Friend Shared ReadOnly Property PB_01_CPU_0_APL_150624A() As String
            Get
                Return ResourceManager.GetString("PB_01_CPU_0_APL_150624A", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ;PB-01 CPU APL (150624A)
        ''':10000000295000002C5800002C5800002C5800004E
        '''.
        '''</summary>
        Friend Shared ReadOnly Property PB_01_CPU_123_APL150624A() As String
            Get
                Return ResourceManager.GetString("PB_01_CPU_123_APL150624A", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ;PB-01 FPGA (141120B)
        ''':020000040000FA
        ''':10000000001010000070000000000000000C0000A4
        ''':100010002C5800005C58000000000000C805015E
        ''':100020000A0903080C0424042E0434040005141111
        ''':1000300014140321021903180E1915040100060032
        ''':10004000111012120A401906000000001C590000D3
        ''':100050000000700000000000000000003000005553
        ''':100060000001000000000000000000000000000085
        ''':10007000000000010000000000070000000001003E
        ''':100080004336000700000000008D030000000000EC
        ''':10009000000000000000000000000000000001004D
        ''':1000A0000000000000000000000000000000000066
        ''':1000B0000500112402000000000000000000000046
        ''':1000C00000000000000000000000000000000000A6
        ''':1000D00000000000000000000000000000000000B6
        ''':1000E0000000000000000000000000000000000000
        ''':1000F000A14E8100D80000004E0E00000000000000
        '''.
        '''</summary>
        Friend Shared ReadOnly Property PB_01_FPGA_141120B() As String
            Get
                Return ResourceManager.GetString("PB_01_FPGA_141120B", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
