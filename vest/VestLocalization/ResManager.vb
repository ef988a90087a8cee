Imports System.Resources
Imports System.Windows.Forms

Namespace VestLocalization

    ''' <summary>The add-in's texts, looked up by key in its string table (Strings.resx) without regard to case.</summary>
    Public Class ResManager
        Private Shared ReadOnly table As New ResourceManager("VestLocalization.Strings", GetType(ResManager).Assembly) With {.IgnoreCase = True}

        Public Function GetString(ByVal key As String) As String
            Return table.GetString(key)
        End Function

        ' The form's title and its controls' captions (not what text boxes hold) are looked up under their
        ' letters and digits, "Add Counterbore" under AddCounterbore; a text with no entry stays as it is.
        Public Sub UpdateFromResourceFile(ByVal controls As Control.ControlCollection, ByRef formText As String)
            formText = Translate(formText)
            ForEachControl(controls, Sub(c) If Not TypeOf c Is TextBoxBase Then c.Text = Translate(c.Text))
        End Sub

        Public Sub UpdateToolTipFromResourseFile(ByVal controls As Control.ControlCollection, ByVal toolTip As ToolTip)
            ForEachControl(controls, Sub(c) If toolTip.GetToolTip(c) <> "" Then toolTip.SetToolTip(c, Translate(toolTip.GetToolTip(c))))
        End Sub

        Private Shared Sub ForEachControl(ByVal controls As Control.ControlCollection, ByVal action As Action(Of Control))
            For Each control As Control In controls
                action(control)
                ForEachControl(control.Controls, action)
            Next
        End Sub

        Private Shared Function Translate(ByVal text As String) As String
            Dim key As New String(text.Where(AddressOf Char.IsLetterOrDigit).ToArray())
            Return If(key = "", text, If(table.GetString(key), text))
        End Function
    End Class

End Namespace
