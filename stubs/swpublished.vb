' Stand-in for the SolidWorks interfaces that an add-in implements (SolidWorks.Interop.swpublished).
Namespace SolidWorks.Interop.swpublished

    Public Interface SwAddin
        Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface

    Public Interface ISwManipulatorHandler2
        Function OnDelete(ByVal pManipulator As Object) As Boolean
        Sub OnDirectionFlipped(ByVal pManipulator As Object)
        Function OnDoubleValueChanged(ByVal pManipulator As Object, ByVal Id As Integer, ByRef Value As Double) As Boolean
        Sub OnEndDrag(ByVal pManipulator As Object, ByVal handleIndex As Integer)
        Sub OnEndNoDrag(ByVal pManipulator As Object, ByVal handleIndex As Integer)
        Function OnHandleLmbSelected(ByVal pManipulator As Object) As Boolean
        Sub OnHandleRmbSelected(ByVal pManipulator As Object, ByVal handleIndex As Integer)
        Sub OnHandleSelected(ByVal pManipulator As Object, ByVal handleIndex As Integer)
        Sub OnItemSetFocus(ByVal pManipulator As Object, ByVal Id As Integer)
        Function OnStringValueChanged(ByVal pManipulator As Object, ByVal Id As Integer, ByRef Value As String) As Boolean
        Sub OnUpdateDrag(ByVal pManipulator As Object, ByVal handleIndex As Integer, ByVal newPosMathPt As Object)
    End Interface

    Public Interface SwManipulatorHandler2
        Inherits ISwManipulatorHandler2
    End Interface

End Namespace
