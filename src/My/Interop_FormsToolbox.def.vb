' Exposes the label-preview form to VB6 through COM. A COM-visible proxy class creates one
' instance of the ShipIt_LabelPreviewForm.frmLabelPreview form when it is constructed and
' registers it with the interop base class. It then forwards each Request_*_Data call to that
' instance unchanged. Results travel back to the COM caller only through the Boolean return value
' and the ByRef string parameters. A hidden My module holds the single InteropToolbox instance,
' reachable as My.InteropToolbox.
Option Strict Off
Option Explicit On

#Region " Imported Namespaces "

Imports Microsoft.InteropFormTools
Imports System.Runtime.InteropServices

#End Region

Namespace My

''' <summary>
''' HideModuleName lets callers write My.InteropToolbox without naming the module. The toolbox is
''' created when the module's field is initialized, and every read of the property returns that same
''' instance.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleName()> _
Module MyInteropToolbox
	Private _toolbox As New InteropToolbox
	Public ReadOnly Property InteropToolbox() As InteropToolbox
		Get
			Return _toolbox
		End Get
	End Property
End Module

End Namespace

Namespace Interop
''' <summary>
''' AutoDual generates a dual class interface from the public members, so VB6 can bind to them early
''' or late. ComVisible(True) makes the class visible to COM whatever the assembly default is.
''' </summary>
<Global.System.Runtime.InteropServices.ClassInterface(Global.System.Runtime.InteropServices.ClassInterfaceType.AutoDual), ComVisible(True)> _
Public Class frmLabelPreview
    Inherits InteropFormProxyBase

    ''' <summary>
    ''' The order matters: the form is created and stored in FormInstance first, then registered
    ''' with the base class. Every forwarding method below casts FormInstance back to the form type,
    ''' so it must keep holding that type.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        FormInstance = New ShipIt_LabelPreviewForm.frmLabelPreview
        RegisterFormInstance()
    End Sub

    'Interop forms require proxies for public members that are called from VB6, the proxy implementation
    'just forwards the calls to the encapsulated instance of the form
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_RegisterUser_Data(ByVal objVB6_Setup As Object, ByVal objVB6_ShipperContact As Object, ByRef userKey As String, ByRef userPass As String, ByRef response As String) As Boolean
        ' The ByRef arguments are passed straight through, so whatever the form writes into them
        ' reaches the COM caller. The form's method clears its outputs first, so values the caller
        ' passed in do not come back.
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_RegisterUser_Data(objVB6_Setup, objVB6_ShipperContact, userKey, userPass, response)
        End With
    End Function
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these one-line proxies and go straight into
    ''' the form's methods, which do the actual work.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_Subscription_Data(ByVal objVB6_Setup As Object, ByVal objVB6_ShipperContact As Object, ByRef userMeterNo As String, ByRef response As String) As Boolean
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_Subscription_Data(objVB6_Setup, objVB6_ShipperContact, userMeterNo, response)
        End With
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_VersionCapture_Data(ByVal objVB6_Setup As Object, ByRef response As String) As Boolean
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_VersionCapture_Data(objVB6_Setup, response)
        End With
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_AddressValidation_Data(ByVal objVB6_Setup As Object, ByVal objVB6_Contact As Object, ByRef addrValidation As String, ByRef addrChanges As String, ByRef addrResidential As String, ByRef addrAddress1 As String, ByRef addrAddress2 As String, ByRef addrAddress3 As String, ByRef response As String) As Boolean
        ' All seven ByRef strings, including response, are forwarded in the same order as the
        ' form's parameter list. Keep both signatures in step when adding an output.
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_AddressValidation_Data(objVB6_Setup, objVB6_Contact, addrValidation, addrChanges, addrResidential, addrAddress1, addrAddress2, addrAddress3, response)
        End With
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_ServiceAvailability_Data(ByVal objVB6_Setup As Object, ByVal objVB6_Shipment As Object, ByRef response As String) As Boolean
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_ServiceAvailability_Data(objVB6_Setup, objVB6_Shipment, response)
        End With
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_Shipment_Data(ByVal objVB6_Setup As Object, ByVal objVB6_Shipment As Object, ByRef deliveryDate As String, ByRef deliveryDay As String, ByRef multiTrackingNo As String, ByRef labelImage As String, ByRef result As String, ByRef response As String) As Boolean
        ' multiTrackingNo comes back as the tracking numbers of the processed packages joined with
        ' hyphens, built by the form's per-package loop.
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_Shipment_Data(objVB6_Setup, objVB6_Shipment, deliveryDate, deliveryDay, multiTrackingNo, labelImage, result, response)
        End With
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_DeleteShipment_Data(ByVal objVB6_Setup As Object, ByVal packageID As String, ByVal packageTrackingNo As String, ByVal shipTimestamp As String, ByRef result As String, ByRef response As String) As Boolean
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_DeleteShipment_Data(objVB6_Setup, packageID, packageTrackingNo, shipTimestamp, result, response)
        End With
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_RateShipment_Data(ByVal objVB6_Setup As Object, ByVal objVB6_Shipment As Object, ByRef transitTime As String, ByRef fuelSurchargePercent As String, ByRef rateZone As String, ByRef totalBillingWeight As String, ByRef totalBaseCharge As String, ByRef totalFreightDiscounts As String, ByRef totalNetFreight As String, ByRef totalSurcharges As String, ByRef totalNetCharge As String, ByRef result As String, ByRef response As String) As Boolean
        ' Eleven ByRef outputs cross COM here, all as strings, so any numeric conversion of
        ' weights or charges is left to the VB6 caller.
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_RateShipment_Data(objVB6_Setup, objVB6_Shipment, transitTime, fuelSurchargePercent, rateZone, totalBillingWeight, totalBaseCharge, totalFreightDiscounts, totalNetFreight, totalSurcharges, totalNetCharge, result, response)
        End With
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Function Request_CloseGroundManifest_Data(ByVal objVB6_Setup As Object, ByVal shipTimestamp As String, ByVal reportOnly As String, ByRef result As String, ByRef response As String) As Boolean
        ' shipTimestamp crosses COM as a string and is parsed with CDate inside the form. A value
        ' it cannot parse makes the call show an error box and return False.
        With CType(FormInstance, ShipIt_LabelPreviewForm.frmLabelPreview)
            Return .Request_CloseGroundManifest_Data(objVB6_Setup, shipTimestamp, reportOnly, result, response)
        End With
    End Function

End Class
End Namespace
