Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The SolidWorks stand-in with the sample part open and the add-in loaded, as the host starts it.</summary>
Friend Class Session
    Public ReadOnly swApp As New SldWorks
    Public ReadOnly doc As ModelDoc2 = swApp.OpenDoc(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.part.xml"))

    Public Sub New()
        swApp.LoadAddIn(New SwAddin)
    End Sub

    Public Function Feature(ByVal name As String) As Feature
        Return doc.Features.Find(Function(f) f.Name = name)
    End Function

    Public Function Value(ByVal featureName As String, ByVal key As String) As String
        Return Feature(featureName).Values(key)
    End Function

    Public Sub SelectFeature(ByVal name As String)
        doc.SelectionManager.Select2(Feature(name))
    End Sub

    Public Sub SelectFace(ByVal name As String, ByVal point As Double())
        doc.SelectionManager.Select2(doc.Faces.Find(Function(f) f.Name = name), point)
    End Sub

    ' Clicks the menu item; the texts of the message boxes that it opens are kept and each box is closed,
    ' and any other modal window is handed to answer.
    Public Function Click(ByVal menuItem As String, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Return Run(Sub() swApp.ClickMenuItem(menuItem), answer)
    End Function

    Public Shared Function Run(ByVal action As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each modal As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                    Dim text As FieldInfo = modal.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing Then
                        messages.Add(text.GetValue(modal))
                        modal.Close()
                    Else
                        answer(modal)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return messages
    End Function

    Public Function Dialog() As frmAddCounterBore
        Return Application.OpenForms.OfType(Of frmAddCounterBore).SingleOrDefault()
    End Function

    Public Function OpenCounterbore(ByVal cavity As String) As frmAddCounterBore
        SelectFeature(cavity)
        Click("Add Counterbore")
        Return Dialog()
    End Function

    ' Copies or cuts the cavity and pastes it on Face3; gives back the paste's messages.
    Public Function CopyOrCutAndPaste(ByVal cavity As String, ByVal command As String) As List(Of String)
        SelectFeature(cavity)
        Click(command)
        SelectFace("Face3", {0.08, 0.04, 0.0})
        Return Click("Paste Cavity")
    End Function

    ' The features attached to the cavity with this CavityID.
    Public Function Attached(ByVal cavityId As String) As List(Of Feature)
        Return doc.Features.Where(Function(f) f.Values.ContainsKey("ParentCavityID") AndAlso f.Values("ParentCavityID") = cavityId).ToList()
    End Function
End Class
