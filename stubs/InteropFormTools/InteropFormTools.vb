' Plain stand-in for Microsoft.InteropFormTools (the Interop Forms Toolkit), which no package
' registry serves and which needs COM. It holds only the members the library calls. There is no
' COM here, so nothing is registered with a VB6 host: the proxy simply holds its form.

''' <summary>Marks a form that VB6 reaches through a generated proxy class.</summary>
<AttributeUsage(AttributeTargets.Class)> _
Public Class InteropFormAttribute
    Inherits Attribute
End Class

''' <summary>Marks a form method that the proxy class forwards to.</summary>
<AttributeUsage(AttributeTargets.Method)> _
Public Class InteropFormMethodAttribute
    Inherits Attribute
End Class

''' <summary>The toolbox object one assembly shares; the library only creates it.</summary>
Public Class InteropToolbox
End Class

''' <summary>Base of every proxy class: it holds the form that the proxy forwards its calls to.</summary>
Public Class InteropFormProxyBase

    Protected FormInstance As System.Windows.Forms.Form

    ''' <summary>
    ''' The toolkit ties the form's lifetime to the COM object here. Without COM the proxy's
    ''' reference is all that keeps the form, so there is nothing more to register.
    ''' </summary>
    Protected Sub RegisterFormInstance()
    End Sub

End Class
