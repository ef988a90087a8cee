' Stand-in for the SolidWorks program: does SolidWorks' part for a person. It opens a part file, loads
' the add-in, shows the main window with the add-in's menu items and runs the steps of its command line,
' waiting while an add-in window is open; then it prints the part as XML and exits.
'   SldWorks.exe ADDIN.dll PART.xml [feature:NAME] [face:NAME[@X,Y,Z]] [click:MENU ITEM] ...
' (a point is in metres).
Imports System.Globalization
Imports SolidWorks.Interop.sldworks

Namespace SolidWorks
    Public Class Host
        <STAThread>
        Public Shared Sub Main(ByVal args As String())
            Dim swApp As New SldWorks
            Dim doc As ModelDoc2 = swApp.OpenDoc(args(1))
            Dim addInType As Type = Reflection.Assembly.LoadFrom(args(0)).GetTypes().First(
                Function(t) t.IsClass AndAlso GetType(Interop.swpublished.SwAddin).IsAssignableFrom(t))
            Dim addIn As Interop.swpublished.SwAddin = Activator.CreateInstance(addInType)
            swApp.LoadAddIn(addIn)

            Dim steps As New Queue(Of String)(args.Skip(2))
            Dim timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    If Application.OpenForms.Count > 1 Then Return
                    timer.Stop()
                    If steps.Count = 0 Then
                        Console.WriteLine(doc.ToXml())
                        swApp.MainWindow.Close()
                        Return
                    End If
                    RunStep(swApp, doc, steps.Dequeue())
                    timer.Start()
                End Sub
            AddHandler swApp.MainWindow.Shown, Sub() timer.Start()
            Application.Run(swApp.MainWindow)
            addIn.DisconnectFromSW()
        End Sub

        Private Shared Sub RunStep(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal [step] As String)
            Dim kind As String = [step].Split(":"c)(0)
            Dim arg As String = [step].Substring(kind.Length + 1)
            Select Case kind
                Case "feature"
                    doc.SelectionManager.Select2(doc.Features.Find(Function(f) f.Name = arg))
                Case "face"
                    Dim parts() As String = arg.Split("@"c)
                    Dim point As Double() = Nothing
                    If parts.Length > 1 Then point = parts(1).Split(","c).Select(Function(v) Double.Parse(v, CultureInfo.InvariantCulture)).ToArray()
                    doc.SelectionManager.Select2(doc.Faces.Find(Function(f) f.Name = parts(0)), point)
                Case "click"
                    swApp.ClickMenuItem(arg)
                Case Else
                    Console.Error.WriteLine("Unknown step: " & [step])
            End Select
        End Sub
    End Class
End Namespace
