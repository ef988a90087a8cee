' Stand-in for the SolidWorks API (SolidWorks.Interop.sldworks): a plain model of the host with only
' the members that the add-in and its libraries call. It is not SolidWorks and has no geometry: a part
' is its faces and its features in order, and a feature holds named text values.
Imports System.Drawing

Namespace SolidWorks.Interop.sldworks

    Public Class SldWorks
        Public ReadOnly MainWindow As New Form With {.Text = "SolidWorks (stand-in)", .ClientSize = New Size(800, 500)}
        Private ReadOnly menu As New MenuStrip
        Private ReadOnly menuItems As New Dictionary(Of String, ToolStripMenuItem)
        Private ReadOnly addIns As New List(Of Object)

        Public Property ActiveDoc As Object

        Public Sub New()
            MainWindow.Controls.Add(menu)
            MainWindow.MainMenuStrip = menu
        End Sub

        ' The host's own: opens a part file (see ModelDoc2.Load) and makes it the active document.
        Public Function OpenDoc(ByVal path As String) As ModelDoc2
            ActiveDoc = ModelDoc2.Load(path)
            MainWindow.Text = System.IO.Path.GetFileName(path) & " - SolidWorks (stand-in)"
            Return ActiveDoc
        End Function

        ' The host's own: keeps the add-in object and calls its ConnectToSW with its cookie.
        Public Function LoadAddIn(ByVal addIn As swpublished.SwAddin) As Boolean
            addIns.Add(addIn)
            Return addIn.ConnectToSW(Me, addIns.Count - 1)
        End Function

        Public Function GetAddInObject(ByVal progId As String) As Object
            For Each addIn As Object In addIns
                Dim attr = CType(Attribute.GetCustomAttribute(addIn.GetType(), GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
                If attr IsNot Nothing AndAlso String.Equals(attr.Value, progId, StringComparison.OrdinalIgnoreCase) Then Return addIn
            Next
            Return Nothing
        End Function

        ' MenuItem is "Item@Menu"; a click calls the add-in's public method named CallbackFunction.
        Public Function AddMenuItem2(ByVal DocumentType As Integer, ByVal Cookie As Integer, ByVal MenuItem As String, ByVal Position As Integer, ByVal CallbackFunction As String, ByVal UpdateFunction As String, ByVal HintString As String) As Boolean
            Dim names() As String = MenuItem.Split("@"c)
            Dim top As ToolStripMenuItem = Nothing
            For Each existing As ToolStripMenuItem In menu.Items
                If existing.Text = names(1) Then top = existing
            Next
            If top Is Nothing Then
                top = New ToolStripMenuItem(names(1))
                menu.Items.Add(top)
            End If
            Dim addIn As Object = addIns(Cookie)
            Dim item As New ToolStripMenuItem(names(0)) With {.ToolTipText = HintString}
            AddHandler item.Click, Sub() CallByName(addIn, CallbackFunction, CallType.Method)
            top.DropDownItems.Add(item)
            menuItems(names(0)) = item
            Return True
        End Function

        ' The host's own: what a person's click on a menu item does.
        Public Sub ClickMenuItem(ByVal text As String)
            menuItems(text).PerformClick()
        End Sub

        Public Function Frame() As Frame
            Return New Frame(MainWindow)
        End Function

        Public Function GetMathUtility() As MathUtility
            Return New MathUtility
        End Function
    End Class

    Public Class Frame
        Private ReadOnly window As Form

        Friend Sub New(ByVal window As Form)
            Me.window = window
        End Sub

        Public Function GetHWnd() As Long
            Return window.Handle.ToInt64()
        End Function
    End Class

    Public Class MathUtility
        Public Function CreatePoint(ByVal ArrayData As Object) As MathPoint
            Return New MathPoint With {.ArrayData = ArrayData}
        End Function
    End Class

    ' Coordinates in metres.
    Public Class MathPoint
        Public Property ArrayData As Object
    End Class

    Public Class Entity
        Public Function GetSafeEntity() As Entity
            Return Me
        End Function
    End Class

    Public Class Face2
        Inherits Entity
        Public Property Name As String
    End Class

    Public Class Feature
        Public Property Name As String
        Public ReadOnly Values As New Dictionary(Of String, String)
    End Class

    Public Class ModelView
        Public Property SuppressWaitCursorDuringRedraw As Boolean
        Public Property EnableGraphicsUpdate As Boolean = True
    End Class

    Public Class SelectionMgr
        Private selected As Object
        Private point As Double()

        ' The host's own: what a person's pick does; a point is in metres.
        Public Sub Select2(ByVal entity As Object, Optional ByVal pickPoint As Double() = Nothing)
            selected = entity
            point = pickPoint
        End Sub

        Public Function GetSelectedObject6(ByVal Index As Integer, ByVal Mark As Integer) As Object
            Return selected
        End Function

        Public Function GetSelectionPoint2(ByVal Index As Integer, ByVal Mark As Integer) As Object
            Return point
        End Function
    End Class

    Public Class FeatureManager
        Public Property EnableFeatureTree As Boolean = True
        Public Property EnableFeatureTreeWindow As Boolean = True
    End Class

    Public Class ModelDocExtension
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            Me.doc = doc
        End Sub

        Public Function StartRecordingUndoObject() As Boolean
            Return True
        End Function

        Public Function FinishRecordingUndoObject2(ByVal Name As String, ByVal Hidden As Boolean) As Boolean
            doc.UndoRecords.Add(Name)
            Return True
        End Function

        Public Function FinishRecordingUndoObject(ByVal Name As String) As Boolean
            Return FinishRecordingUndoObject2(Name, False)
        End Function
    End Class

    Public Class ModelDoc2
        Public ReadOnly Faces As New List(Of Face2)
        Public ReadOnly Features As New List(Of Feature)
        ' The names of the undo records, oldest first.
        Public ReadOnly UndoRecords As New List(Of String)
        Public ReadOnly Property ActiveView As New ModelView
        Public ReadOnly Property SelectionManager As New SelectionMgr
        Public ReadOnly Property Extension As ModelDocExtension
        Public ReadOnly Property FeatureManager As New FeatureManager

        Public Sub New()
            Extension = New ModelDocExtension(Me)
        End Sub

        Public Sub ClearUndoList()
            UndoRecords.Clear()
        End Sub

        ' The stand-in draws nothing, so these display switches have nothing to change.
        Public Sub SetAddToDB(ByVal setting As Boolean)
        End Sub

        Public Sub SetDisplayWhenAdded(ByVal setting As Boolean)
        End Sub

        ' With no geometry there is nothing to rebuild.
        Public Function EditRebuild3() As Boolean
            Return True
        End Function

        ' The host's own: adds a feature at the end of the tree.
        Public Function InsertFeature(ByVal name As String) As Feature
            Dim feature As New Feature With {.Name = name}
            Features.Add(feature)
            Return feature
        End Function

        Public Sub DeleteFeature(ByVal feature As Feature)
            Features.Remove(feature)
        End Sub

        ' The part file: <Part><Face Name=""/><Feature Name=""><Value Name="">text</Value></Feature></Part>
        Public Shared Function Load(ByVal path As String) As ModelDoc2
            Dim doc As New ModelDoc2
            Dim part As XElement = XElement.Load(path)
            For Each face As XElement In part.Elements("Face")
                doc.Faces.Add(New Face2 With {.Name = face.@Name})
            Next
            For Each element As XElement In part.Elements("Feature")
                Dim feature As Feature = doc.InsertFeature(element.@Name)
                For Each value As XElement In element.Elements("Value")
                    feature.Values(value.@Name) = value.Value
                Next
            Next
            Return doc
        End Function

        Public Function ToXml() As String
            Return New XElement("Part",
                Faces.Select(Function(f) New XElement("Face", New XAttribute("Name", f.Name))),
                Features.Select(Function(f) New XElement("Feature", New XAttribute("Name", f.Name),
                    f.Values.Select(Function(v) New XElement("Value", New XAttribute("Name", v.Key), v.Value))))).ToString()
        End Function
    End Class

End Namespace
