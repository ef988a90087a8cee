' Keeps a cavity's data as text in the dictionary Values, which every property reads and writes
' through the keyed accessor V. CallerMemberName gives V the calling property's name as its key,
' so renaming a property moves its value to another key. Numbered items (circles, ports, machining
' slots and added operations) build their keys from a prefix, the index and a suffix.
' CCavityStructs is a list of structures that counts from 1 and can be enumerated. CSlot adds a
' name and numeric views of depth and rotation, and EECavityProperites writes its ports as one
' line of XML.
Imports System.Runtime.CompilerServices

Namespace VESTCavityStructure900

    ''' <summary>
    ''' A cavity's data: one keyed store of text values, under the same keys as the values on its feature.
    ''' Steps are circles 0 to 12, ports 1 to 6 and machining slots 1 to 7; lengths are the text the cavity
    ''' was made with.
    ''' </summary>
    Public Class CCavityStructure
        ''' <summary>
        ''' Only swCounterBore is named. GetAddedOperation converts the stored number with CInt, so
        ''' a stored number other than 2 still converts and gives an OpType with no named member.
        ''' </summary>
        Public Enum OpType
            swCounterBore = 2
        End Enum

        ''' <summary>
        ''' One parsed AddedOperationN entry: the step it applies to and its operation type.
        ''' </summary>
        Public Structure AddedOperation
            Public StepIndex As Integer
            Public OperationType As OpType
        End Structure

        ''' <summary>
        ''' This field is public, so callers can copy every pair at once, as
        ''' CavityByRevolution.InsertFeature does onto a new feature. Whatever is written here,
        ''' under any key, goes along with that copy.
        ''' </summary>
        Public Values As New Dictionary(Of String, String)

        ' A property's value is kept under the property's own name; a missing value reads as blank.
        Protected Property V(<CallerMemberName> Optional ByVal key As String = "") As String
            Get
                Dim text As String = Nothing
                ' TryGetValue leaves text as Nothing for a missing key. A key that holds Nothing
                ' reads the same way, and the next line turns both into blank.
                Values.TryGetValue(key, text)
                Return If(text, "")
            End Get
            Set(ByVal value As String)
                ' Assigning through the indexer adds a new key or replaces the old value, so a
                ' setter never fails on a key that is not there yet.
                Values(key) = value
            End Set
        End Property

        ''' <summary>
        ''' Blank text, and so a missing key, gives 0. Any other text goes through CDbl in the
        ''' current culture: "12.5" gives 12.5, while "abc" throws InvalidCastException.
        ''' </summary>
        Protected Function Number(ByVal key As String) As Double
            Return If(V(key) = "", 0, CDbl(V(key)))
        End Function

        Protected Property Flag(<CallerMemberName> Optional ByVal key As String = "") As Boolean
            Get
                ' Only the exact text "True", as Boolean.ToString writes it, reads as True;
                ' "true", "1" or blank all read as False.
                Return V(key) = "True"
            End Get
            Set(ByVal value As Boolean)
                V(key) = value.ToString()
            End Set
        End Property

        Public Function GetCircleDia(ByVal index As Integer) As String
            ' Any index builds a key: 3 gives Circle3Dia. An index outside 0 to 12 simply reads
            ' blank unless such a key was set.
            Return V("Circle" & index & "Dia")
        End Function

        Public Sub SetCircleDia(ByVal index As Integer, ByVal value As String)
            V("Circle" & index & "Dia") = value
        End Sub

        Public Function GetCircleDepth(ByVal index As Integer) As String
            Return V("Circle" & index & "Depth")
        End Function

        Public Sub SetCircleDepth(ByVal index As Integer, ByVal value As String)
            V("Circle" & index & "Depth") = value
        End Sub

        Public Function GetCircleAngle(ByVal index As Integer) As String
            Return V("Circle" & index & "Angle")
        End Function

        Public Sub SetCircleAngle(ByVal index As Integer, ByVal value As String)
            V("Circle" & index & "Angle") = value
        End Sub

        ''' <summary>
        ''' This property uses the same key as GetCircleDia(0), so both forms read and write one
        ''' value; the same holds for the other Circle0 and Circle12 properties.
        ''' </summary>
        Public Property Circle0Dia As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public Property Circle0Depth As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public Property Circle0Angle As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public Property Circle12Dia As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public Property Circle12Depth As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public Function GetPortDepth(ByVal port As Integer) As String
            Return V("Port" & port & "Depth")
        End Function

        Public Sub SetPortDepth(ByVal port As Integer, ByVal value As String)
            V("Port" & port & "Depth") = value
        End Sub

        Public Function GetPortDiameter(ByVal port As Integer) As String
            Return V("Port" & port & "Diameter")
        End Function

        Public Sub SetPortDiameter(ByVal port As Integer, ByVal value As String)
            V("Port" & port & "Diameter") = value
        End Sub

        Public Function GetPortFlow(ByVal port As Integer) As String
            Return V("Port" & port & "Flow")
        End Function

        Public Function GetPortType(ByVal port As Integer) As String
            Return V("Port" & port & "Type")
        End Function

        Public Function GetPortRank(ByVal port As Integer) As String
            Return V("Port" & port & "Rank")
        End Function

        Public Function GetPortNetName(ByVal port As Integer) As String
            Return V("Port" & port & "NetName")
        End Function

        ' The highest port that has a depth or a diameter.
        Public ReadOnly Property NumberofPorts As Short
            Get
                ' The loop scans down from 6 and returns the first port with either value, so gaps
                ' below it still count. Depths only on ports 1 and 4 give 4, and no port values
                ' give 0.
                For port As Short = 6 To 1 Step -1
                    If GetPortDepth(port) <> "" Or GetPortDiameter(port) <> "" Then Return port
                Next
                Return 0
            End Get
        End Property

        Public Function GetMachineDia(ByVal slot As Integer) As String
            Return V("Machine" & slot & "Dia")
        End Function

        Public Sub SetMachineDia(ByVal slot As Integer, ByVal value As String)
            V("Machine" & slot & "Dia") = value
        End Sub

        Public Function GetMachineDepth(ByVal slot As Integer) As String
            Return V("Machine" & slot & "Depth")
        End Function

        Public Sub SetMachineDepth(ByVal slot As Integer, ByVal value As String)
            V("Machine" & slot & "Depth") = value
        End Sub

        Public Function GetMachineTool(ByVal slot As Integer) As String
            Return V("Machine" & slot & "Tool")
        End Function

        Public Sub SetMachineTool(ByVal slot As Integer, ByVal value As String)
            V("Machine" & slot & "Tool") = value
        End Sub

        Public Function GetMachineOperation(ByVal slot As Integer) As String
            Return V("Machine" & slot & "Operation")
        End Function

        Public Sub SetMachineOperation(ByVal slot As Integer, ByVal value As String)
            V("Machine" & slot & "Operation") = value
        End Sub

        ' Added operations are kept as "StepIndex;OperationType" under AddedOperation1, 2, ...
        Public ReadOnly Property NoOfAddedOperation As Short
            Get
                Dim count As Short = 0
                ' Counting stops at the first missing number. With AddedOperation1, 2 and 4 set,
                ' the count is 2 and the fourth is never reached.
                While Values.ContainsKey("AddedOperation" & (count + 1))
                    count += 1
                End While
                Return count
            End Get
        End Property

        Public Function GetAddedOperation(ByVal index As Integer) As AddedOperation
            ' "3;2" gives step 3 and swCounterBore. A missing key reads blank, and CInt of blank
            ' throws. Text without ';' leaves one part, so parts(1) throws
            ' IndexOutOfRangeException.
            Dim parts() As String = V("AddedOperation" & index).Split(";"c)
            Return New AddedOperation With {.StepIndex = CInt(parts(0)), .OperationType = CInt(parts(1))}
        End Function

        Public Property InsertionDepth As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public Property ThreadCircle As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public Property ThreadCircle1 As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public ReadOnly Property IsSunCavity As Boolean
            Get
                Return Flag()
            End Get
        End Property

        ' The step that a sun cavity's added operations are measured by.
        Public ReadOnly Property LSCircleNumber As String
            Get
                Return V()
            End Get
        End Property

        Public ReadOnly Property IsFootPrint As Boolean
            Get
                Return Flag()
            End Get
        End Property

        Public Property FootPrintID As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        ''' <summary>
        ''' CavityByRevolution links features through this value: each footprint member's
        ''' FootPrintID and each copied slot's ParentCavityID hold the owning cavity's CavityID.
        ''' </summary>
        Public Property CavityID As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        ''' <summary>
        ''' CreateCopyofCavity sets this before MakeCavity runs. MakeCavity names each footprint
        ''' member's feature by that member's ComponentID.
        ''' </summary>
        Public Property ComponentID As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public ReadOnly Property CavityType As String
            Get
                Return V()
            End Get
        End Property

        Public ReadOnly Property CavityName As String
            Get
                Return V()
            End Get
        End Property

        Public ReadOnly Property LibraryName As String
            Get
                Return V()
            End Get
        End Property

        Public ReadOnly Property PortApplicationName As String
            Get
                Return V()
            End Get
        End Property

        ' The ports as EE port XML (EECavityProperites).
        Public Property Free4 As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property

        Public Property Free7 As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property
    End Class

    Public Class CCavityStructs
        Implements IEnumerable(Of CCavityStructure)
        Private ReadOnly items As New List(Of CCavityStructure)

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        ' Numbered from 1.
        Default Public ReadOnly Property Item(ByVal index As Integer) As CCavityStructure
            Get
                ' Index 1 reads the first item. An index of 0, or Count + 1, throws
                ' ArgumentOutOfRangeException from the List.
                Return items(index - 1)
            End Get
        End Property

        Public Sub Add(ByVal cavity As CCavityStructure)
            items.Add(cavity)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of CCavityStructure) Implements IEnumerable(Of CCavityStructure).GetEnumerator
            Return items.GetEnumerator()
        End Function

        ''' <summary>
        ''' This method is private but still implements the non-generic IEnumerable, so For Each
        ''' over an untyped reference sees the same items in the same order.
        ''' </summary>
        Private Function GetEnumeratorOfObjects() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    ''' <summary>A slot attached to a cavity, read from its feature to be made again.</summary>
    Public Class CSlot
        Inherits CCavityStructure
        ''' <summary>
        ''' Name is a field and is not kept in Values, so a copy of Values does not carry it.
        ''' CopySlots uses it as the feature name instead.
        ''' </summary>
        Public Name As String

        Public Property Depth As Double
            Get
                ' The getter reads the key Depth, and the setter's V() receives the same key
                ' through CallerMemberName. The value is written with CStr and read back with
                ' CDbl, both in the current culture, so 2.5 round-trips as 2.5.
                Return Number("Depth")
            End Get
            Set(ByVal value As Double)
                V() = CStr(value)
            End Set
        End Property

        Public Property Rotation As Double
            Get
                ' Rotation is kept under AngleAlpha, not Rotation, so it shares one value with the
                ' feature's AngleAlpha: setting 90 stores "90" there.
                Return Number("AngleAlpha")
            End Get
            Set(ByVal value As Double)
                V("AngleAlpha") = CStr(value)
            End Set
        End Property

        ' The feature's own CavityID.
        Public Property Free9 As String
            Get
                Return V()
            End Get
            Set(ByVal value As String)
                V() = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds nothing to CSlot, so an undercut is stored and copied exactly as a slot is.
    ''' </summary>
    Public Class CUnderCut
        Inherits CSlot
    End Class

    Public Class EEPortProperites
        Public Flow As String
        Public PortType As String
        Public Rank As String
    End Class

    Public Class EECavityProperites
        Public Ports As EEPortProperites()

        Public Function GetXMLString() As String
            ' Writes one Port element per array entry, in order, with Nothing written as a blank
            ' attribute, all on one unindented line. An empty array gives an empty
            ' EECavityProperties element, and Ports left as Nothing makes Select throw
            ' ArgumentNullException.
            Return New XElement("EECavityProperties", Ports.Select(Function(p) New XElement("Port",
                New XAttribute("Flow", If(p.Flow, "")), New XAttribute("Type", If(p.PortType, "")),
                New XAttribute("Rank", If(p.Rank, ""))))).ToString(SaveOptions.DisableFormatting)
        End Function
    End Class

End Namespace
