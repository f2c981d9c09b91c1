Imports System.Windows.Forms
Imports Intergraph.GeoMedia.PBasic
Imports GeoMedia = Intergraph.GeoMedia.BaseApps.PClient
Imports Xunit

''' <summary>
''' Drives the command as GeoMedia does: it creates the command by its ProgId, calls Initialize
''' and then Activate, which shows the dialog modally; the dialog is worked while it is shown.
''' </summary>
Public Class DxfExportTests

    ''' <summary>
    ''' Activates the command, runs objAction on the dialog while it is shown and then presses Ende.
    ''' </summary>
    Private Shared Function Activate(ByVal objCommand As Object, ByVal objAction As Action(Of Form)) As Form
        Dim frm As Form = Nothing
        Dim objError As Exception = Nothing
        Dim objTimer As New Timer With {.Interval = 50}
        AddHandler objTimer.Tick,
            Sub()
                objTimer.Stop()
                frm = Application.OpenForms("frmDxfExport")
                Try
                    objAction(frm)
                Catch ex As Exception
                    objError = ex
                End Try
                Press(frm, "Command1")
            End Sub
        objTimer.Start()
        objCommand.Activate()
        objTimer.Dispose()
        If objError IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(objError).Throw()
        Return frm
    End Function

    Private Shared Function NewCommand(ByVal objApplication As GeoMedia.Application) As Object
        Dim objCommand As Object = CreateObject("PrjDxfExport.DxfExport")
        objCommand.Initialize(objApplication, New Intergraph.GeoMedia.PCmdMgr.GMViewListeners)
        Return objCommand
    End Function

    Private Shared Sub Press(ByVal frm As Form, ByVal cButton As String)
        CType(frm.Controls(cButton), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ActivateShowsTheDialogModallyUntilEndeAndKeepsItsSettings()
        Dim objCommand As Object = NewCommand(New GeoMedia.Application)
        Dim bShownModal As Boolean
        Dim frm As Form = Activate(objCommand, Sub(frmShown)
                                                  bShownModal = frmShown.Visible And frmShown.Modal
                                                  frmShown.Controls("txtDatei").Text = "/tmp/a.dxf"
                                              End Sub)
        Assert.True(bShownModal)
        Assert.False(frm.Visible)

        Dim cDatei As String = Nothing
        Activate(objCommand, Sub(frmShown) cDatei = frmShown.Controls("txtDatei").Text)
        Assert.Equal("/tmp/a.dxf", cDatei)
    End Sub

End Class
