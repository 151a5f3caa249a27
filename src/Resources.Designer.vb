Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the resources of Resources.resx.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PrivaLor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  The sizing tables as DataSet XML (Resources\vellabex-data.xml).
        '''</summary>
        Friend ReadOnly Property vellabex_data() As String
            Get
                Return ResourceManager.GetString("vellabex_data")
            End Get
        End Property
    End Module
End Namespace
