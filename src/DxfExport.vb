Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports Intergraph.GeoMedia.PCmdMgr

''' <summary>
''' COM clients create this class by this ProgId, so renaming it breaks existing registrations.
''' </summary>
<ProgId("PrjDxfExport.DxfExport")> _
Public Class DxfExport

    Private mobjGeoViewListeners As Intergraph.GeoMedia.PCmdMgr.GMViewListeners
    ''' <summary>
    ''' One dialog instance lives as long as the command and is shown again on each Activate.
    ''' </summary>
    Dim frmDxfExport As New frmDxfExport

#Region "Interface IntegraphGeoCommand methods"

    'Read-only boolean to report if command done
    '(Not used with modeless commands)
    Public ReadOnly Property IsDone() As Boolean
        Get

        End Get
    End Property


    'Called once to initialize framework objects
    Sub Initialize(ByVal objApplication As Object, ByVal objViewListeners As Object)
        gobjGeoApp = objApplication
        mobjGeoViewListeners = objViewListeners


    End Sub


    'Called anytime a new instance of command is launched
    Public Sub Activate()

        ' Show form
        frmDxfExport.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        ' Modal, so Activate returns only after the user closes the dialog.
        frmDxfExport.ShowDialog()
    End Sub

    Public Function CanDeactivate(ByVal objViewWindow As Object) As Boolean

        ' Releases this method's reference to the window the host passed in, so the argument
        ' must not be used after this line.
        Marshal.ReleaseComObject(objViewWindow)
        Return True
    End Function

    Function CanEnable() As Boolean

        CanEnable = True

    End Function

    Public Function CanActivate() As Boolean
        CanActivate = True
    End Function


    'called when windows goes to the active state; this is often called by shell while the command has been deactivated.  
    '  then the deactivate method is called when a subsequent command is launched
    Public Sub Deactivate()
    End Sub


    'Called when a view window gets created and the current command is active.  
    '  this will allow commands to attach subsequent view specific events.
    Public Sub AddView(ByVal objViewWindow As Object)
    End Sub


    'Called when a view window gets removed and the current command is active.  
    '  this will allow commands to unattach subsequent view specific events.
    Public Sub RemoveView(ByVal objViewWindow As Object)
    End Sub


    'Used to ignore view events 
    Public Sub IgnoreEvents(ByVal objViewWindow As Object)
    End Sub


    'Called to restore and stop ignoring view events
    Public Sub RestoreEvents(ByVal objViewWindow As Object)
    End Sub


    'Called at termination of GeoMedia application
    Sub Terminate()
        If gobjGeoApp IsNot Nothing Then
            ' ReleaseComObject throws on Nothing, so each reference is released only when
            ' Initialize has set it.
            Marshal.ReleaseComObject(gobjGeoApp)
        End If
        If mobjGeoViewListeners IsNot Nothing Then
            Marshal.ReleaseComObject(mobjGeoViewListeners)
        End If

        'with .net, the garbage collection is following the CLR
        '  will keep this call to garbage collection until we
        '  learn otherwise
        System.GC.Collect()
        ' Waits after the collection so finalizers of the released COM wrappers run before the
        ' host finishes shutting down.
        System.GC.WaitForPendingFinalizers()
    End Sub

    'provide a mechanism to call a customized help file
    '  return "true" if you handle the call to help
    '  return "false" if you want PCmd to handle call to help
    Public Function Help() As Boolean
        ' False leaves help handling to the host.
        Return False
    End Function

    'Notify Start Modal
    Sub NotifyStartModal()
    End Sub


    'Notify End Modal
    Sub NotifyEndModal()
    End Sub
#End Region

End Class
