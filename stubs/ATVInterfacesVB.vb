' Stand-in for the host program's interface assembly ATVInterfacesVB, with ATVHostApp, a plain
' stand-in host that keeps its scalars, arrays and objects in memory. The host program itself is
' not rebuilt; its unit families convert for real.
Namespace ATVInterfacesVB

    Public Enum ATVDataSource
        sUserSet = 1
    End Enum

    Public Interface IATVScalar
        Property Value(Optional ByVal unit As String = "") As Object
        Property ValuePureSI As Double
        Property Source As ATVDataSource
    End Interface

    ''' <summary>A host array; its items count from 1.</summary>
    Public Interface IATVArray
        Property szValues(ByVal index As Integer) As String
        ReadOnly Property Values(ByVal index As Integer, Optional ByVal unit As String = "") As Object
        Property ValuesPureSI(ByVal index As Integer) As Double
        Function GetSize() As Integer
    End Interface

    ''' <summary>A unit family: its units are addressed by index.</summary>
    Public Interface IATVUOMCls
        Function DefaultUOM(ByVal unitSet As Integer) As Integer
        Function GetUOMIndex(ByVal unit As String) As Integer
        Function ConvertUnit(ByVal x As Double, ByVal fromUnit As Integer, ByVal toUnit As Integer) As Double
    End Interface

    Public Interface IATVApp
        ReadOnly Property ATVService As ATVService
        ReadOnly Property Name As String
        ''' <summary>The unit set in use: 1 US, 2 SI, 3 metric.</summary>
        ReadOnly Property UomSet As Short
        Property IsDirty As Boolean
        ReadOnly Property EnableExcel As Boolean
        ReadOnly Property Scalars(ByVal name As String) As IATVScalar
        ReadOnly Property Arrays(ByVal name As String) As IATVArray
        ReadOnly Property Objects(ByVal name As String) As IATVScalar
        Function GetScalar(ByVal name As String, ByVal index As Integer) As IATVScalar
        Function GetResultScalar(ByVal name As String, ByVal index As Integer) As IATVScalar
        Function GetArray(ByVal name As String, ByVal result As Boolean) As IATVArray
        Sub CheckData(ByVal showMessages As Boolean)
    End Interface

    Public Class ATVService
        Public Property StartUpMode As Integer
        Public Property ActiveControl As Object

        Public Function GetTempPath() As String
            Return System.IO.Path.GetTempPath()
        End Function

        ''' <summary>The host opens its help at this topic; the stand-in has no help to open.</summary>
        Public Sub DisplayHtmlHelpLink(ByVal topic As String)
        End Sub

        ''' <summary>
        ''' The unit families by name. A family's first unit is its SI unit, and the default of
        ''' every unit set past the three the user picks from (0 US, 1 SI, 2 metric).
        ''' </summary>
        Public ReadOnly Units As New Dictionary(Of String, IATVUOMCls) From {
            {"Length", New ATVUnitFamily({"m", "mm", "in", "ft"}, {1, 0.001, 0.0254, 0.3048}, {2, 0, 0})},
            {"LengthShort", New ATVUnitFamily({"m", "mm", "in", "ft"}, {1, 0.001, 0.0254, 0.3048}, {2, 1, 1})},
            {"Pressure", New ATVUnitFamily({"Pa", "psi", "bar", "kgf/cm2"}, {1, 6894.757293168, 100000, 98066.5}, {1, 0, 3})},
            {"Temperature", New ATVUnitFamily({"K", "C", "F"}, {1, 1, 5 / 9}, {2, 1, 1}, {0, 273.15, 273.15 - 32 * 5 / 9})},
            {"Weight", New ATVUnitFamily({"kgf", "lbf"}, {1, 0.45359237}, {1, 0, 0})},
            {"Volume", New ATVUnitFamily({"m3", "ft3"}, {1, 0.028316846592}, {1, 0, 0})}}

        ''' <summary>The unit family of this name, or Nothing.</summary>
        Public Function GetUom(ByVal family As String) As IATVUOMCls
            Dim found As IATVUOMCls = Nothing
            Units.TryGetValue(family, found)
            Return found
        End Function
    End Class

    ''' <summary>Each unit is its factor times the SI unit, plus its offset.</summary>
    Friend Class ATVUnitFamily
        Implements IATVUOMCls

        Private ReadOnly units As String(), factors As Double(), defaults As Integer(), offsets As Double()

        Public Sub New(ByVal units As String(), ByVal factors As Double(), ByVal defaults As Integer(),
                       Optional ByVal offsets As Double() = Nothing)
            Me.units = units
            Me.factors = factors
            Me.defaults = defaults
            Me.offsets = If(offsets, New Double(units.Length - 1) {})
        End Sub

        Public Function DefaultUOM(ByVal unitSet As Integer) As Integer Implements IATVUOMCls.DefaultUOM
            If unitSet < defaults.Length Then Return defaults(unitSet)
            Return 0
        End Function

        Public Function GetUOMIndex(ByVal unit As String) As Integer Implements IATVUOMCls.GetUOMIndex
            Return Array.IndexOf(units, unit)
        End Function

        Public Function ConvertUnit(ByVal x As Double, ByVal fromUnit As Integer, ByVal toUnit As Integer) As Double Implements IATVUOMCls.ConvertUnit
            Return (x * factors(fromUnit) + offsets(fromUnit) - offsets(toUnit)) / factors(toUnit)
        End Function
    End Class

    Public Class ATVHostScalar
        Implements IATVScalar

        Private stored As Object

        Public Sub New(ByVal value As Object)
            stored = value
        End Sub

        ''' <summary>The value as it was given; the stand-in converts no units here.</summary>
        Public Property Value(Optional ByVal unit As String = "") As Object Implements IATVScalar.Value
            Get
                Return stored
            End Get
            Set(ByVal value As Object)
                stored = value
            End Set
        End Property

        Public Property ValuePureSI As Double Implements IATVScalar.ValuePureSI
            Get
                Return CDbl(stored)
            End Get
            Set(ByVal value As Double)
                stored = value
            End Set
        End Property

        Public Property Source As ATVDataSource Implements IATVScalar.Source
    End Class

    Public Class ATVHostArray
        Implements IATVArray

        Private ReadOnly items As New List(Of Object)

        Public Sub New(ByVal ParamArray values As Object())
            items.AddRange(values)
        End Sub

        Private Property Item(ByVal index As Integer) As Object
            Get
                If index < 1 OrElse index > items.Count Then Return Nothing
                Return items(index - 1)
            End Get
            Set(ByVal value As Object)
                Do While items.Count < index
                    items.Add(Nothing)
                Loop
                items(index - 1) = value
            End Set
        End Property

        Public Property szValues(ByVal index As Integer) As String Implements IATVArray.szValues
            Get
                Return CStr(Item(index))
            End Get
            Set(ByVal value As String)
                Item(index) = value
            End Set
        End Property

        Public ReadOnly Property Values(ByVal index As Integer, Optional ByVal unit As String = "") As Object Implements IATVArray.Values
            Get
                Return Item(index)
            End Get
        End Property

        Public Property ValuesPureSI(ByVal index As Integer) As Double Implements IATVArray.ValuesPureSI
            Get
                Return CDbl(Item(index))
            End Get
            Set(ByVal value As Double)
                Item(index) = value
            End Set
        End Property

        Public Function GetSize() As Integer Implements IATVArray.GetSize
            Return items.Count
        End Function
    End Class

    ''' <summary>
    ''' A plain stand-in host: what it is given is held in memory, and a name it does not hold
    ''' answers Nothing. CheckData only counts its calls.
    ''' </summary>
    Public Class ATVHostApp
        Implements IATVApp

        Public ReadOnly ScalarData As New Dictionary(Of String, IATVScalar)
        Public ReadOnly ResultScalarData As New Dictionary(Of String, IATVScalar)
        Public ReadOnly ArrayData As New Dictionary(Of String, IATVArray)
        Public ReadOnly ObjectData As New Dictionary(Of String, IATVScalar)
        Public CheckDataCalls As Integer

        Public ReadOnly Property ATVService As New ATVService Implements IATVApp.ATVService
        Public Property Name As String = "" Implements IATVApp.Name
        Public Property UomSet As Short = 2 Implements IATVApp.UomSet
        Public Property IsDirty As Boolean Implements IATVApp.IsDirty
        Public Property EnableExcel As Boolean Implements IATVApp.EnableExcel

        Private Shared Function Find(Of T)(ByVal store As Dictionary(Of String, T), ByVal name As String) As T
            Dim found As T = Nothing
            store.TryGetValue(name, found)
            Return found
        End Function

        Public ReadOnly Property Scalars(ByVal name As String) As IATVScalar Implements IATVApp.Scalars
            Get
                Return Find(ScalarData, name)
            End Get
        End Property

        Public ReadOnly Property Arrays(ByVal name As String) As IATVArray Implements IATVApp.Arrays
            Get
                Return Find(ArrayData, name)
            End Get
        End Property

        Public ReadOnly Property Objects(ByVal name As String) As IATVScalar Implements IATVApp.Objects
            Get
                Return Find(ObjectData, name)
            End Get
        End Property

        Public Function GetScalar(ByVal name As String, ByVal index As Integer) As IATVScalar Implements IATVApp.GetScalar
            Return Find(ScalarData, name)
        End Function

        Public Function GetResultScalar(ByVal name As String, ByVal index As Integer) As IATVScalar Implements IATVApp.GetResultScalar
            Return Find(ResultScalarData, name)
        End Function

        Public Function GetArray(ByVal name As String, ByVal result As Boolean) As IATVArray Implements IATVApp.GetArray
            Return Find(ArrayData, name)
        End Function

        Public Sub CheckData(ByVal showMessages As Boolean) Implements IATVApp.CheckData
            CheckDataCalls += 1
        End Sub
    End Class

End Namespace
