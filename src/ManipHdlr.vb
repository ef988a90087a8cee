' Implements the SolidWorks manipulator handler interface so that a manipulator can be given this
' object to receive its drag, selection, value-change and delete callbacks. None of the callbacks
' do any work, and those that return Boolean give back the default False. The handle index or
' value passed in is not stored, and no state is shared between calls, so they may come in any
' order.
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports System.Runtime.InteropServices
Imports VestLocalization

'This class handles the events of the Pad manipulator

<ProgIdAttribute("ManipHdlr_NET.ManipHdlr")> _
Public Class ManipHdlr
    Implements SolidWorks.Interop.swpublished.SwManipulatorHandler2

#Region "Pad Parameters"

    ''' <summary>
    ''' Returns the default False, because the body never assigns a result.
    ''' </summary>
    Private Function OnDelete(ByVal pManipulator As Object) As Boolean Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnDelete

    End Function

    
    Private Sub OnDirectionFlipped(ByVal pManipulator As Object) Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnDirectionFlipped

    End Sub

    

    ''' <summary>
    ''' Value is passed ByRef, so a handler could rewrite the number the manipulator accepts. Here
    ''' it is left unchanged and the function returns False.
    ''' </summary>
    Private Function OnDoubleValueChanged(ByVal pManipulator As Object, ByVal Id As Integer, ByRef Value As Double) As Boolean Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnDoubleValueChanged

    End Function

    ''' <summary>
    ''' handleIndex tells which handle was released. The two branches on it do the same thing, so
    ''' every index ends the drag the same way.
    ''' </summary>
    Private Sub OnEndDrag(ByVal pManipulator As Object, ByVal handleIndex As Integer) Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnEndDrag

        If handleIndex = 1 Then
        Else

        End If
    End Sub


    Private Sub OnEndNoDrag(ByVal pManipulator As Object, ByVal handleIndex As Integer) Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnEndNoDrag

    End Sub


    Private Function OnHandleLmbSelected(ByVal pManipulator As Object) As Boolean Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnHandleLmbSelected

    End Function


    Private Sub OnHandleRmbSelected(ByVal pManipulator As Object, ByVal handleIndex As Integer) Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnHandleRmbSelected

    End Sub


    Private Sub OnHandleSelected(ByVal pManipulator As Object, ByVal handleIndex As Integer) Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnHandleSelected

    End Sub


    Private Sub OnItemSetFocus(ByVal pManipulator As Object, ByVal Id As Integer) Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnItemSetFocus

    End Sub

    Private Function SwManipulatorHandler2_OnLmbSelected(ByVal pManipulator As Object) As Boolean

    End Function

    ''' <summary>
    ''' Like OnDoubleValueChanged, the string arrives ByRef and is left as the caller passed it. The
    ''' result is the default False.
    ''' </summary>
    Private Function OnStringValueChanged(ByVal pManipulator As Object, ByVal Id As Integer, ByRef Value As String) As Boolean Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnStringValueChanged

    End Function


    ''' <summary>
    ''' newPosMathPt carries the handle's current position during a drag. It is not read, so
    ''' dragging leaves no state behind in this object.
    ''' </summary>
    Private Sub OnUpdateDrag(ByVal pManipulator As Object, ByVal handleIndex As Integer, ByVal newPosMathPt As Object) Implements SolidWorks.Interop.swpublished.ISwManipulatorHandler2.OnUpdateDrag

    End Sub
#End Region

End Class
