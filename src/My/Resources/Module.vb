' Gives generated, strongly typed access to this assembly's "Resources" resource set. Two helpers
' keep one port name as the value PortName under a fixed key in the current user's registry.
Imports Microsoft.Win32

Namespace My.Resources
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager is created on first use and then reused; Culture stays Nothing until
                ' it is assigned.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

Module RegistryOptionModule

    Private subkey As String = "Software\EvmeNia\"
    Function ReadRegistry() As String
        ' CreateSubKey opens the key or creates it, so even a read leaves the key in place; a
        ' missing value reads back as "".
        Dim myKey As RegistryKey = Registry.CurrentUser.CreateSubKey(subkey)
        With myKey.CreateSubKey("EVRIRO")
            ReadRegistry = .GetValue("PortName", "")
            .Close()
        End With
        myKey.Close()
    End Function
    Sub WriteRegistry(Data As String)
        Dim myKey As RegistryKey = Registry.CurrentUser.CreateSubKey(subkey)
        With myKey.CreateSubKey("EVRIRO")
            ' The string replaces any earlier stored name.
            .SetValue("PortName", Data)
            .Close()
        End With
        myKey.Close()
    End Sub

End Module
