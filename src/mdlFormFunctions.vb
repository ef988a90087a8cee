Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks

''' <summary>What the add-in's dialogs share: their owner, their place, their keys and their numeric fields.</summary>
Module mdlFormFunctions
    ' The key of the last KeyDown, and whether Shift was up then, for the KeyPress handlers.
    Public KeyPressKeyCode As Keys
    Public notShift As Boolean

    ' The rotation of the cavity that Add Counterbore rebuilds, in degrees.
    Public ReadOnly Property FootPrintRotation As Double
        Get
            Return evaluateCircleDia(cavityData.AngleAlpha)
        End Get
    End Property

    ' Keeps the digits and the first decimal point of what was typed.
    Public Sub ValidateDiaNumericData(ByVal box As TextBox)
        Dim kept As String = ""
        For Each c As Char In box.Text
            If Char.IsDigit(c) Or (c = "."c And Not kept.Contains(".")) Then kept &= c
        Next
        If kept <> box.Text Then
            box.Text = kept
            box.SelectionStart = kept.Length
        End If
    End Sub

    ' Places the form in a corner of the SolidWorks main window's client area: top or bottom, left or right.
    Public Sub SetDialogPosition(ByVal form As Form, ByVal swApp As SldWorks, ByVal bTop As Boolean, ByVal bLeft As Boolean)
        Dim main As Control = Control.FromHandle(New IntPtr(swApp.Frame().GetHWnd()))
        Dim area As Rectangle = main.RectangleToScreen(main.ClientRectangle)
        form.StartPosition = FormStartPosition.Manual
        form.Location = New Point(If(bLeft, area.Left, area.Right - form.Width), If(bTop, area.Top, area.Bottom - form.Height))
    End Sub

    ' Brings the window with this handle, the SolidWorks main window, to the front.
    Public Sub SetForegroundWindow(ByVal hwnd As Long)
        Dim window As Control = Control.FromHandle(New IntPtr(hwnd))
        If window IsNot Nothing Then window.FindForm().Activate()
    End Sub
End Module

''' <summary>The SolidWorks main window as the owner of the add-in's dialogs.</summary>
Class SolidWorksWindow
    Implements IWin32Window

    Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle

    Public Sub New(ByVal hwnd As Long)
        Handle = New IntPtr(hwnd)
    End Sub
End Class
