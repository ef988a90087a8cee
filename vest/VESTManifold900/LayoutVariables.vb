' Reads the library's unit and walks or edits the features of an open part document. The database
' path is derived from this assembly's directory, and each unit lookup opens the library and
' closes it again. Cavities are matched through CavityData wrappers read in meters, and deleting
' one removes its chosen attached features before the cavity itself.
Imports System.IO
Imports VESTDatabaseutility900
Imports VESTReadCavityData900.Extensions.classes

Namespace VESTManifold900

    Public Class EmbossTextData
        Public TxtDepthofCut As Double
    End Class

    Public Class LayoutVariables

        Public Sub New()
        End Sub

        Public Sub New(ByVal swApp As SldWorks, ByVal doc As ModelDoc2)
        End Sub

        ' The cavity library database, beside these libraries.
        Public ReadOnly Property LibraryPath As String
            Get
                Return Path.Combine(Path.GetDirectoryName(GetType(LayoutVariables).Assembly.Location), "CavityLibrary.db")
            End Get
        End Property

        ' The unit of the library's lengths: "MM" or "INCH".
        Public Function GetDatabaseUnit(ByVal swApp As SldWorks) As String
            ' Constructing the library may rebuild the database file before the unit is read.
            Dim library As New CavityLibrary(LibraryPath, "")
            Try
                ' Takes the first row of DatabaseUnit; Finally closes the connection even if the
                ' read throws.
                Return CStr(library.Query("SELECT Unit FROM DatabaseUnit").Rows(0)(0))
            Finally
                library.CloseConn()
            End Try
        End Function

        ' Deletes the cavity and, as the flags say, the slots, undercuts and O-ring grooves attached to it.
        Public Sub DeleteCavityOrFootPrint(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal feature As Feature, ByVal bDeleteSlots As Boolean, ByVal bDeleteUnderCuts As Boolean, ByVal bDeleteOrings As Boolean)
            Dim cavity As New CavityData(swApp, feature, doc, swLengthUnit_e.swMETER)
            ' A cleared flag puts an empty Collection in that place, so its pass deletes nothing,
            ' and If evaluates AttachedFeatures only when the flag is set.
            For Each attached As Collection In {If(bDeleteSlots, cavity.AttachedFeatures("SLOT"), New Collection),
                    If(bDeleteUnderCuts, cavity.AttachedFeatures("UNDERCUT"), New Collection), If(bDeleteOrings, cavity.AttachedFeatures("ORINGGROOVE"), New Collection)}
                For Each attachedFeature As Feature In attached
                    doc.DeleteFeature(attachedFeature)
                Next
            Next
            ' The cavity's own feature is deleted last, after whichever attached features were
            ' chosen.
            doc.DeleteFeature(feature)
        End Sub

        ' The cavity whose CavityID is guid, or Nothing.
        Public Function GetCavityDataWithGUID(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal guid As String) As CavityData
            For Each feature As Feature In doc.Features
                Dim cavity As New CavityData(swApp, feature, doc, swLengthUnit_e.swMETER)
                ' Features that fail PrepareCavityForRead are passed over, and the first cavity
                ' with a matching CavityID ends the search.
                If cavity.PrepareCavityForRead() AndAlso cavity.CavityID = guid Then Return cavity
            Next
            Return Nothing
        End Function

        ' The part's emboss texts: the features that hold a TxtDepthofCut.
        Public Function GetEmbossTextCollection(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal unit As swLengthUnit_e) As Collection
            Dim texts As New Collection
            For Each feature As Feature In doc.Features
                ' Only the depth is carried into EmbossTextData, converted with CDbl; the
                ' feature's other values are not kept.
                If feature.Values.ContainsKey("TxtDepthofCut") Then texts.Add(New EmbossTextData With {.TxtDepthofCut = CDbl(feature.Values("TxtDepthofCut"))})
            Next
            Return texts
        End Function
    End Class

End Namespace
