' Stand-in for the drawing control ATVSTDrawings.STDrawings, a renderer that is not rebuilt here.
' It keeps the dataset and the settings that DrawingPackage hands it, keeps the zoom factor, and
' raises MouseClick when it is clicked, but it draws nothing, so there is no picture to copy,
' print or save.
Imports System.Windows.Input
Imports BelneLia.EDR.Infrastructure.Events
Imports BelneLia.EDR.Infrastructure.Interfaces

Namespace ATVSTDrawings

    Public Class STDrawings
        Inherits System.Windows.Controls.UserControl
        Implements IShellZoomable

        Public Enum eSPDisplayType
            TASC_ONLY
        End Enum

        Public Enum eDrawingType
            hdPNG
            hdBmp
            hdJpg
            hdGif
            hdTIF
            hdWdp
            hdDXF
        End Enum

        Public Event ExcelEnabled(ByVal sender As Object, ByVal e As ExcelEnabledEventArgs)
        Public Event MouseClick(ByVal sender As Object, ByVal e As MouseClickEventArgs)
        Public Event DimensionChanged(ByVal sender As Object, ByVal e As DimensionChangedEventArgs)
        Public Event ShellZoomChanged(ByVal Sender As Object, ByVal e As ShellZoomChangedEventArgs) Implements IShellZoomable.ShellZoomChanged

        Public Property DataSource As SPDataset
        Public Property DisplayType As eSPDisplayType
        Public Property Temp_Directory As String
        Public Property Mechx As Boolean
        Public Property ShowOptions As Boolean
        Public Property Editable As Boolean
        Public Property DrawFractionsForBritishUnits As Boolean
        Public Property DrawTubesAsCircles As Boolean
        Public Property DrawTubesAsCrosses As Boolean
        Public Property DrawTubesAsCirclesAndCrosses As Boolean
        Public Property DrawBorder As Boolean
        Public Property DrawDimensions As Boolean
        Public Property DisplayTubeLayoutTitles As Boolean
        Public Property NozzleDesignations As Boolean
        Public Property DrawCompleteExchanger As Boolean
        Public Property DimensiontoTubesheetFace As Boolean
        Public Property DrawNozzleShellIntersection As Boolean
        Public Property DrawInletOnLeft As Boolean
        Public Property DrawInternals As Boolean
        Public Property DrawEndViewsOnly As Boolean
        Public Property DrawExchangerOnly As Boolean
        Public Property DrawVertical As Boolean
        ''' <summary>Handle of the drawn metafile: 0, as nothing is drawn.</summary>
        Public ReadOnly Property hMf As Integer
        Public ReadOnly Property PreferredAspectRatio As Double
        Public ReadOnly Property Diagram As New STDiagram

        Private zoomFactor As Double = 1

        Public Property Visible As Boolean
            Get
                Return Visibility = System.Windows.Visibility.Visible
            End Get
            Set(ByVal value As Boolean)
                Visibility = If(value, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)
            End Set
        End Property

        Public Sub Initialize()
        End Sub

        Public Function Display(Optional ByVal startupmode As Integer = 0) As Integer
            Return 0
        End Function

        Public Sub UOMChanged()
        End Sub

        Public Sub CompareEndlengths()
        End Sub

        Public Sub Copy()
        End Sub

        Public Sub PrintPicture(ByVal hdc As Object, ByVal left As Object, ByVal top As Object, ByVal width As Object)
        End Sub

        Public Function SavePictureAs(ByVal drawingType As eDrawingType, ByVal fileName As String) As Integer
            Return 0
        End Function

        Protected Overrides Sub OnMouseUp(ByVal e As MouseButtonEventArgs)
            MyBase.OnMouseUp(e)
            RaiseEvent MouseClick(Me, New MouseClickEventArgs)
        End Sub

        Public ReadOnly Property SupportsZoom As Boolean Implements IShellZoomable.SupportsZoom
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property CurrentZoomFactor As Double Implements IShellZoomable.CurrentZoomFactor
            Get
                Return zoomFactor
            End Get
        End Property

        Public Function GetCurrentZoomFactor() As Double
            Return zoomFactor
        End Function

        Public Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double) Implements IShellZoomable.Zoom
            zoomFactor = newValue
            RaiseEvent ShellZoomChanged(Me, New ShellZoomChangedEventArgs(newValue))
        End Sub

        Public Sub ZoomToFit() Implements IShellZoomable.ZoomToFit
            Zoom(zoomFactor, 1)
        End Sub
    End Class

    Public Class STDiagram
        Public Sub EnableScrollBar(ByVal enable As Boolean)
        End Sub
    End Class

    Public Class DimensionChangedEventArgs
        Inherits EventArgs
        Public Property Ident As String
        Public Property Value As Single
    End Class

    Public Class ExcelEnabledEventArgs
        Inherits EventArgs
        Public Property Enabled As Boolean
    End Class

    Public Class MouseClickEventArgs
        Inherits EventArgs
    End Class

    Public Class TLGeoTableData
    End Class

    Public Class TLGeoTableDatum
    End Class

End Namespace
