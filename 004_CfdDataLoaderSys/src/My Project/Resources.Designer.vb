Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CfdDataLoaderSys.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Failure() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("Failure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Success() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("Success", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Success2() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("Success2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Success3() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("Success3", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
