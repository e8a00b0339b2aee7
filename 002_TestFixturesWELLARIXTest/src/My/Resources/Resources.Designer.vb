Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TestFixtures.WELLARIX.Test.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to When entered as typed.
        '''</summary>
        Friend ReadOnly Property as_typed() As String
            Get
                Return ResourceManager.GetString("as_typed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property code_completion_insert() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("code_completion_insert", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property crlf_test() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("crlf_test", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property hardbreak_test() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("hardbreak_test", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property incomplete_structures() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("incomplete_structures", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Keywords: function, if, while, select, case, repeat.
        '''</summary>
        Friend ReadOnly Property keyword_lower() As String
            Get
                Return ResourceManager.GetString("keyword_lower", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to KEYWORDS: FUNCTION, IF, WHILE, SELECT, CASE, REPEAT.
        '''</summary>
        Friend ReadOnly Property keyword_upper() As String
            Get
                Return ResourceManager.GetString("keyword_upper", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property long_lines() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("long_lines", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property many_lines() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("many_lines", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property rogue_new_line() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("rogue_new_line", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property settings() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("settings", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property strip_cr_test() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("strip_cr_test", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property tabs() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("tabs", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Text: we do not recognize text constants ous language keywords..
        '''</summary>
        Friend ReadOnly Property text_lower() As String
            Get
                Return ResourceManager.GetString("text_lower", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to TEXT: WE DO NOT RECOGNIZE TEXT CONSTANTS OUS LANGUAGE KEYWORDS..
        '''</summary>
        Friend ReadOnly Property text_upper() As String
            Get
                Return ResourceManager.GetString("text_upper", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to dummy line.
        '''</summary>
        Friend ReadOnly Property unassigned() As String
            Get
                Return ResourceManager.GetString("unassigned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property zag_test_active() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("zag_test_active", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property zag_test0() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("zag_test0", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
    End Module
End Namespace
