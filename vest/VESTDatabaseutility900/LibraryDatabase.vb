' Opens the cavity library's SQLite file and answers lookups against it, rebuilding the file from
' the SQL script embedded in this assembly when the file is absent or not newer than the assembly.
' The base class owns the one connection, which stays open from construction until CloseConn. Each
' subclass method sends its SQL through Query and turns the rows into strings, numbers, arrays or
' the plain property classes at the end. CavityLibrary's code string supplies the LibraryCode,
' CavityIndex and FootprintIndex keys that CavityAddOns takes, and an O-ring or undercut index
' found there leads to that groove's or undercut's sizes.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace VESTDatabaseutility900

    ''' <summary>
    ''' The cavity library database: a SQLite file, made from the SQL text CavityLibrary.sql beside this
    ''' code when it is missing or older than these libraries.
    ''' </summary>
    Public MustInherit Class LibraryDatabase
        Private ReadOnly conn As SqliteConnection

        Protected Sub New(ByVal path As String, ByVal unit As String)
            Dim library As Reflection.Assembly = GetType(LibraryDatabase).Assembly
            ' The file counts as built only if its last write is later than the assembly's; a copy
            ' left from before the assembly was rebuilt fails this test.
            Dim isMade As Boolean = File.Exists(path) AndAlso File.GetLastWriteTime(path) > File.GetLastWriteTime(library.Location)
            ' Deleting rather than reusing means the script starts from an empty file, so tables
            ' from an old build cannot remain beside the new ones.
            If Not isMade Then File.Delete(path)
            conn = New SqliteConnection("Data Source=" & path)
            ' Opening a connection to a missing path creates an empty database file, which the
            ' script below then fills.
            conn.Open()
            If Not isMade Then
                ' The whole script is read from the manifest resource and run as a single command
                ' text.
                Using sql As New StreamReader(library.GetManifestResourceStream("CavityLibrary.sql")), command As New SqliteCommand(sql.ReadToEnd(), conn)
                    command.ExecuteNonQuery()
                End Using
            End If
        End Sub

        ' The values take the places @p0, @p1, ... in the SQL.
        Friend Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using command As New SqliteCommand(sql, conn)
                For i As Integer = 0 To values.Length - 1
                    command.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Dim table As New DataTable
                ' Load reads every row of the result into the table, so callers index rows only
                ' after the command has finished.
                table.Load(command.ExecuteReader())
                Return table
            End Using
        End Function

        Public Sub CloseConn()
            conn.Close()
        End Sub
    End Class

    Public Class CavityLibrary
        Inherits LibraryDatabase

        Public Sub New(ByVal path As String, ByVal unit As String)
            MyBase.New(path, unit)
        End Sub

        ' "LibraryCode;CavityIndex;FootprintIndex" of the cavity's entry, or "" when it has none.
        Public Function GetLibraryCodeCavityIndexAndFootPrintIndex(ByVal libraryName As String, ByVal cavityName As String, ByVal portApplication As String) As String
            ' Example: LibraryCode A1, CavityIndex 3 and FootprintIndex 2 come back as "A1;3;2";
            ' if several rows match, the first one is used.
            Dim rows As DataRowCollection = Query("SELECT LibraryCode || ';' || CavityIndex || ';' || FootprintIndex FROM CavityIndex " &
                "WHERE LibraryName = @p0 AND CavityName = @p1 AND PortApplication = @p2", libraryName, cavityName, portApplication).Rows
            Return If(rows.Count = 0, "", CStr(rows(0)(0)))
        End Function

        ' The diameters of the library's tools greater than the given one, smallest first.
        Public Function GetToolDiameters(ByVal greaterThan As Double) As List(Of Double)
            ' The comparison is strict: with tools of 4, 6 and 8 and greaterThan 6, the list is
            ' just 8.
            Return Query("SELECT Diameter FROM Tool WHERE Diameter > @p0 ORDER BY Diameter", greaterThan).Rows.Cast(Of DataRow).Select(Function(r) CDbl(r(0))).ToList()
        End Function
    End Class

    Public Class CavityAddOns
        Inherits LibraryDatabase

        Public Sub New(ByVal path As String, ByVal unit As String)
            MyBase.New(path, unit)
        End Sub

        Public Function IsOringGrooveExistForCavity(ByVal libraryCode As String, ByVal cavityIndex As Integer, ByVal footprintIndex As Integer) As Boolean
            ' Relies on GetOringIndexForCavity's -1 for a cavity without a groove.
            Return GetOringIndexForCavity(libraryCode, cavityIndex, footprintIndex) <> -1
        End Function

        ' -1 when the cavity has no O-ring groove.
        Public Function GetOringIndexForCavity(ByVal libraryCode As String, ByVal cavityIndex As Integer, ByVal footprintIndex As Integer) As Integer
            Dim rows As DataRowCollection = Query("SELECT OringIndex FROM CavityOringGroove WHERE LibraryCode = @p0 AND CavityIndex = @p1 AND FootprintIndex = @p2",
                libraryCode, cavityIndex, footprintIndex).Rows
            Return If(rows.Count = 0, -1, CInt(rows(0)(0)))
        End Function

        Public Function GetOringGrooveInfo(ByVal oringIndex As Integer) As OringGrooveProperty
            ' Expects an index that has an OringGroove row, because Rows(0) is read without
            ' checking the count.
            Dim row As DataRow = Query("SELECT * FROM OringGroove WHERE OringIndex = @p0", oringIndex).Rows(0)
            ' IsCounterBore is stored as a number and only 1 gives True; the remaining columns are
            ' converted implicitly to the String fields.
            Return New OringGrooveProperty With {.GrooveOuterDia = row("GrooveOuterDia"), .GrooveWidth = row("GrooveWidth"),
                .GrooveLength = row("GrooveLength"), .GrooveRadius = row("GrooveRadius"), .IsCounterBore = CLng(row("IsCounterBore")) = 1, .DashNumber = row("DashNumber")}
        End Function

        Public Sub GetOringMachiningInfo(ByRef table As DataTable, ByVal oringIndex As Integer)
            ' The caller's table is replaced by a new one whose rows follow RowNumber.
            table = Query("SELECT MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth FROM OringMachining WHERE OringIndex = @p0 ORDER BY RowNumber", oringIndex)
        End Sub

        Public Function IsUnderCutExistForCavity(ByVal libraryCode As String, ByVal cavityIndex As Integer, ByVal bMandatoryOnly As Boolean) As Boolean
            Dim indices() As String = Nothing
            GetCavityUnderCutIndices(indices, libraryCode, cavityIndex, bMandatoryOnly)
            Return indices IsNot Nothing
        End Function

        ' Nothing when the cavity has no undercut.
        Public Sub GetCavityUnderCutIndices(ByRef indices() As String, ByVal libraryCode As String, ByVal cavityIndex As Integer, ByVal bMandatoryOnly As Boolean)
            ' When bMandatoryOnly is False, @p2 is 0 and every undercut of the cavity matches;
            ' when True, only rows with IsMandatory = 1. The footprint does not narrow this
            ' lookup, unlike the O-ring one.
            Dim rows As DataRowCollection = Query("SELECT UnderCutIndex FROM UnderCut WHERE LibraryCode = @p0 AND CavityIndex = @p1 AND (IsMandatory = 1 OR @p2 = 0) ORDER BY UnderCutIndex",
                libraryCode, cavityIndex, If(bMandatoryOnly, 1, 0)).Rows
            ' Nothing rather than an empty array is given back for no rows, which is what
            ' IsUnderCutExistForCavity tests.
            indices = If(rows.Count = 0, Nothing, rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
        End Sub

        Public Function GetUnderCutInfo(ByVal underCutIndex As Integer) As UnderCutProperty
            ' The same UnderCut table is searched by UnderCutIndex alone; the columns convert to
            ' the Double fields.
            Dim row As DataRow = Query("SELECT * FROM UnderCut WHERE UnderCutIndex = @p0", underCutIndex).Rows(0)
            Return New UnderCutProperty With {.UnderCutCenterOffset = row("UnderCutCenterOffset"), .UnderCutHeight = row("UnderCutHeight"),
                .UnderCutDepth = row("UnderCutDepth"), .UnderCutDiameter = row("UnderCutDiameter"), .UnderCutRotationAngle = row("UnderCutRotationAngle")}
        End Function
    End Class

    Public Class CavityOringGrooveProperty
        Public LibraryCode As String
        Public CavityIndex As Integer
        Public FootprintIndex As Integer
        Public OringIndex As Integer
    End Class

    Public Class CavityUnderCutProperty
        Public LibraryCode As String
        Public CavityIndex As Integer
        Public FootprintIndex As Integer
        Public UnderCutIndex As Integer
    End Class

    ''' <summary>
    ''' The groove sizes are kept as strings, as read from the database, while UnderCutProperty
    ''' holds doubles.
    ''' </summary>
    Public Class OringGrooveProperty
        Public GrooveOuterDia As String
        Public GrooveWidth As String
        Public GrooveLength As String
        Public GrooveRadius As String
        Public IsCounterBore As Boolean
        Public DashNumber As String
    End Class

    Public Class UnderCutProperty
        Public UnderCutCenterOffset As Double
        Public UnderCutHeight As Double
        Public UnderCutDepth As Double
        Public UnderCutDiameter As Double
        Public UnderCutRotationAngle As Double
    End Class

End Namespace
